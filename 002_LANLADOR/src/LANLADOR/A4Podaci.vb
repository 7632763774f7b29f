' Plain data holder with only string properties: customer identity and contact fields, a separate
' set of delivery fields, and six memorandum lines. It has no logic, so every property stays
' Nothing until a caller sets it.
Namespace LANLADOR
Public Class A4Podaci

	Public Property idkupac As String
	Public Property kupac As String
	Public Property postanskiBrIGrad As String
	Public Property Adresa As String
	Public Property kontakt As String
	Public Property pib As String
	Public Property maticnibroj As String
	Public Property telefon As String
	Public Property ImePrimaocaIsporuke As String
	Public Property AdresaZaIsporuku As String
	Public Property GradZaIsporuku As String
	Public Property KontaktZaIsporuku As String
	''' <summary>
	''' The memorandum lines are six separate properties, not a collection, so code that fills or
	''' prints them must name each one.
	''' </summary>
	Public Property Memorandum1Linija As String
	Public Property Memorandum2Linija As String
	Public Property Memorandum3Linija As String
	Public Property Memorandum4Linija As String
	Public Property Memorandum5Linija As String
	Public Property Memorandum6Linija As String

End Class
End Namespace
