' Supports the property search tab and the owner tab of the TARSU explorer form. A search fills
' grdRDDenunceImmobili from TARSUGestionale.ImmobiliRicerca. Changing the selected row clears the
' four detail grids. Double-clicking a row loads owners, DOCFA, metric data and land-registry data
' for that row's cadastral identifiers. Each "Scarica" loader fills a grid through GrigliaRiempi,
' and its matching "SettaGriglia" formatter then renames, sizes or hides columns by name, so a
' formatter only has work to do after its loader has populated the grid. pnlCaricamento is shown
' before each sequence and hidden afterwards on both the success path and the exception path.
Imports System.Data.OleDb
Imports LicenseManager

Partial Public Class frmEsploraGestionaleTarsu
    Inherits TaresForm

#Region "Pulizia"
    ''' <summary>
    ''' Formats the owner tab's land-registry grid. It exits when the grid has no columns, which is
    ''' the state left after its DataSource is set to Nothing. Every name used below must match a
    ''' column of the bound result, or that line fails. The layout repeats
    ''' ImmobileCatastoSettaGriglia, so both land-registry grids look the same; fIDImport,
    ''' IdentificativoImmobile and CF stay in the rows but are hidden.
    ''' </summary>
    Public Sub IntestatarioCatastoSettaGriglia()
        If grdRICatasto.Columns.Count = 0 Then Exit Sub
        With grdRICatasto
            .Columns("fIDImport").Visible = False
            .Columns("IdentificativoImmobile").Visible = False
            .Columns("SezioneUrbana").HeaderText = "Sezione"
            .Columns("SezioneUrbana").Width = 65
            .Columns("Foglio").HeaderText = "Foglio"
            .Columns("Foglio").Width = 65
            .Columns("Numero").HeaderText = "Numero"
            .Columns("Numero").Width = 65
            .Columns("Subalterno").HeaderText = "Subalt."
            .Columns("Subalterno").Width = 65
            .Columns("IndirizImmobile").HeaderText = "Indirizzo"
            .Columns("IndirizImmobile").Width = 175
            .Columns("Categoria").HeaderText = "Categoria"
            .Columns("Categoria").Width = 55
            .Columns("Classe").HeaderText = "Classe"
            .Columns("Classe").Width = 55
            .Columns("Consistenza").HeaderText = "Cons."
            .Columns("Consistenza").Width = 55
            .Columns("Superficie").HeaderText = "Superficie"
            .Columns("Superficie").Width = 65
            .Columns("RenditaLire").HeaderText = "Rendita(L.)"
            .Columns("RenditaLire").Width = 70
            .Columns("RenditaEuro").HeaderText = "Rendita(€)"
            .Columns("RenditaEuro").Width = 75
            .Columns("Annotazione").HeaderText = "Annotazione"
            .Columns("Annotazione").Width = 120
            .Columns("CF").Visible = False
        End With
    End Sub
    ''' <summary>
    ''' Loads the declarations and properties of the owner selected in grdRIIntestatari. With no
    ''' selected owner it resets the count label and unbinds the grid, which leaves zero columns for
    ''' IntestatarioDenunceImmobiliSettaGriglia to skip.
    ''' </summary>
    Public Sub IntestatarioScaricaDatiDenunceImmobili()
        If grdRIIntestatari.SelectedRows.Count = 0 Then
            lblRINumeroDenunceImmobili.Text = "0 elementi visualizzati"
            grdRIDenunceImmobili.DataSource = Nothing
            Exit Sub
        End If
        ' Only the first selected row is used, even when several rows are selected. Its
        ' CodiceContribuente cell is passed as text to IntestatarioRicercaDenunceImmobili.
        GrigliaRiempi(grdRIDenunceImmobili, TARSUGestionale.IntestatarioRicercaDenunceImmobili(grdRIIntestatari.SelectedRows(0).Cells("CodiceContribuente").Value.ToString))
        ' The label counts the grid rows after binding. For example, 3 rows gives "3 elementi
        ' visualizzati".
        lblRINumeroDenunceImmobili.Text = grdRIDenunceImmobili.Rows.Count.ToString & " elementi visualizzati"
    End Sub
    ''' <summary>
    ''' Uses the same captions as ImmobileSettaGriglia, with two differences: no column is hidden
    ''' here, and SuperficeCatastale is 65 wide instead of 63. It exits early when the grid is
    ''' unbound.
    ''' </summary>
    Public Sub IntestatarioDenunceImmobiliSettaGriglia()
        If grdRIDenunceImmobili.Columns.Count = 0 Then Exit Sub
        With grdRIDenunceImmobili
            .Columns("AnnoDenuncia").HeaderText = "AnnoDenuncia"
            .Columns("AnnoDenuncia").Width = 85
            .Columns("NumeroDenuncia").HeaderText = "Num.Denuncia"
            .Columns("NumeroDenuncia").Width = 85
            .Columns("DataDenuncia").HeaderText = "Data"
            .Columns("DataDenuncia").Width = 75
            .Columns("DataFineDenuncia").HeaderText = "DataFine"
            .Columns("DataFineDenuncia").Width = 75
            .Columns("SuperficieDichiarata").HeaderText = "Sup.Dichiarata"
            .Columns("SuperficieDichiarata").Width = 90
            .Columns("DescrizioneVia").HeaderText = "Indirizzo"
            .Columns("DescrizioneVia").Width = 160
            .Columns("NumeroCivico").HeaderText = "Civico"
            .Columns("NumeroCivico").Width = 43
            .Columns("Esponente").HeaderText = "Esponente"
            .Columns("Esponente").Width = 60
            .Columns("SezioneCatastale").HeaderText = "Sezione"
            .Columns("SezioneCatastale").Width = 50
            .Columns("FoglioCatastale").HeaderText = "Foglio"
            .Columns("FoglioCatastale").Width = 50
            .Columns("NumeroMappaleCatastale").HeaderText = "Numero"
            .Columns("NumeroMappaleCatastale").Width = 50
            .Columns("SubalternoCatastale").HeaderText = "Subalt."
            .Columns("SubalternoCatastale").Width = 45
            .Columns("SuperficeCatastale").HeaderText = "Sup.Cat."
            .Columns("SuperficeCatastale").Width = 65
        End With
    End Sub
#End Region

#Region "Cerca Immobili"
    ''' <summary>
    ''' Refresh and Update force the loading panel to paint at once. The search that follows runs
    ''' synchronously on the UI thread, so the panel would otherwise not appear until the work has
    ''' already finished.
    ''' </summary>
    Public Sub CaricamentoMostra()
        pnlCaricamento.Visible = True
        pnlCaricamento.Refresh()
        pnlCaricamento.Update()
    End Sub
    ''' <summary>
    ''' Hides the loading panel. Callers invoke it on the normal path and in their Catch block, so
    ''' an error never leaves the panel showing.
    ''' </summary>
    Public Sub CaricamentoNascondi()
        pnlCaricamento.Visible = False
    End Sub
    ''' <summary>
    ''' Checks that both date filters are either blank or valid dates in the FormatoData.Completo
    ''' format. Whitespace-only text counts as blank, because Trim turns "  " into "". At the first
    ''' invalid field it warns, moves focus there and returns False, so the second field is only
    ''' checked once the first one passes.
    ''' </summary>
    Public Function ImmobiliValidaDati() As Boolean
        If Not IsDate(txtRDFiltroDataDenuncia.Text, FormatoData.Completo) And Not txtRDFiltroDataDenuncia.Text.Trim = "" Then
            MessageBox.Show("Filtro data denuncia non valido", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRDFiltroDataDenuncia.Focus()
            Return False
        End If
        If Not IsDate(txtRDDataFineDenuncia.Text, FormatoData.Completo) And Not txtRDDataFineDenuncia.Text.Trim = "" Then
            MessageBox.Show("Filtro data fine denuncia non valido", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtRDDataFineDenuncia.Focus()
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Every filter is passed as the raw text of its control, combo boxes included. Nothing is
    ''' parsed here, so values such as the surface range SupDa/SupA reach ImmobiliRicerca exactly as
    ''' typed.
    ''' </summary>
    Public Sub ImmobileCerca()
        GrigliaRiempi(grdRDDenunceImmobili, TARSUGestionale.ImmobiliRicerca(txtRDFiltroAnno.Text, txtRDFiltroNumDichiarazione.Text, _
                                                                  txtRDFiltroDataDenuncia.Text, txtRDDataFineDenuncia.Text, txtRDFiltroIndirizzo.Text, _
                                                                  txtRDFiltroCivico.Text, txtRDFiltroSezione.Text, txtRDFiltroFoglio.Text, txtRDFiltroNumero.Text, _
                                                                  txtRDFiltroSubalterno.Text, txtRDFiltroSupDa.Text, txtRDFiltroSupA.Text, cmbRDIncrocioCatasto.Text, _
                                                                  cmbRDIncrocioDocfa.Text, cmbRDIncrocioDatiMerici.Text))
        ' The result count shown comes from the bound grid's row count, not from the query.
        lblRDNumeroRisultati.Text = grdRDDenunceImmobili.Rows.Count.ToString & " elementi visualizzati"
    End Sub
    ''' <summary>
    ''' Unlike the other formatters, this one has no guard for an unbound grid. It relies on
    ''' ImmobileCerca having just bound a result in btnRDCerca_Click. CodiceContribuenteTARSU is
    ''' hidden but kept in each row because ImmobileScaricaDatiIntestatari reads the contributor
    ''' code from it.
    ''' </summary>
    Public Sub ImmobileSettaGriglia()
        With grdRDDenunceImmobili
            .Columns("CodiceContribuenteTARSU").Visible = False
            .Columns("AnnoDenuncia").HeaderText = "AnnoDenuncia"
            .Columns("AnnoDenuncia").Width = 85
            .Columns("NumeroDenuncia").HeaderText = "Num.Denuncia"
            .Columns("NumeroDenuncia").Width = 85
            .Columns("DataDenuncia").HeaderText = "Data"
            .Columns("DataDenuncia").Width = 75
            .Columns("DataFineDenuncia").HeaderText = "DataFine"
            .Columns("DataFineDenuncia").Width = 75
            .Columns("SuperficieDichiarata").HeaderText = "Sup.Dichiarata"
            .Columns("SuperficieDichiarata").Width = 90
            .Columns("DescrizioneVia").HeaderText = "Indirizzo"
            .Columns("DescrizioneVia").Width = 160
            .Columns("NumeroCivico").HeaderText = "Civico"
            .Columns("NumeroCivico").Width = 43
            .Columns("Esponente").HeaderText = "Esponente"
            .Columns("Esponente").Width = 60
            .Columns("SezioneCatastale").HeaderText = "Sezione"
            .Columns("SezioneCatastale").Width = 50
            .Columns("FoglioCatastale").HeaderText = "Foglio"
            .Columns("FoglioCatastale").Width = 50
            .Columns("NumeroMappaleCatastale").HeaderText = "Numero"
            .Columns("NumeroMappaleCatastale").Width = 50
            .Columns("SubalternoCatastale").HeaderText = "Subalt."
            .Columns("SubalternoCatastale").Width = 45
            .Columns("SuperficeCatastale").HeaderText = "Sup.Cat."
            .Columns("SuperficeCatastale").Width = 63
        End With
    End Sub
    ''' <summary>
    ''' Validation runs before the loading panel is shown, so a date warning never appears over a
    ''' visible panel. Formatting must follow the search because the columns it renames only exist
    ''' once the result is bound. Any exception from the search or the formatting hides the panel
    ''' and is shown as an error message.
    ''' </summary>
    Private Sub btnRDCerca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRDCerca.Click
        Try
            If Not ImmobiliValidaDati() Then Exit Sub

            CaricamentoMostra()
            ImmobileCerca()
            ImmobileSettaGriglia()
            CaricamentoNascondi()
        Catch ex As Exception
            CaricamentoNascondi()
            MessageBox.Show(ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Only resets the filter controls; the result grid keeps its rows until the next search.
    ''' Setting SelectedIndex to 0 requires each of the three combo boxes to contain at least one
    ''' item, otherwise that assignment throws.
    ''' </summary>
    Private Sub btnRDSvuotaFiltri_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRDSvuotaFiltri.Click
        txtRDFiltroAnno.Clear()
        txtRDFiltroNumDichiarazione.Clear()
        txtRDFiltroDataDenuncia.Text = ""
        txtRDDataFineDenuncia.Text = ""
        txtRDFiltroIndirizzo.Text = ""
        txtRDFiltroCivico.Clear()
        txtRDFiltroSezione.Clear()
        txtRDFiltroFoglio.Clear()
        txtRDFiltroNumero.Clear()
        txtRDFiltroSubalterno.Clear()
        txtRDFiltroSupDa.Clear()
        txtRDFiltroSupA.Clear()
        cmbRDIncrocioDatiMerici.SelectedIndex = 0
        cmbRDIncrocioCatasto.SelectedIndex = 0
        cmbRDIncrocioDocfa.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Passes the live result grid itself to the print dialog with a fixed heading, and shows the
    ''' dialog modally.
    ''' </summary>
    Private Sub btnStampaGrigliaImmobile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStampaGrigliaImmobile.Click
        Dim frmS As New frmStampaGriglia
        frmS.Griglia = grdRDDenunceImmobili
        frmS.Intestazione = "Denunce/Immobili"
        frmS.ShowDialog()
    End Sub

    ''' <summary>
    ''' Loads the contributors for the first selected declaration/property row, keyed by its hidden
    ''' contributor-code column. With no selection it unbinds the owner grid and shows zero, which
    ''' ImmobileIntestatariSettaGriglia then skips.
    ''' </summary>
    Public Sub ImmobileScaricaDatiIntestatari()
        If grdRDDenunceImmobili.SelectedRows.Count = 0 Then
            lblRDNumeroIntestatari.Text = "0 elementi visualizzati"
            grdRDIntestatari.DataSource = Nothing
            Exit Sub
        End If
        GrigliaRiempi(grdRDIntestatari, TARSUGestionale.ImmobiliRicercaContribuente(grdRDDenunceImmobili.SelectedRows(0).Cells("CodiceContribuenteTarsu").Value.ToString))
        lblRDNumeroIntestatari.Text = grdRDIntestatari.Rows.Count.ToString & " elementi visualizzati"
        ' Selects the first owner when there are results, so the grid opens with a row already
        ' selected.
        If grdRDIntestatari.Rows.Count > 0 Then grdRDIntestatari.Rows(0).Selected = True
    End Sub
    ''' <summary>
    ''' Hides the contributor code but keeps it in each row, and sets captions and widths for the
    ''' residence and identity columns.
    ''' </summary>
    Public Sub ImmobileIntestatariSettaGriglia()
        ' Guard for the unbound case left by the early exit in ImmobileScaricaDatiIntestatari.
        If grdRDIntestatari.Columns.Count = 0 Then Exit Sub
        With grdRDIntestatari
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
    ''' Clearing all four detail grids on every selection change keeps them from showing data
    ''' belonging to a previously selected row. Details only come back on a double-click. Each tab
    ''' caption reports whether its product connection is valid: the DATI METRICI tab checks the
    ''' Civilia product. The loaders later overwrite these captions with row counts.
    ''' </summary>
    Private Sub grdRDDenunceImmobili_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdRDDenunceImmobili.SelectionChanged
        lblRDNumeroIntestatari.Text = "Doppio click sulla riga della denuncia/immobile per scaricare i dati"
        grdRDIntestatari.DataSource = Nothing
        grdRDDocfa.DataSource = Nothing
        grdRDCatasto.DataSource = Nothing
        grdRDDatiMetrici.DataSource = Nothing

        If ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.Docfa) Then
            tabRDDocfa.Text = "DOCFA"
        Else
            tabRDDocfa.Text = "DOCFA - non connesso"
        End If

        If ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.Catasto) Then
            tabRDCatasto.Text = "CATASTO"
        Else
            tabRDCatasto.Text = "CATASTO - non connesso"
        End If

        If ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.Civilia) Then
            tabRDDatiMetrici.Text = "DATI METRICI"
        Else
            tabRDDatiMetrici.Text = "DATI METRICI - non connesso"
        End If
    End Sub
    ''' <summary>
    ''' The event arguments are not used; all details come from the currently selected row, not from
    ''' the clicked cell. Each loader runs before its formatter. If any step throws, the remaining
    ''' steps are skipped, the panel is hidden and the message is shown, so the grids loaded before
    ''' the failure keep their data.
    ''' </summary>
    Private Sub grdRDDenunceImmobili_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdRDDenunceImmobili.CellDoubleClick
        Try
            CaricamentoMostra()
            ImmobileScaricaDatiIntestatari()
            ImmobileIntestatariSettaGriglia()
            ImmobileScaricaDatiDocfa()
            ImmobileDatiDocfaSettaGriglia()
            ImmobileScaricaDatiDatiMetrici()
            ImmobileDatiMetriciSettaGriglia()
            ImmobileScaricaDatiCatasto()
            ImmobileCatastoSettaGriglia()
            CaricamentoNascondi()
        Catch ex As Exception
            CaricamentoNascondi()
            MessageBox.Show(ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A DOCFA lookup needs a selected row with non-empty sheet, parcel number and subaltern; the
    ''' section may be empty. Only the sheet value is trimmed before the emptiness test. When the
    ''' test fails, the grid is unbound and the tab shows zero elements.
    ''' </summary>
    Public Sub ImmobileScaricaDatiDocfa()
        If grdRDDenunceImmobili.SelectedRows.Count = 0 OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("FoglioCatastale").Value.ToString.Trim = "" OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("NumeroMappaleCatastale").Value.ToString = "" OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("SubalternoCatastale").Value.ToString = "" Then
            tabRDDocfa.Text = "DOCFA - 0 elementi"
            grdRDDocfa.DataSource = Nothing
            Exit Sub
        End If

        Dim objDocfa As New Docfa
        Dim C As String

        ' A field list in SQL syntax handed to Docfa.Ricerca. The aliases FabMD and CF, the
        ' constant Provenienza value 'D', and the other field names must match the names
        ' ImmobileDatiDocfaSettaGriglia looks up. The runs of spaces inside the strings do not
        ' change the list.
        C = "          fIDImport, fIDImportIDDocfa " & _
            "                  ,IDUnitaImmobiliari " & _
            "                           ,FMD AS FabMD  ,'D' AS Provenienza, Sezione" & _
            "                   ,Foglio " & _
            "                      , Numero " & _
            "                   , Denominatore       , Subalterno " & _
            "                   , TipoVariazione.DescrizioneVariazione " & _
            "                                      , Planimetria " & _
            "                                 ,PeriodoRiferimento " & _
            "            ,fIDDocfa           ,AnnoCostruzione " & _
            "       ,AnnoRistrutturazione " & _
            "        , Categoria" & _
            "                 , Piano   " & _
            "                       , Classe" & _
            "               ,SuperficieCatastale " & _
            "                             ,Rendita  " & _
            "            , SupTotMod2NB       " & _
            " , SupLordaA       " & _
            ", SupNettaA       " & _
            ",SupNettaMagg80       " & _
            " ,AccIndBC       " & _
            " ,DipEsclusiveDE       " & _
            " ,PertinenzeEsclusiveFH       " & _
            " ,Altezza       " & _
            " ,AreeScoperte       " & _
            ",Indirizzo   " & _
            "                                                    " & _
            "                                                    " & _
            "                                  , Civico   " & _
            "                           , DataRealizzazione " & _
            "      , DichiaranteCognome " & _
            "     , DichiaranteNome       " & _
            ",IntestatariCF      " & _
            ",IntestatariDenominazione      " & _
            ",fIDFMDImmobile " & _
            ",DocfaIndicizzazione.IntestatariCF AS CF"
        ' The arguments are positional: the field list, three empty strings, the section, the
        ' sheet, the number, an empty string, then the subaltern. Their order must follow
        ' Ricerca's parameter order.
        GrigliaRiempi(grdRDDocfa, objDocfa.Ricerca(C, "", "", "", grdRDDenunceImmobili.SelectedRows(0).Cells("SezioneCatastale").Value.ToString, _
                                                                 grdRDDenunceImmobili.SelectedRows(0).Cells("FoglioCatastale").Value.ToString, _
                                                                 grdRDDenunceImmobili.SelectedRows(0).Cells("NumeroMappaleCatastale").Value.ToString, "", _
                                                                 grdRDDenunceImmobili.SelectedRows(0).Cells("SubalternoCatastale").Value.ToString))
        ' After a successful lookup the tab caption shows the row count, replacing the connection
        ' text set on selection change.
        tabRDDocfa.Text = "DOCFA - " + grdRDDocfa.Rows.Count.ToString & " elementi visualizzati"
        If grdRDDocfa.Rows.Count > 0 Then grdRDDocfa.Rows(0).Selected = True
    End Sub
    ''' <summary>
    ''' Formats the DOCFA grid and exits when it is unbound. The import identifiers, fIDFMDImmobile
    ''' and CF are hidden. FabMD is drawn in bold blue 7-point Verdana to stand out among the many
    ''' narrow surface columns.
    ''' </summary>
    Public Sub ImmobileDatiDocfaSettaGriglia()
        If grdRDDocfa.Columns.Count = 0 Then Exit Sub
        With grdRDDocfa
            .Columns("fIDImport").Visible = False
            .Columns("fIDImportIDDocfa").Visible = False
            .Columns("IDUnitaImmobiliari").Visible = False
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
    ''' Uses the same identifier guard as the DOCFA loader. The metric data come from a new Tarsu
    ''' instance's FabbricatoRicerca, called with empty strings in the first two and sixth positions
    ''' and True as the last argument.
    ''' </summary>
    Public Sub ImmobileScaricaDatiDatiMetrici()
        If grdRDDenunceImmobili.SelectedRows.Count = 0 OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("FoglioCatastale").Value.ToString.Trim = "" OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("NumeroMappaleCatastale").Value.ToString = "" OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("SubalternoCatastale").Value.ToString = "" Then
            tabRDDatiMetrici.Text = "DATI METRICI - 0 elementi"
            grdRDDatiMetrici.DataSource = Nothing
            Exit Sub
        End If

        Dim CIV As New Tarsu
        GrigliaRiempi(grdRDDatiMetrici, CIV.FabbricatoRicerca("", "", grdRDDenunceImmobili.SelectedRows(0).Cells("SezioneCatastale").Value.ToString, _
                                                              grdRDDenunceImmobili.SelectedRows(0).Cells("FoglioCatastale").Value.ToString, _
                                                              grdRDDenunceImmobili.SelectedRows(0).Cells("NumeroMappaleCatastale").Value.ToString, "", _
                                                              grdRDDenunceImmobili.SelectedRows(0).Cells("SubalternoCatastale").Value.ToString, True))
        tabRDDatiMetrici.Text = "DATI METRICI - " + grdRDDatiMetrici.Rows.Count.ToString & " elementi visualizzati"
        If grdRDDatiMetrici.Rows.Count > 0 Then grdRDDatiMetrici.Rows(0).Selected = True
    End Sub
    ''' <summary>
    ''' Formats the metric-data grid and exits when it is unbound. Uiu_Id, IDImport and CF are
    ''' hidden; the room and area totals get narrow columns with short captions.
    ''' </summary>
    Public Sub ImmobileDatiMetriciSettaGriglia()
        If grdRDDatiMetrici.Columns.Count = 0 Then Exit Sub
        With grdRDDatiMetrici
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
    ''' Uses the same identifier guard as the other detail loaders. The lookup is made through
    ''' Catasto.FabbricatoRicerca without creating an instance, unlike the DOCFA and metric-data
    ''' loaders, and passes two leading empty strings followed by section, sheet, number and
    ''' subaltern.
    ''' </summary>
    Public Sub ImmobileScaricaDatiCatasto()
        If grdRDDenunceImmobili.SelectedRows.Count = 0 OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("FoglioCatastale").Value.ToString.Trim = "" OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("NumeroMappaleCatastale").Value.ToString = "" OrElse _
           grdRDDenunceImmobili.SelectedRows(0).Cells("SubalternoCatastale").Value.ToString = "" Then
            tabRDCatasto.Text = "CATASTO - 0 elementi"
            grdRDCatasto.DataSource = Nothing
            Exit Sub
        End If

        GrigliaRiempi(grdRDCatasto, Catasto.FabbricatoRicerca("", "", grdRDDenunceImmobili.SelectedRows(0).Cells("SezioneCatastale").Value.ToString, _
                                                 grdRDDenunceImmobili.SelectedRows(0).Cells("FoglioCatastale").Value.ToString, _
                                                 grdRDDenunceImmobili.SelectedRows(0).Cells("NumeroMappaleCatastale").Value.ToString, _
                                                 grdRDDenunceImmobili.SelectedRows(0).Cells("SubalternoCatastale").Value.ToString))
        tabRDCatasto.Text = "CATASTO - " + grdRDCatasto.Rows.Count.ToString & " elementi visualizzati"
        If grdRDCatasto.Rows.Count > 0 Then grdRDCatasto.Rows(0).Selected = True
    End Sub
    ''' <summary>
    ''' Same column layout as IntestatarioCatastoSettaGriglia; a column rename in the land-registry
    ''' result has to be applied in both. It exits when the grid is unbound.
    ''' </summary>
    Public Sub ImmobileCatastoSettaGriglia()
        If grdRDCatasto.Columns.Count = 0 Then Exit Sub
        With grdRDCatasto
            .Columns("fIDImport").Visible = False
            .Columns("IdentificativoImmobile").Visible = False
            .Columns("SezioneUrbana").HeaderText = "Sezione"
            .Columns("SezioneUrbana").Width = 65
            .Columns("Foglio").HeaderText = "Foglio"
            .Columns("Foglio").Width = 65
            .Columns("Numero").HeaderText = "Numero"
            .Columns("Numero").Width = 65
            .Columns("Subalterno").HeaderText = "Subalt."
            .Columns("Subalterno").Width = 65
            .Columns("IndirizImmobile").HeaderText = "Indirizzo"
            .Columns("IndirizImmobile").Width = 175
            .Columns("Categoria").HeaderText = "Categoria"
            .Columns("Categoria").Width = 55
            .Columns("Classe").HeaderText = "Classe"
            .Columns("Classe").Width = 55
            .Columns("Consistenza").HeaderText = "Cons."
            .Columns("Consistenza").Width = 55
            .Columns("Superficie").HeaderText = "Superficie"
            .Columns("Superficie").Width = 65
            .Columns("RenditaLire").HeaderText = "Rendita(L.)"
            .Columns("RenditaLire").Width = 70
            .Columns("RenditaEuro").HeaderText = "Rendita(€)"
            .Columns("RenditaEuro").Width = 75
            .Columns("Annotazione").HeaderText = "Annotazione"
            .Columns("Annotazione").Width = 120
            .Columns("CF").Visible = False
        End With
    End Sub
#End Region
End Class
