''' <summary>
''' On load, writes the product name and the release, version and build strings from RisorseGlobali
''' into their labels.
''' </summary>
Public Class frmInfoVersione

    Private Sub frmInfoVersione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProdotto.Text = "Facility Tares"
        lblRelease.Text = "Release: " & RisorseGlobali.RELEASE
        lblVersione.Text = "Versione: " & RisorseGlobali.VERSIONE
        lblBuild.Text = "Build: " & RisorseGlobali.BUILD
    End Sub

End Class
