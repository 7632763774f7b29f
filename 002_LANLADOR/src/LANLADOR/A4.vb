' Module-wide shared fields that any code can read or change: two integers that start at zero, a
' bitmap and a flag.
Namespace LANLADOR
Module A4

#Region " DEFINICIJE ZA A4 "
	Public TipA4Stampe As Integer = 0
	Public VarijantaA4Stampe As Integer = 0
	Public A4logo As Bitmap
	Public ProsirenaStampa As Boolean
#End Region

End Module
End Namespace
