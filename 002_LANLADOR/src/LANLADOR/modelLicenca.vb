' Plain property bag for license data. The date property is nullable, so it can hold no value at
' all.
Imports System.Security.Cryptography
Namespace LANLADOR
Public Class modelLicenca
    Public Property IDProdavnice As Int32
    Public Property NazivProdavnice As String
    Public Property MacAdresa As String
    Public Property istekLicence As Nullable(Of Date)
    Public Property PIB As String
    Public Property SN As String

End Class
End Namespace
