' Nested data classes for a tax status. StatusTakse holds device and API fields, the current rate
' group and a list of all rate groups. Each group holds categories, and each category holds
' labelled rates. CurrentTaxRates and AllTaxRate have the same members but are different types, so
' one cannot be assigned to the other.
Namespace LANLADOR
Public Class TaxRate
    Public Property rate As Double
    Public Property label As String
End Class
Public Class TaxCategory
    Public Property name As String
    Public Property categoryType As String
    ''' <summary>
    ''' None of the list properties are initialized. They stay Nothing until assigned, so check them
    ''' before iterating.
    ''' </summary>
    Public Property taxRates As List(Of TaxRate)
    Public Property orderId As Integer
End Class

Public Class CurrentTaxRates
    Public Property validFrom As Date
    Public Property groupId As Integer
    Public Property taxCategories As List(Of TaxCategory)
End Class

Public Class AllTaxRate
    Public Property validFrom As Date
    Public Property groupId As Integer
    Public Property taxCategories As List(Of TaxCategory)
End Class


Public Class StatusTakse

    Public Property make As String
    Public Property isPinRequired As Boolean
    Public Property auditRequired As Boolean
    Public Property sdcDateTime As Date
    Public Property supportedLanguages As List(Of String)
    Public Property uid As String
    Public Property taxCoreApi As String
    Public Property currentTaxRates As CurrentTaxRates
    Public Property allTaxRates As List(Of AllTaxRate)
End Class
End Namespace
