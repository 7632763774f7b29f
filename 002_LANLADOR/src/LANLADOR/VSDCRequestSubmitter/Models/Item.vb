' Two data-only classes with no logic: one holds a line item's values with nullable numbers, the
' other pairs an integer with a string.
Namespace LANLADOR.VSDCRequestSubmitter.Models
Public Class Item

    Public Property GTIN As String

    Public Property Name As String

    ''' <summary>
    ''' Nullable, so an unset value stays Nothing instead of becoming zero.
    ''' </summary>
    Public Property Quantity As Decimal?

    Public Property Discount As Decimal?

    Public Property Labels As List(Of Char)

    Public Property UnitPrice As Decimal?

    Public Property TotalAmount As Decimal?

End Class

Public Class KatBrojPoRednomBroju

    Public Property rbr As Integer

    Public Property NazivID As String

End Class
End Namespace
