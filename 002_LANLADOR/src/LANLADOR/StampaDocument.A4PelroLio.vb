' Declares on StampaDocument a page-printing handler that draws nothing on the page.
Imports System.Drawing.Printing

Namespace LANLADOR

    Partial Public Class StampaDocument

        Private Sub StampajA4PelroLio(sender As Object, e As PrintPageEventArgs)
        End Sub

    End Class

End Namespace
