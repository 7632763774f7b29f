' Holds string values in auto-implemented properties with no logic of its own, so each one is
' Nothing until a caller assigns it.
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports System.Environment

Namespace LANLADOR
Public Class OPCIONAPOLJA
    Public Property Valuta As String
    Public Property ZiroRacuni As String
    Public Property PozivNaBroj As String
    ''' <summary>
    ''' The six polje properties have no validation here and no link to one another.
    ''' </summary>
    Public Property polje1 As String
    Public Property polje2 As String
    Public Property polje3 As String
    Public Property polje4 As String
    Public Property polje5 As String
    Public Property polje6 As String
End Class

End Namespace
