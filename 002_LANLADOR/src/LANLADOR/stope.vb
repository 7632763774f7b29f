' Holds an index, a one-character tag and a Decimal value.
Namespace LANLADOR
Public Class stope
    Property index As Integer
    Property oznaka As Char
    Property vrednost As Decimal
End Class
End Namespace
