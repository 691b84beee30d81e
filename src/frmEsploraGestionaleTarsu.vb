' A Windows Forms screen searches taxpayer holders with the filter fields and shows the matches in
' grdRIIntestatari. Double-clicking a holder row loads related property records from several
' sources into detail grids on separate tabs. Each source follows the same pattern: a download
' method fills its grid from the first selected holder's fiscal code and VAT number, then a
' matching formatting method hides key columns and sets headers and widths. Changing the holder
' selection clears every detail grid, so those grids only ever show data for the last row that was
' double-clicked. The loading indicator is shown before each search and hidden on both success and
' failure.
Imports System.Windows.Forms
Imports LicenseManager

Partial Public Class frmEsploraGestionaleTarsu
    Inherits TaresForm

    ''' <summary>
    ''' These four menu items are declared WithEvents so that Handles clauses can bind to their
    ''' events; nothing else in this class refers to them.
    ''' </summary>
    Friend WithEvents tsitmSoggettiApriRicercaIncrociataBraredexCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsitmSoggettiApriRicercaIncrociataBraredexPIVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsitmImmobiliSoggettiApriRicercaIncrociataBraredexCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsitmImmobiliSoggettiApriRicercaIncrociataBraredexPIVA As System.Windows.Forms.ToolStripMenuItem


    ''' <summary>
    ''' The sync state is read once on load, so the labels are not refreshed if
    ''' TARSUGestionale.DatiSincronizzati changes while the form is open. Exactly one of the two
    ''' labels is left visible.
    ''' </summary>
    Private Sub frmEsploraGestionaleTarsu_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If TARSUGestionale.DatiSincronizzati = True Then
            Me.lblNonSincronizzato.Visible = False
            Me.lblSincronizzato.Visible = True
        Else
            Me.lblNonSincronizzato.Visible = True
            Me.lblSincronizzato.Visible = False
        End If
    End Sub

#Region " INTESTATARI "

    ''' <summary>
    ''' An empty or blank birth date filter is accepted, so the filter is optional. A non-blank
    ''' value must pass Fn.IsDate in the Completo format. For example, the text "abc" is rejected if
    ''' Fn.IsDate refuses it: the user sees a warning, focus moves to the field and the search is
    ''' not run.
    ''' </summary>
    Public Function IntestatarioValidaDatiRicerca() As Boolean
        If Not Fn.IsDate(Me.txtRIFiltroDataNascita.Text, Fn.FormatoData.Completo) And Me.txtRIFiltroDataNascita.Text.Trim <> "" Then
            MessageBox.Show("Filtro data nascita non valido", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtRIFiltroDataNascita.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validation runs before the loading indicator is shown, so a rejected filter never leaves the
    ''' indicator on screen. The grid is formatted only after the search, because
    ''' IntestatarioSettaGrglia looks up columns that exist only once the grid has been filled.
    ''' </summary>
    Private Sub btnRICerca_Click(sender As System.Object, e As System.EventArgs) Handles btnRICerca.Click
        Try
            If Not Me.IntestatarioValidaDatiRicerca Then Exit Sub
            Me.CaricamentoMostra()
            Me.IntestatarioCerca()
            Me.IntestatarioSettaGrglia()
            Me.CaricamentoNascondi()
        Catch ex As Exception
            Me.CaricamentoNascondi()
            MessageBox.Show(ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub IntestatarioCerca()
        ' Every filter is passed as raw text, with no trimming. The person-type combo is the one
        ' exception: it passes its SelectedIndex, while the three cross-reference combos pass
        ' their displayed Text.
        Fn.GrigliaRiempi(Me.grdRIIntestatari, TARSUGestionale.IntestarioRicerca(Me.txtRIFiltroCodFiscale.Text, Me.txtRIFiltroPIVA.Text, Me.txtRIFiltroDenominazione.Text, Me.txtRIFiltroNome.Text, Me.cmbRIFiltroTipoPersona.SelectedIndex, Me.txtRIFiltroDataNascita.Text, Me.txtRIFiltroComuneNascita.Text, Me.txtRIFiltroIndirizzoResidenza.Text, Me.txtRIFiltroComuneResidenza.Text, Me.cmbRIIncrocioCatasto.Text, Me.cmbRIIncrocioDocfa.Text, Me.cmbRIIncrocioDatiMetrici.Text))
        ' The count is read from the grid after the fill. For example, a result of 3 rows sets the
        ' label to "3 elementi visualizzati".
        Me.lblRINumeroRisultati.Text = Me.grdRIIntestatari.Rows.Count.ToString & " elementi visualizzati"
    End Sub

    ''' <summary>
    ''' Each column name must match a column in the result from TARSUGestionale.IntestarioRicerca;
    ''' Columns(name) returns Nothing for an absent name, and the assignment then throws.
    ''' CodiceContribuente is hidden rather than removed, so it stays available in the row cells.
    ''' </summary>
    Public Sub IntestatarioSettaGrglia()
        With Me.grdRIIntestatari
            .Columns("CodiceContribuente").Visible = False
            .Columns("CodiceFiscale").HeaderText = "Cod.Fiscale"
            .Columns("CodiceFiscale").Width = 120
            .Columns("PartitaIVA").HeaderText = "Partita IVA"
            .Columns("PartitaIVA").Width = 110
            .Columns("RagioneSocialeCognome").HeaderText = "Rag.Sociale/Cognome"
            .Columns("RagioneSocialeCognome").Width = 175
            .Columns("Nome").HeaderText = "Nome"
            .Columns("Nome").Width = 120
            .Columns("FDataNascita").HeaderText = "DataNascita"
            .Columns("FDataNascita").Width = 70
            .Columns("DescrizioneVia").HeaderText = "Indirizzo residenza"
            .Columns("DescrizioneVia").Width = 125
            .Columns("NumeroCivico").HeaderText = "Civico"
            .Columns("NumeroCivico").Width = 40
            .Columns("Esponente").HeaderText = "Espon."
            .Columns("Esponente").Width = 43
            .Columns("ComuneResidenza").HeaderText = "ComuneResidenza"
            .Columns("ComuneResidenza").Width = 90
            .Columns("ProvinciaResidenza").HeaderText = "Prov."
            .Columns("ProvinciaResidenza").Width = 38
        End With
    End Sub

    ''' <summary>
    ''' Only the filter controls are reset; the grid keeps its current results until the next
    ''' search. SelectedIndex = 0 requires each combo to hold at least one item, otherwise WinForms
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub btnRISvuotaFiltri_Click(sender As System.Object, e As System.EventArgs) Handles btnRISvuotaFiltri.Click
        Me.txtRIFiltroCodFiscale.Clear()
        Me.txtRIFiltroPIVA.Clear()
        Me.txtRIFiltroDenominazione.Clear()
        Me.txtRIFiltroNome.Clear()
        Me.txtRIFiltroDataNascita.Text = ""
        Me.txtRIFiltroComuneNascita.Clear()
        Me.txtRIFiltroIndirizzoResidenza.Clear()
        Me.txtRIFiltroComuneResidenza.Clear()
        Me.cmbRIFiltroTipoPersona.SelectedIndex = 0
        Me.cmbRIIncrocioDatiMetrici.SelectedIndex = 0
        Me.cmbRIIncrocioCatasto.SelectedIndex = 0
        Me.cmbRIIncrocioDocfa.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The popup receives a reference to the live grid, not a copy, so it prints the rows and
    ''' columns as they are currently shown. ShowDialog keeps the form blocked until the popup
    ''' closes.
    ''' </summary>
    Private Sub btnStampaGrigliaIntestatari_Click(sender As System.Object, e As System.EventArgs) Handles btnStampaGrigliaIntestatari.Click
        Dim frmPopup As New frmStampaGriglia
        frmPopup.Griglia = Me.grdRIIntestatari
        frmPopup.Intestazione = "Elenco intestatari"
        frmPopup.ShowDialog()
    End Sub

    ''' <summary>
    ''' All four detail grids are emptied on every selection change, so details from a previously
    ''' double-clicked holder are never shown next to a different selected row. Each tab caption is
    ''' reset to show whether its product connection is valid. The download methods later replace
    ''' these captions with row counts.
    ''' </summary>
    Private Sub grdRIIntestatari_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles grdRIIntestatari.SelectionChanged
        Me.lblRINumeroDenunceImmobili.Text = "Doppio click sulla riga dell'intestatario per scaricare i dati"
        Me.grdRIDenunceImmobili.DataSource = Nothing
        Me.grdRIDocfa.DataSource = Nothing
        Me.grdRICatasto.DataSource = Nothing
        Me.grdRIDatiMetrici.DataSource = Nothing
        If ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.DOCFA) Then
            Me.tabRIDocfa.Text = "DOCFA"
        Else
            Me.tabRIDocfa.Text = "DOCFA - non connesso"
        End If
        If ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.CATASTO) Then
            Me.tabRICatasto.Text = "CATASTO"
        Else
            Me.tabRICatasto.Text = "CATASTO - non connesso"
        End If
        If ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.DATIMETRICI) Then
            Me.tabRIDatiMetrici.Text = "DATI METRICI"
        Else
            Me.tabRIDatiMetrici.Text = "DATI METRICI - non connesso"
        End If
    End Sub

    ''' <summary>
    ''' Each load is followed by the formatting of the same grid, because the named columns exist
    ''' only after the fill. A grid whose formatting step names a column absent from its result gets
    ''' Nothing from Columns(name), and the assignment throws; the Catch reports it.
    ''' </summary>
    Private Sub grdRIIntestatari_CellDoubleClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdRIIntestatari.CellDoubleClick
        Try
            Me.CaricamentoMostra()
            Me.IntestatarioScaricaDatiDenunceImmobili()
            Me.IntestatarioDenunceImmobiliSettaGriglia()
            Me.IntestatarioScaricaDatiDocfa()
            Me.IntestatarioDatiDocfaSettaGriglia()
            Me.IntestatarioScaricaDatiDatiMetrici()
            Me.IntestatarioDatiMetriciSettaGriglia()
            Me.IntestatarioScaricaDatiCatasto()
            Me.IntestatarioCatastoSettaGriglia()
            ' This line is reached only if all eight load and format steps succeed. If a step
            ' throws, the later grids stay empty, because the selection change has already cleared
            ' them, while the grids loaded earlier keep their data.
            Me.CaricamentoNascondi()
        Catch ex As Exception
            Me.CaricamentoNascondi()
            MessageBox.Show(ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub IntestatarioScaricaDatiDocfa()
        ' With no selected holder the grid is cleared and the caption shows zero elements instead
        ' of querying. The same guard opens each download method.
        If Me.grdRIIntestatari.SelectedRows.Count = 0 Then
            Me.tabRIDocfa.Text = "DOCFA - 0 elementi"
            Me.grdRIDocfa.DataSource = Nothing
            Exit Sub
        End If

        ' The field list passed to docfa.Ricerca decides the column names of the result. The
        ' aliases FabMD, Provenienza and CF, and the bare DescrizioneVariazione taken from
        ' TipoVariazione.DescrizioneVariazione, are the exact names that
        ' IntestatarioDatiDocfaSettaGriglia looks up. Renaming a field here means renaming it
        ' there too.
        Dim campi As String
        Dim docfa As New Docfa

        campi = "          fIDImport, fIDImportIDDocfa                   ,IDUnitaImmobiliari                             ,FMD AS FabMD  ,'D' AS Provenienza, Sezione                   ,Foglio                       , Numero                    , Denominatore       , Subalterno                   , TipoVariazione.DescrizioneVariazione                                      , Planimetria                                 ,PeriodoRiferimento            ,fIDDocfa            ,AnnoCostruzione        ,AnnoRistrutturazione         , Categoria                , Piano                          , Classe                ,SuperficieCatastale                              ,Rendita              , SupTotMod2NB        , SupLordaA       , SupNettaA       ,SupNettaMagg80        ,AccIndBC        ,DipEsclusiveDE        ,PertinenzeEsclusiveFH        ,Altezza        ,AreeScoperte        ,Indirizzo                                                                                                                                      , Civico                          , DataRealizzazione       , DichiaranteCognome      , DichiaranteNome      ,IntestatariCF      ,IntestatariDenominazione      ,fIDFMDImmobile,DocfaIndicizzazione.IntestatariCF AS CF"
        ' Only the first selected row is used. A database null in either cell becomes an empty
        ' string through DBNull.ToString. Every other criterion is passed as an empty string.
        Fn.GrigliaRiempi(Me.grdRIDocfa, docfa.Ricerca(campi, "", Me.grdRIIntestatari.SelectedRows(0).Cells("CodiceFiscale").Value.ToString, Me.grdRIIntestatari.SelectedRows(0).Cells("PartitaIVA").Value.ToString, "", "", "", "", ""))
        Me.tabRIDocfa.Text = "DOCFA - " & Me.grdRIDocfa.Rows.Count.ToString & " elementi visualizzati"
        ' Selecting the first row, when one exists, gives the detail grid an initial selection
        ' after each load.
        If Me.grdRIDocfa.Rows.Count > 0 Then Me.grdRIDocfa.Rows(0).Selected = True
    End Sub

    ''' <summary>
    ''' Every column named here must be produced by the campi list in IntestatarioScaricaDatiDocfa.
    ''' Unlike the metric-data formatter, this method has no early exit, so it runs even when the
    ''' download method has just cleared the grid.
    ''' </summary>
    Public Sub IntestatarioDatiDocfaSettaGriglia()
        With Me.grdRIDocfa
            .Columns("fIDImport").Visible = False
            .Columns("fIDImportIDDocfa").Visible = False
            .Columns("IDUnitaImmobiliari").Visible = False
            ' FabMD comes from the FMD field and is highlighted in bold blue Verdana 7 so that it
            ' stands out from the other columns.
            .Columns("FabMD").HeaderText = "FMD"
            .Columns("FabMD").DefaultCellStyle.ForeColor = Color.Blue
            .Columns("FabMD").DefaultCellStyle.Font = New Font("Verdana", 7, FontStyle.Bold)
            .Columns("FabMD").Width = 33
            .Columns("Provenienza").HeaderText = "P"
            .Columns("Provenienza").Width = 25
            .Columns("Sezione").HeaderText = "Sez."
            .Columns("Sezione").Width = 28
            .Columns("Foglio").HeaderText = "Foglio"
            .Columns("Foglio").Width = 34
            .Columns("Numero").HeaderText = "Num. Part."
            .Columns("Numero").Width = 32
            .Columns("Denominatore").HeaderText = "Den."
            .Columns("Denominatore").Width = 32
            .Columns("Subalterno").HeaderText = "Sub."
            .Columns("Subalterno").Width = 32
            .Columns("DescrizioneVariazione").HeaderText = "Tip.Var."
            .Columns("DescrizioneVariazione").Width = 72
            .Columns("Planimetria").HeaderText = "Planimetria"
            .Columns("Planimetria").Width = 87
            .Columns("PeriodoRiferimento").HeaderText = "P.Rif"
            .Columns("PeriodoRiferimento").Width = 50
            .Columns("fIDDocfa").HeaderText = "Docfa"
            .Columns("fIDDocfa").Width = 66
            .Columns("AnnoCostruzione").HeaderText = "Ann. Costr."
            .Columns("AnnoCostruzione").Width = 35
            .Columns("AnnoRistrutturazione").HeaderText = "Ann. Ristr."
            .Columns("AnnoRistrutturazione").Width = 35
            .Columns("Categoria").HeaderText = "Cat."
            .Columns("Categoria").Width = 35
            .Columns("Piano").HeaderText = "Piano"
            .Columns("Piano").Width = 36
            .Columns("Classe").HeaderText = "Clas."
            .Columns("Classe").Width = 35
            .Columns("SuperficieCatastale").HeaderText = "Sup.Cat"
            .Columns("SuperficieCatastale").Width = 50
            .Columns("Rendita").HeaderText = "Rendita"
            .Columns("Rendita").Width = 50
            .Columns("SupLordaA").HeaderText = "Sup.Lor. (A)"
            .Columns("SupLordaA").Width = 50
            .Columns("SupNettaA").HeaderText = "Sup.Net. (A)"
            .Columns("SupNettaA").Width = 50
            .Columns("SupTotMod2NB").HeaderText = "Sup.Tot. Mod.2NB"
            .Columns("SupTotMod2NB").Width = 55
            .Columns("SupNettaMagg80").HeaderText = "Sup.Net. >80%"
            .Columns("SupNettaMagg80").Width = 48
            .Columns("AccIndBC").HeaderText = "Acc.Ind. (B-C)"
            .Columns("AccIndBC").Width = 47
            .Columns("DipEsclusiveDE").HeaderText = "Dip.Esc. (D-E)"
            .Columns("DipEsclusiveDE").Width = 45
            .Columns("PertinenzeEsclusiveFH").HeaderText = "Pert.Esc. (F-H)"
            .Columns("PertinenzeEsclusiveFH").Width = 48
            .Columns("AreeScoperte").HeaderText = "Aree Scoperte"
            .Columns("AreeScoperte").Width = 51
            .Columns("Altezza").HeaderText = "Altezza"
            .Columns("Altezza").Width = 55
            .Columns("Indirizzo").HeaderText = "Indirizzo"
            .Columns("Indirizzo").Width = 120
            .Columns("Civico").HeaderText = "Civico"
            .Columns("Civico").Width = 65
            .Columns("DataRealizzazione").HeaderText = "Data.Realiz."
            .Columns("DataRealizzazione").Width = 70
            .Columns("DichiaranteCognome").HeaderText = "Cognome Dich."
            .Columns("DichiaranteCognome").Width = 120
            .Columns("DichiaranteNome").HeaderText = "Nome Dich."
            .Columns("DichiaranteNome").Width = 120
            .Columns("IntestatariCF").HeaderText = "Cod.Fisc.Intestatari"
            .Columns("IntestatariCF").Width = 150
            .Columns("IntestatariDenominazione").HeaderText = "Denominazione Intestatari"
            .Columns("IntestatariDenominazione").Width = 160
            .Columns("fIDFMDImmobile").Visible = False
            .Columns("CF").Visible = False
        End With
    End Sub

    ''' <summary>
    ''' This mirrors the Docfa download but queries through a new Tarsu instance with
    ''' FabbricatoRicerca. The fiscal code and VAT number come from the first selected holder row,
    ''' and the remaining five criteria are empty strings.
    ''' </summary>
    Public Sub IntestatarioScaricaDatiDatiMetrici()
        If Me.grdRIIntestatari.SelectedRows.Count = 0 Then
            Me.tabRIDatiMetrici.Text = "DATI METRICI - 0 elementi"
            Me.grdRIDatiMetrici.DataSource = Nothing
            Exit Sub
        End If
        Dim gestionale As New Tarsu
        Fn.GrigliaRiempi(Me.grdRIDatiMetrici, gestionale.FabbricatoRicerca(Me.grdRIIntestatari.SelectedRows(0).Cells("CodiceFiscale").Value.ToString, Me.grdRIIntestatari.SelectedRows(0).Cells("PartitaIVA").Value.ToString, "", "", "", "", "", True))
        Me.tabRIDatiMetrici.Text = "DATI METRICI - " & Me.grdRIDatiMetrici.Rows.Count.ToString & " elementi visualizzati"
        If Me.grdRIDatiMetrici.Rows.Count > 0 Then Me.grdRIDatiMetrici.Rows(0).Selected = True
    End Sub

    Public Sub IntestatarioDatiMetriciSettaGriglia()
        ' When the download method has set DataSource to Nothing because no holder was selected,
        ' the grid has no columns. This early exit skips the lookups that would otherwise fail on
        ' missing names.
        If Me.grdRIDatiMetrici.Columns.Count = 0 Then Exit Sub
        With Me.grdRIDatiMetrici
            ' Uiu_Id, IDImport and CF are hidden rather than removed, so their values remain
            ' readable from the row cells.
            .Columns("Uiu_Id").Visible = False
            .Columns("Categoria").Width = 30
            .Columns("Categoria").HeaderText = "Cat."
            .Columns("DescrizioneCategoria").Width = 160
            .Columns("DescrizioneCategoria").HeaderText = "Descrizione Cat."
            .Columns("SezUrb").Width = 48
            .Columns("SezUrb").HeaderText = "Sezione"
            .Columns("Foglio").Width = 40
            .Columns("Foglio").HeaderText = "Foglio"
            .Columns("Numero").Width = 45
            .Columns("Numero").HeaderText = "Numero"
            .Columns("Denominatore").Width = 50
            .Columns("Denominatore").HeaderText = "Denominatore"
            .Columns("Sub").Width = 60
            .Columns("Sub").HeaderText = "Subalterno"
            .Columns("IDImport").Visible = False
            .Columns("Superficie").Width = 50
            .Columns("Superficie").HeaderText = "Sup.Cat."
            .Columns("TotAmb").Width = 50
            .Columns("TotAmb").HeaderText = "Tot.Amb."
            .Columns("TotA").Width = 40
            .Columns("TotA").HeaderText = "Tot.A"
            .Columns("TotB").Width = 40
            .Columns("TotB").HeaderText = "Tot.B"
            .Columns("TotC").Width = 40
            .Columns("TotC").HeaderText = "Tot.C"
            .Columns("TotH").Width = 40
            .Columns("TotH").HeaderText = "Tot.H"
            .Columns("IndirizzoFabbricato").Width = 125
            .Columns("IndirizzoFabbricato").HeaderText = "Indirizzo"
            .Columns("Localita").Width = 90
            .Columns("Localita").HeaderText = "Località"
            .Columns("Piano").Width = 50
            .Columns("Piano").HeaderText = "Piano"
            .Columns("Interno").Width = 50
            .Columns("Interno").HeaderText = "Interno"
            .Columns("Scala").Width = 45
            .Columns("Scala").HeaderText = "Scala"
            .Columns("CF").Visible = False
        End With
    End Sub

    ''' <summary>
    ''' The catastro data is queried through Catasto.FabbricatoRicerca, called on Catasto directly
    ''' rather than on a new instance as in the Docfa and metric-data methods. As elsewhere, the
    ''' first selected holder's fiscal code and VAT number are the only non-empty criteria.
    ''' </summary>
    Public Sub IntestatarioScaricaDatiCatasto()
        If Me.grdRIIntestatari.SelectedRows.Count = 0 Then
            Me.tabRICatasto.Text = "CATASTO - 0 elementi"
            Me.grdRICatasto.DataSource = Nothing
            Exit Sub
        End If
        Fn.GrigliaRiempi(Me.grdRICatasto, Catasto.FabbricatoRicerca(Me.grdRIIntestatari.SelectedRows(0).Cells("CodiceFiscale").Value.ToString, Me.grdRIIntestatari.SelectedRows(0).Cells("PartitaIVA").Value.ToString, "", "", "", ""))
        ' The caption count is taken after the fill and replaces the connection caption set by the
        ' selection-change handler. For example, 5 rows produce "CATASTO - 5 elementi
        ' visualizzati".
        Me.tabRICatasto.Text = "CATASTO - " & Me.grdRICatasto.Rows.Count.ToString & " elementi visualizzati"
        If Me.grdRICatasto.Rows.Count > 0 Then Me.grdRICatasto.Rows(0).Selected = True
    End Sub

#End Region

End Class
