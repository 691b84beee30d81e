''' <summary>
''' A dialog that lets the user pick which street in the street registry the street given by
''' IDStrada should be mapped to, and with it any streets the user has ticked. When it first
''' appears, it fills the grid with similarity suggestions, and the Ricerca button can replace them
''' with a filtered search. Each refill saves the ticked IDs, rebinds the grid and re-ticks them, so
''' ticks survive between searches. Street ID strings read from the grid are passed to Stradario to
''' map streets, toggle the default-street flag and save the entity street code.
''' </summary>
Public Class frmEnterpriseStradarioDatiMetriciMappaCon
    ''' <summary>
    ''' The caller sets these four fields before showing the form: Load copies three of them to
    ''' labels, and IDStrada is the source street for suggestions and mapping.
    ''' </summary>
    Public IDStrada As String
    Public Specifica As String
    Public Denominazione As String
    Public CodStrada As String

    Dim myStr As New Stradario

    Private Sub frmEnterpriseStradarioMappaCon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblSpecifica.Text = Specifica
        lblDenominazione.Text = Denominazione
        lblCodStrada.Text = CodStrada

    End Sub

    ''' <summary>
    ''' Shown fires after Load, so the first similarity search runs with the fields already set and
    ''' the form already visible.
    ''' </summary>
    Private Sub frmEnterpriseStradarioMappaCon_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        btnSuggerimenti_Click(btnSuggerimenti, e)
    End Sub



    Private Sub btnRicerca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRicerca.Click
        Dim ls As New List(Of String)
        ' The ticks are read before the grid is rebound, because rebinding replaces the rows.
        ls = OttieniStradeCheckate()

        grdDatiMetriciStradario.DataSource = myStr.DatiMetriciCercaStradario(txtDatiMetriciFiltroSpecifica.Text, txtDatiMetriciFiltroDenominazione.Text, False, False, OttieniFiltriIDIncludere(ls), True, txtDatiMetriciFiltroSezione.Text, txtDatiMetriciFiltroFoglio.Text, txtDatiMetriciFiltroNumero.Text, txtDatiMetriciFiltroCodStradaEnte.Text, False)  'altrimenti scambio i campi
        SettaGriglia()

        lblDatiMetriciNumeroElementi.Text = grdDatiMetriciStradario.Rows.Count.ToString
        ' This re-ticks, by ID, those previously ticked streets that still appear in the new
        ' results, and drops the rest.
        ImpostaStradeCheckate(ls)
        ScorriPrimaPredefinita()
    End Sub

    Private Sub btnSuggerimenti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSuggerimenti.Click
        Dim ls As New List(Of String)
        ls = OttieniStradeCheckate()
        ' The ticked IDs go in as an include filter; with none ticked, "-1" is passed instead.
        grdDatiMetriciStradario.DataSource = myStr.DatiMetriciCercaSomiglianze(IDStrada, Denominazione, OttieniFiltriIDIncludere(ls), True)
        SettaGriglia()

        lblDatiMetriciNumeroElementi.Text = grdDatiMetriciStradario.Rows.Count.ToString
        ImpostaStradeCheckate(ls)
        ScorriPrimaPredefinita()
    End Sub

    ''' <summary>
    ''' This must run after every rebind, because it addresses columns by name and hides bookkeeping
    ''' columns the rows still need for colouring and selection.
    ''' </summary>
    Sub SettaGriglia()
        With grdDatiMetriciStradario
            .Columns("Priorita").Visible = False

            .Columns("IDStrada").HeaderText = "Cod.Strada"
            .Columns("IDStrada").Width = 70
            .Columns("IDStrada").ReadOnly = True


            .Columns("Specifica").HeaderText = "Specifica" : .Columns("Specifica").Width = 100 : .Columns("Specifica").ReadOnly = True
            .Columns("Denominazione").HeaderText = "Denominazione" : .Columns("Denominazione").Width = 235 : .Columns("Denominazione").ReadOnly = True

            .Columns("NumeroSomiglianze").Visible = False : .Columns("NumeroSomiglianze").ReadOnly = True
            .Columns("SomiglianzeAzzerateUtente").Visible = False : .Columns("SomiglianzeAzzerateUtente").ReadOnly = True
            .Columns("StradaPredefinita").Visible = False : .Columns("StradaPredefinita").ReadOnly = True

            .Columns("Sugg_Sez").HeaderText = "Sez" : .Columns("Sugg_Sez").Width = 50 : .Columns("Sugg_Sez").ReadOnly = True
            .Columns("Sugg_Fog").HeaderText = "Fog" : .Columns("Sugg_Fog").Width = 50 : .Columns("Sugg_Fog").ReadOnly = True
            .Columns("Sugg_Num").HeaderText = "Num" : .Columns("Sugg_Num").Width = 50 : .Columns("Sugg_Num").ReadOnly = True
            .Columns("Sugg_Occorrenze").HeaderText = "N°Occ." : .Columns("Sugg_Occorrenze").Width = 45 : .Columns("Sugg_Occorrenze").ReadOnly = True

            ' Of the visible columns configured here, this is the only one left editable; its
            ' edits are saved in CellEndEdit.
            .Columns("CodStradaEnte").HeaderText = "Cod.StradaEnte" : .Columns("CodStradaEnte").Width = 85
        End With
    End Sub

    Private Sub btnMappa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMappa.Click
        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then
            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub
        End If
        ' The prompt mentions the included streets because every ticked street is mapped along
        ' with the current one.
        If MessageBox.Show("Sostituire il nome corrente, e quelli eventualmenti inclusi con quello della strada selezionata?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        ' The current street is mapped first, then each ticked street, all to the IDStrada of the
        ' first selected row.
        myStr.DatiMetriciMappaStrade(Me.IDStrada, grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString)

        For Each s As String In OttieniStradeCheckate()
            myStr.DatiMetriciMappaStrade(s, grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString)
        Next
        Close()
    End Sub

    
    ''' <summary>
    ''' The colour is derived from the StradaPredefinita flag on each paint, so default streets
    ''' ("S") stay light green after sorting or rebinding.
    ''' </summary>
    Private Sub grdCatastoStradario_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles grdDatiMetriciStradario.RowPostPaint
        If grdDatiMetriciStradario.Rows(e.RowIndex).Cells("StradaPredefinita").Value.ToString = "S" Then
            grdDatiMetriciStradario.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.FromArgb(200, 254, 229)
        Else
            grdDatiMetriciStradario.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.White
        End If
    End Sub

    Private Sub btnStradaPredefinita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStradaPredefinita.Click
        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then
            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub
        End If
        If MessageBox.Show("Cambiare lo stato di strada predefinita?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        myStr.DatiMetriciStradaPredefinitaCambia(grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString)


        ' The toggle is decided by the row's current colour rather than by the flag cell, and both
        ' are then flipped to match.
        Dim coloreAttuale As Color = grdDatiMetriciStradario.SelectedRows(0).DefaultCellStyle.BackColor

        ' The colours are compared with ToArgb because Color equality also compares the colour's
        ' name, so an equal-valued colour from elsewhere could fail to match.
        If coloreAttuale.ToArgb = Color.FromArgb(200, 254, 229).ToArgb Then
            grdDatiMetriciStradario.SelectedRows(0).DefaultCellStyle.BackColor = Color.White
            grdDatiMetriciStradario.SelectedRows(0).Cells("StradaPredefinita").Value = ""
        Else
            grdDatiMetriciStradario.SelectedRows(0).DefaultCellStyle.BackColor = Color.FromArgb(200, 254, 229)
            grdDatiMetriciStradario.SelectedRows(0).Cells("StradaPredefinita").Value = "S"
        End If
    End Sub

    ''' <summary>
    ''' Each ID is matched against every row; an ID with no matching row is ignored.
    ''' </summary>
    Sub ImpostaStradeCheckate(ByVal ls As List(Of String))
        Dim sID As String
        For Each sID In ls
            For Each row As DataGridViewRow In grdDatiMetriciStradario.Rows
                If row.Cells("IDStrada").Value.ToString = sID Then
                    row.Cells("IncludiStrada").Value = "1"
                End If
            Next
        Next
    End Sub

    Function OttieniStradeCheckate() As List(Of String)
        Dim ls As New List(Of String)

        For Each row As DataGridViewRow In grdDatiMetriciStradario.Rows
            ' The Nothing check is needed because rows that were never ticked can hold no value in
            ' IncludiStrada.
            If row.Cells("IncludiStrada").Value IsNot Nothing AndAlso row.Cells("IncludiStrada").Value.ToString = "1" Then
                ls.Add(row.Cells("IDStrada").Value.ToString)
            End If
        Next
        Return ls
    End Function

    ''' <summary>
    ''' This builds a comma-separated list of trimmed IDs, for example "12 " and "7" become "12,7".
    ''' </summary>
    Function OttieniFiltriIDIncludere(ByVal ls As List(Of String))
        Dim sToReturn As String = ""

        For i As Integer = 0 To ls.Count - 1
            sToReturn = sToReturn & ls(i).Trim & ","
        Next

        ' An empty list yields "-1", so the search always receives a non-empty filter.
        If sToReturn.Trim = "" Then
            sToReturn = "-1"
        Else
            ' This drops the trailing comma left by the loop.
            sToReturn = sToReturn.Substring(0, sToReturn.Length - 1)
        End If
        Return sToReturn
    End Function

    ''' <summary>
    ''' This makes the first row flagged "S" current, so the grid scrolls to it; if no row is
    ''' flagged, the current cell stays where it was.
    ''' </summary>
    Sub ScorriPrimaPredefinita()
        For Each row As DataGridViewRow In grdDatiMetriciStradario.Rows
            If row.Cells("StradaPredefinita").Value IsNot Nothing AndAlso row.Cells("StradaPredefinita").Value.ToString = "S" Then
                grdDatiMetriciStradario.CurrentCell = row.Cells("IDStrada")
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' This saves the row's CodStradaEnte for its IDStrada after any cell edit ends, including one
    ''' that left the value unchanged.
    ''' </summary>
    Private Sub grdCatastoStradario_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDatiMetriciStradario.CellEndEdit
        myStr.DatiMetriciAssociaCodiceStradaInterna(grdDatiMetriciStradario.Rows(e.RowIndex).Cells("IDStrada").Value.ToString, grdDatiMetriciStradario.Rows(e.RowIndex).Cells("CodStradaEnte").Value.ToString)
    End Sub

    Private Sub grdCatastoStradario_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdDatiMetriciStradario.CellBeginEdit

    End Sub

    ''' <summary>
    ''' Handling this event, even with an empty body, stops the grid from showing its default
    ''' data-error dialog.
    ''' </summary>
    Private Sub grdCatastoStradario_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grdDatiMetriciStradario.DataError

    End Sub
End Class
