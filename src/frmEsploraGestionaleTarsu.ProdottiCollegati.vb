' Hands the record selected in one of the form's grids to a linked external product through
' LicenseManager.ProductLink. Each button handler checks that the file returned by GetProductLink
' for the target product exists, then requires a selected row, then fills an Azione with a command
' and positional parameters and sends it with the Sicurezza credentials. The RI handlers send
' "EsploraDati_CF" with an identifier, while the RD handlers send "EsploraDati_IMM" with four
' values from the selected row. The two context menus work in two steps: Opening hit-tests the
' mouse and stores the clicked row in the menu's Tag, and ItemClicked later reads that Tag to send
' "RicercaIncrociata_CF" to GePra. Every handler catches its exceptions and shows them in a
' warning message box.
Imports Orm
Imports Tares.GestioneUtenze
Imports System.Math
Imports System.IO
Imports System.ComponentModel

Partial Public Class frmEsploraGestionaleTarsu
    Inherits TaresForm

#Region "Leggi Tarsu/Catasto/Docfa"
        ''' <summary>
        ''' Sends the CF of the first selected row of grdRIDatiMetrici to Leggi Tarsu; if several
        ''' rows are selected, only SelectedRows.Item(0) is used.
        ''' </summary>
        Private Sub btnRIApriLeggiTarsu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRIApriLeggiTarsu.Click
            Try
                ' GetProductLink yields a path for the product, and the handler stops here when
                ' that file is absent, so the user gets the configuration hint instead of a later
                ' SendAction failure.
                If System.IO.File.Exists(LicenseManager.ProductLink.GetProductLink(LicenseManager.ProductInfo.ProductType.LeggiTarsu)) = False Then
                    MessageBox.Show("Connessione con il prodotto Leggi Tarsu non disponibile:" + vbCrLf + " -E probabile che non si disponga di questo prodotto" + vbCrLf + " -Se si disponde del prodotto andare in File->Configurazione collegamento prodotti per configurarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' SelectedRows.Item(0) below would throw on an empty selection, so this check must
                ' come before any cell is read.
                If grdRIDatiMetrici.SelectedRows.Count = 0 Then
                    MessageBox.Show("Selezionare una riga da visualizzare in Leggi Tarsu", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim azione As New LicenseManager.ProductLink.Azione
                azione.Comando = "EsploraDati_CF"
                ' A DBNull cell turns into an empty string through ToString and is sent as is; a
                ' cell whose Value is Nothing throws, and the Catch shows that message.
                azione.Parametri.Add(grdRIDatiMetrici.SelectedRows.Item(0).Cells("CF").Value.ToString)
                ' The action carries the current user's Username and Password, so the receiving
                ' product gets the same credentials as this session.
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.LeggiTarsu, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                ' Any failure, from the file check to SendAction, ends here as a warning instead
                ' of propagating out of the click handler.
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Same sequence as the Leggi Tarsu button, but it targets Leggi Catasto and reads the CF
        ''' column of grdRICatasto.
        ''' </summary>
        Private Sub btnRIApriLeggiCatasto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRIApriLeggiCatasto.Click
            Try
                If System.IO.File.Exists(LicenseManager.ProductLink.GetProductLink(LicenseManager.ProductInfo.ProductType.LeggiCatasto)) = False Then
                    MessageBox.Show("Connessione con il prodotto Leggi Catasto non disponibile:" + vbCrLf + " -E probabile che non si disponga di questo prodotto" + vbCrLf + " -Se si disponde del prodotto andare in File->Configurazione collegamento prodotti per configurarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If grdRICatasto.SelectedRows.Count = 0 Then
                    MessageBox.Show("Selezionare una riga da visualizzare in Leggi Catasto", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim azione As New LicenseManager.ProductLink.Azione
                azione.Comando = "EsploraDati_CF"
                azione.Parametri.Add(grdRICatasto.SelectedRows.Item(0).Cells("CF").Value.ToString)
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.LeggiCatasto, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Sends to Leggi Docfa the identifier of the selected owner in grdRIIntestatari, but only
        ''' if the selected Docfa row's CF text contains it.
        ''' </summary>
        Private Sub btnRIApriLeggiDocfa_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRIApriLeggiDocfa.Click
            Try
                If System.IO.File.Exists(LicenseManager.ProductLink.GetProductLink(LicenseManager.ProductInfo.ProductType.LeggiDocfa)) = False Then
                    MessageBox.Show("Connessione con il prodotto Leggi Docfa non disponibile:" + vbCrLf + " -E probabile che non si disponga di questo prodotto" + vbCrLf + " -Se si disponde del prodotto andare in File->Configurazione collegamento prodotti per configurarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If grdRIDocfa.SelectedRows.Count = 0 Then
                    MessageBox.Show("Selezionare una riga da visualizzare in Leggi Docfa", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                '|2| questo meccanismo fa in modo che da una riga istsu test docfa selezionata ci siano due link per i rispettivi intestazioni docfa/codice fiscale
                Dim CF As String
                ' The match ignores case because both sides are upper-cased, yet the value sent
                ' keeps the owner cell's own casing; for example a Docfa CF of "AB12;CD34" and an
                ' owner CodiceFiscale of "cd34" match and "cd34" is sent. Contains is a substring
                ' test, so an empty CodiceFiscale is found in any text and takes this branch. If
                ' no owner row is selected, Item(0) throws and the Catch reports it.
                If grdRIDocfa.SelectedRows.Item(0).Cells("CF").Value.ToString.ToUpper.Contains(grdRIIntestatari.SelectedRows.Item(0).Cells("CodiceFiscale").Value.ToString.ToUpper) Then
                    CF = grdRIIntestatari.SelectedRows.Item(0).Cells("CodiceFiscale").Value.ToString
                ElseIf grdRIIntestatari.SelectedRows.Item(0).Cells("PartitaIVA").Value.ToString <> "" AndAlso grdRIDocfa.SelectedRows.Item(0).Cells("CF").Value.ToString.ToUpper.Contains(grdRIIntestatari.SelectedRows.Item(0).Cells("PartitaIVA").Value.ToString.ToUpper) Then
                    CF = grdRIIntestatari.SelectedRows.Item(0).Cells("PartitaIVA").Value.ToString
                Else
                    ' When neither identifier appears in the Docfa row, the action is still sent,
                    ' with "-1" as its single parameter.
                    CF = "-1"
                End If

                Dim azione As New LicenseManager.ProductLink.Azione
                azione.Comando = "EsploraDati_CF"
                azione.Parametri.Add(CF)
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.LeggiDocfa, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Sends four values of the first selected row of grdRDDatiMetrici to Leggi Tarsu under the
        ''' "EsploraDati_IMM" command.
        ''' </summary>
        Private Sub btnRDApriLeggiTarsu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRDApriLeggiTarsu.Click
            Try
                If System.IO.File.Exists(LicenseManager.ProductLink.GetProductLink(LicenseManager.ProductInfo.ProductType.LeggiTarsu)) = False Then
                    MessageBox.Show("Connessione con il prodotto Leggi Tarsu non disponibile:" + vbCrLf + " -E probabile che non si disponga di questo prodotto" + vbCrLf + " -Se si disponde del prodotto andare in File->Configurazione collegamento prodotti per configurarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If grdRDDatiMetrici.SelectedRows.Count = 0 Then
                    MessageBox.Show("Selezionare una riga da visualizzare in Leggi Tarsu", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim azione As New LicenseManager.ProductLink.Azione
                azione.Comando = "EsploraDati_IMM"
                ' Parameters are positional, so the order SezUrb, Foglio, Numero, Sub must stay
                ' the same as in the other two RD handlers even though their column names differ.
                azione.Parametri.Add(grdRDDatiMetrici.SelectedRows.Item(0).Cells("SezUrb").Value.ToString) 'Sezione
                azione.Parametri.Add(grdRDDatiMetrici.SelectedRows.Item(0).Cells("Foglio").Value.ToString)
                azione.Parametri.Add(grdRDDatiMetrici.SelectedRows.Item(0).Cells("Numero").Value.ToString)
                azione.Parametri.Add(grdRDDatiMetrici.SelectedRows.Item(0).Cells("Sub").Value.ToString)
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.LeggiTarsu, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Same flow as the RD Leggi Tarsu button, but it targets Leggi Catasto and reads
        ''' grdRDCatasto.
        ''' </summary>
        Private Sub btnRDApriLeggiCatasto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRDApriLeggiCatasto.Click
            Try
                If System.IO.File.Exists(LicenseManager.ProductLink.GetProductLink(LicenseManager.ProductInfo.ProductType.LeggiCatasto)) = False Then
                    MessageBox.Show("Connessione con il prodotto Leggi Catasto non disponibile:" + vbCrLf + " -E probabile che non si disponga di questo prodotto" + vbCrLf + " -Se si disponde del prodotto andare in File->Configurazione collegamento prodotti per configurarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If grdRDCatasto.SelectedRows.Count = 0 Then
                    MessageBox.Show("Selezionare una riga da visualizzare in Leggi Catasto", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim azione As New LicenseManager.ProductLink.Azione
                azione.Comando = "EsploraDati_IMM"
                ' This grid names its columns SezioneUrbana and Subalterno, and these fill the
                ' same first and fourth slots as SezUrb and Sub in the Tarsu handler.
                azione.Parametri.Add(grdRDCatasto.SelectedRows.Item(0).Cells("SezioneUrbana").Value.ToString) 'Sezione
                azione.Parametri.Add(grdRDCatasto.SelectedRows.Item(0).Cells("Foglio").Value.ToString)
                azione.Parametri.Add(grdRDCatasto.SelectedRows.Item(0).Cells("Numero").Value.ToString)
                azione.Parametri.Add(grdRDCatasto.SelectedRows.Item(0).Cells("Subalterno").Value.ToString)
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.LeggiCatasto, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Same flow again, for Leggi Docfa on grdRDDocfa.
        ''' </summary>
        Private Sub btnRDApriLeggiDocfa_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRDApriLeggiDocfa.Click
            Try
                If System.IO.File.Exists(LicenseManager.ProductLink.GetProductLink(LicenseManager.ProductInfo.ProductType.LeggiDocfa)) = False Then
                    MessageBox.Show("Connessione con il prodotto Leggi Docfa non disponibile:" + vbCrLf + " -E probabile che non si disponga di questo prodotto" + vbCrLf + " -Se si disponde del prodotto andare in File->Configurazione collegamento prodotti per configurarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If grdRDDocfa.SelectedRows.Count = 0 Then
                    MessageBox.Show("Selezionare una riga da visualizzare in Leggi Docfa", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                Dim azione As New LicenseManager.ProductLink.Azione
                azione.Comando = "EsploraDati_IMM"
                ' Here the first slot comes from a column named Sezione, and the Subalterno column
                ' fills the fourth slot.
                azione.Parametri.Add(grdRDDocfa.SelectedRows.Item(0).Cells("Sezione").Value.ToString) 'selezionato da ricerca per sz
                azione.Parametri.Add(grdRDDocfa.SelectedRows.Item(0).Cells("Foglio").Value.ToString)
                azione.Parametri.Add(grdRDDocfa.SelectedRows.Item(0).Cells("Numero").Value.ToString)
                azione.Parametri.Add(grdRDDocfa.SelectedRows.Item(0).Cells("Subalterno").Value.ToString)
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.LeggiDocfa, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Runs before the menu appears and decides, from where the mouse is over grdRIIntestatari,
        ''' whether it may open and which row it acts on.
        ''' </summary>
        Private Sub ctxMenuSoggetti_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ctxMenuSoggetti.Opening
            'c'e' qualcosa selezionato?
            Dim clickPoint = grdRIIntestatari.PointToClient(Control.MousePosition)
            ' HitTest reports -1 for the row or column when the point is on a header or on empty
            ' grid space, and the menu is then cancelled so ItemClicked never runs without a row
            ' in Tag.
            Dim hi = grdRIIntestatari.HitTest(clickPoint.X, clickPoint.Y)
            If hi.ColumnIndex = -1 Or hi.RowIndex = -1 Then
                e.Cancel = True
                Exit Sub
            End If
            'Imposto degli eventuali dati da passare alla funzione che gestisce il menu
            ctxMenuSoggetti.Tag = Me.grdRIIntestatari.Rows(hi.RowIndex)
        End Sub

        ''' <summary>
        ''' Reads the row stored in Tag by the Opening handler; Tag is an Object, so Cells is
        ''' resolved by late binding at run time.
        ''' </summary>
        Private Sub ctxMenuSoggetti_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ctxMenuSoggetti.ItemClicked
            Try
                Dim azione As New LicenseManager.ProductLink.Azione

                ' Both items send the same "RicercaIncrociata_CF" command and differ only in
                ' whether the CodiceFiscale or PartitaIVA column supplies the parameter. Any other
                ' item leaves Comando unset and Parametri empty, and SendAction below is still
                ' called.
                Select Case e.ClickedItem.Name
                    Case tsitmSoggettiApriRicercaIncrociataGepraCF.Name
                        azione.Comando = "RicercaIncrociata_CF"
                        azione.Parametri.Add(ctxMenuSoggetti.Tag.Cells("CodiceFiscale").Value.ToString)
                    Case tsitmSoggettiApriRicercaIncrociataGepraPIVA.Name
                        azione.Comando = "RicercaIncrociata_CF"
                        azione.Parametri.Add(ctxMenuSoggetti.Tag.Cells("PartitaIVA").Value.ToString)
                End Select

                ' Unlike the buttons, no GetProductLink file check is made before sending to
                ' GePra, so a missing link only shows up as an exception caught below.
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.GePra, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                ' Closes the menu first so it does not stay open behind the message box.
                ctxMenuSoggetti.Hide()
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of ctxMenuSoggetti_Opening for grdRDIntestatari, with the same cancel rule for
        ''' clicks on headers or empty space.
        ''' </summary>
        Private Sub ctxMenuImmobiliSoggetti_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ctxMenuImmobiliSoggetti.Opening
            'c'e' qualcosa selezionato?
            Dim clickPoint = grdRDIntestatari.PointToClient(Control.MousePosition)
            Dim hi = grdRDIntestatari.HitTest(clickPoint.X, clickPoint.Y)
            If hi.ColumnIndex = -1 Or hi.RowIndex = -1 Then
                e.Cancel = True
                Exit Sub
            End If
            'Imposto degli eventuali dati da passare alla funzione che gestisce il menu
            ctxMenuImmobiliSoggetti.Tag = Me.grdRDIntestatari.Rows(hi.RowIndex)
        End Sub

        ''' <summary>
        ''' Mirror of ctxMenuSoggetti_ItemClicked, reading the row that
        ''' ctxMenuImmobiliSoggetti_Opening placed in this menu's Tag.
        ''' </summary>
        Private Sub ctxMenuImmobiliSoggetti_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ctxMenuImmobiliSoggetti.ItemClicked
            Try
                Dim azione As New LicenseManager.ProductLink.Azione

                Select Case e.ClickedItem.Name
                    Case tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF.Name
                        azione.Comando = "RicercaIncrociata_CF"
                        azione.Parametri.Add(ctxMenuImmobiliSoggetti.Tag.Cells("CodiceFiscale").Value.ToString)
                    Case tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA.Name
                        azione.Comando = "RicercaIncrociata_CF"
                        azione.Parametri.Add(ctxMenuImmobiliSoggetti.Tag.Cells("PartitaIVA").Value.ToString)
                End Select

                ' The same GePra command as the other owner grid, so both menus produce the same
                ' action for the same identifier.
                LicenseManager.ProductLink.SendAction(LicenseManager.ProductInfo.ProductType.GePra, azione, Sicurezza.Username, Sicurezza.Password)

            Catch ex As Exception
                ' The menu is hidden before the warning is shown, as in the other ItemClicked
                ' handler.
                ctxMenuImmobiliSoggetti.Hide()
                MessageBox.Show(ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

#End Region

End Class
