' Looks up the NazivID of the first katBroj entry whose rbr equals the given number.
Namespace LANLADOR
Partial Public Class StampaDocument
    Public Function VratiKatBroj(rbr As Integer)
        For Each kat As VSDCRequestSubmitter.Models.KatBrojPoRednomBroju In katBroj
            If rbr = kat.rbr Then
                Return kat.NazivID
            End If
        Next
        ' An empty string means no entry matched, including when katBroj has no entries.
        Return ""
    End Function

End Class
End Namespace
