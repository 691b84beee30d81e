''' <summary>
''' Shows a DataGridView as an HTML preview in an embedded web browser and lets the user print it.
''' On load the font-size list is filled and the preview is rendered. The refresh button renders
''' again at the chosen size, and the print button opens the browser's print dialog. Griglia and
''' Intestazione should be set before the form loads, because the first render reads them.
''' </summary>
Public Class frmStampaGriglia

    Private mGriglia As DataGridView
    Private mIntestazione As String
    Public Property Griglia() As DataGridView
        Get
            Return mGriglia
        End Get
        Set(ByVal value As DataGridView)
            mGriglia = value
        End Set
    End Property
    Public Property Intestazione() As String
        Get
            Return mIntestazione
        End Get
        Set(ByVal value As String)
            mIntestazione = value
        End Set
    End Property
    Private Sub frmStampaGriglie_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For i As Integer = 4 To 100
            Me.cmbDimensioneFont.Items.Add(i)
        Next
        ' Items start at 4, so index 5 selects font size 9.
        Me.cmbDimensioneFont.SelectedIndex = 5
        VisualizzaDocumento()
    End Sub

    Public Sub VisualizzaDocumento()
        Dim lPathFile As String = Fn.EsportaGrigliaHtml(Me.Griglia, "outGirglia", Me.Intestazione, CInt(Me.cmbDimensioneFont.Text))
        ' An empty path from Fn.EsportaGrigliaHtml leaves the browser showing its previous page.
        If lPathFile <> "" Then
            Me.webBrowser.Url = New Uri(lPathFile)
            Me.webBrowser.Refresh(WebBrowserRefreshOption.Completely)
        End If
    End Sub

    Private Sub btnStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStampa.Click
        Me.webBrowser.ShowPrintDialog()
    End Sub

    Private Sub btnAggiornaFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiornaFont.Click
        VisualizzaDocumento()
    End Sub

End Class
