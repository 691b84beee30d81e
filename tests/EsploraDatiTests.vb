Imports System.Reflection

''' <summary>Data explorer (Esplora dati): the two searches, STAMPA, the links to the sibling products, the header.</summary>
Public Class EsploraDatiTests

    ''' <summary>
    ''' A person's 16-character tax code and a company's VAT number; the VAT number also serves as
    ''' the company's CodiceFiscale in the register.
    ''' </summary>
    Private Const CF_ROSSI As String = "RSSMRA80A01H501U"
    Private Const PIVA_ALFA As String = "01234567890"

    ''' <summary>Two taxpayers (a person, a company) with one property each, over the four databases:
    ''' ROSSI's property (sheet 12, parcel 345, sub 3) is in the metric data, the cadastre and DOCFA;
    ''' ALFA's (sheet 99) is in none, but ALFA owns another cadastre unit (sheet 50).</summary>
    Private Shared Sub CaricaDati()
        ' Inserts go through the program's own connections, so the rows land in the files Prepara
        ' created. Only the person's records carry S in the Incrocia flags; the company's are
        ' NULL, which the NO filters rely on.
        For Each q In {
                       "INSERT INTO ENT_TARSUAnagraficheContribuenti (CodiceContribuente,CodiceFiscale,PartitaIVA,RagioneSociale,Cognome,Nome,DataNascita,ComuneISTATNascita,DescrizioneVia,NumeroCivico,Esponente,ComuneIstat,Provincia,IncrociaCatasto,IncrociaDocfa,IncrociaDatiMetrici) VALUES (1,'" & CF_ROSSI & "',NULL,NULL,'ROSSI','MARIO','1980-01-01','58091','VIA ROMA',5,NULL,'15146','MI','S','S','S')",
                       "INSERT INTO ENT_TARSUAnagraficheContribuenti (CodiceContribuente,CodiceFiscale,PartitaIVA,RagioneSociale,Cognome,Nome,DataNascita,ComuneISTATNascita,DescrizioneVia,NumeroCivico,Esponente,ComuneIstat,Provincia,IncrociaCatasto,IncrociaDocfa,IncrociaDatiMetrici) VALUES (2,'" & PIVA_ALFA & "','" & PIVA_ALFA & "','ALFA SRL',NULL,NULL,NULL,NULL,'VIA VERDI',9,'B','15146','MI',NULL,NULL,NULL)",
                       "INSERT INTO ENT_TARSUDenunce (CodiceContribuenteTARSU,CodiceOggetto,AnnoDenuncia,NumeroDenuncia,DataDenuncia,DataFineDenuncia,SuperficieDichiarata) VALUES (1,10,2020,1,'2020-03-15',NULL,80), (2,20,2021,7,'2021-05-10','2022-12-31',120)",
                       "INSERT INTO ENT_TARSUOggetti (CodiceOggetto,CodiceContribuente,NumeroDichiarazione,AnnoDichiarazione,DescrizioneVia,NumeroCivico,Esponente,SezioneCatastale,FoglioCatastale,NumeroMappaleCatastale,SubalternoCatastale,SuperficeCatastale,IncrociaCatasto,IncrociaDocfa,IncrociaDatiMetrici) VALUES " &
                       "(10,1,1,2020,'VIA ROMA',5,NULL,'','12','345','3',80,'S','S','S'), (20,2,7,2021,'VIA VERDI',9,'B','','99','1','1',120,NULL,NULL,NULL)"}
            ' The person's declaration for object 10 is still open, while the company's for object
            ' 20 ended at the close of 2022 and declares 120.
            Dichiarazioni.DB.ExecQry(q)
        Next
        ' Metric data store sheet and parcel zero-padded (0012, 00345), while the register and
        ' cadastre use 12 and 345, so the property search must match both forms. U2's non-person
        ' owner has a code that no taxpayer holds.
        For Each q In {"INSERT INTO Uiu (IDImport,Uiu_Id,Categoria,Superficie) VALUES (1,'U1','A02',82), (1,'U2','C06',15)",
                       "INSERT INTO Identificativo (IDImport,Uiu_Id,SezUrb,Foglio,Numero,Denominatore,Sub) VALUES (1,'U1','','0012','00345','0','0003'), (1,'U2','','0050','00001','0','0001')",
                       "INSERT INTO Indirizzo (IDImport,Uiu_Id,Toponimo,Denom,Civico,Localita) VALUES (1,'U1','VIA','ROMA','5','ROMA')",
                       "INSERT INTO Ubicazione (IDImport,Uiu_Id,Piano,Interno,Scala) VALUES (1,'U1','1','2','A')",
                       "INSERT INTO DatiMetrici (IDImport,Uiu_Id,Ambiente,SuperficieA) VALUES (1,'U1','A',60), (1,'U1','C',20)",
                       "INSERT INTO Soggetti (IDImport,Uiu_Id,Soggetti_Id) VALUES (1,'U1','S1'), (1,'U2','S2')",
                       "INSERT INTO Pf (IDImport,Soggetti_Id,CF) VALUES (1,'S1','" & CF_ROSSI & "')",
                       "INSERT INTO Pnf (IDImport,Soggetti_Id,CF) VALUES (1,'S2','99999999999')",
                       "INSERT INTO TipCategorieFabbricati (ID,Descrizione) VALUES ('A02','Abitazioni di tipo civile')"}
            Dichiarazioni.DBTarsu.ExecQry(q)
        Next
        ' Cadastre rendita is stored as text with a decimal comma, and unit 1002 is owned by the
        ' company through soggetto 502.
        For Each q In {"INSERT INTO CAT_ImportParametri (IDImport,DataSelezione,DataElaborazione) VALUES (1,'2023-06-30',NULL)",
                       "INSERT INTO CAT_FabbricatiIdentificativi (fIDImport,IdentificativoImmobile,SezioneUrbana,Foglio,Numero,Subalterno) VALUES (1,1001,'','12','345','3'), (1,1002,'','50','1','1')",
                       "INSERT INTO CAT_FabbricatiDati (fIDImport,IdentificativoImmobile,Categoria,Classe,Consistenza,Superficie,RenditaLire,RenditaEuro,Annotazione) VALUES (1,1001,'A02','3','5.5','85','','750,00',''), (1,1002,'C06','1','15','15','','40,00','')",
                       "INSERT INTO CAT_FabbricatiIndirizzi (fIDImport,IdentificativoImmobile,Toponimo,Indirizzo,Civico1) VALUES (1,1001,1,'ROMA','5')",
                       "INSERT INTO CAT_Toponimi (CodToponimo,DescrizioneToponimo) VALUES (1,'VIA')",
                       "INSERT INTO CAT_Titolarita (fIDImport,IdentificativoImmobile,IdentificativoSoggetto) VALUES (1,1001,501), (1,1002,502)",
                       "INSERT INTO CAT_SoggettiPF (fIDImport,IdentificativoSoggetto,CodiceFiscale) VALUES (1,501,'" & CF_ROSSI & "')",
                       "INSERT INTO CAT_SoggettiPG (fIDImport,IdentificativoSoggetto,CodiceFiscale) VALUES (1,502,'" & PIVA_ALFA & "')"}
            Dichiarazioni.DBCatasto.ExecQry(q)
        Next
        ' One DOCFA index row for the person's property, carrying the owner's code and operation
        ' type V, which TipoVariazione describes.
        For Each q In {"INSERT INTO DocfaIndicizzazione (fIDImport,fIDImportIDDocfa,IDUnitaImmobiliari,FMD,Sezione,Foglio,Numero,Subalterno,TipoOperazione,fIDDocfa,Categoria,IntestatariCF,IntestatariDenominazione) " &
                       "VALUES (1,'1_RM0001',1,'N','','12','345','3','V','RM0001','A02','" & CF_ROSSI & "','ROSSI MARIO')",
                       "INSERT INTO TipoVariazione (CodiceVariazione,DescrizioneVariazione) VALUES ('V','Variazione')"}
            Dichiarazioni.DBDocfa.ExecQry(q)
        Next
    End Sub

    ''' <summary>The explorer as the toolbar opens it, on the given tab.</summary>
    Private Shared Function Apri(ByVal scheda As Func(Of frmEsploraGestionaleTarsu, TabPage)) As frmEsploraGestionaleTarsu
        ' Show creates the window handles, and DoEvents lets the queued messages of the load and
        ' the tab change run before the test acts.
        Dim frm As New frmEsploraGestionaleTarsu
        frm.Show()
        frm.tabcGestionaleTarsu.SelectedTab = scheda(frm)
        Application.DoEvents()
        Return frm
    End Function

    ''' <summary>A double-click on a row, as the user does it, or with seleziona False one that leaves no
    ''' row selected, as on the header after the selection was cleared.</summary>
    Private Shared Sub DoppioClick(ByVal grd As DataGridView, ByVal riga As Integer, Optional ByVal seleziona As Boolean = True)
        If seleziona Then grd.Rows(riga).Selected = True
        ' OnCellDoubleClick is protected, so reflection raises the grid's CellDoubleClick event as
        ' a user's double-click would; column 1 is used for each row.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grd, {New DataGridViewCellEventArgs(1, riga)})
    End Sub

    Private Shared Function Colonna(ByVal grd As DataGridView, ByVal nome As String) As String()
        ' Convert.ToString turns NULL cells into empty strings instead of failing.
        Return grd.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(nome).Value)).ToArray()
    End Function

    ''' <summary>Runs azione, closing each message box it shows (their texts are returned) and each
    ''' print window, handed first to stampa.</summary>
    Private Shared Function Messaggi(ByVal azione As Action, Optional ByVal stampa As Action(Of frmStampaGriglia) = Nothing) As List(Of String)
        Dim testi As New List(Of String)
        ' The timer ticks on the UI thread. A message box or print window runs its own modal loop,
        ' which keeps pumping messages, so the ticks arrive while azione is still blocked inside
        ' it.
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     ' The timer stops while the handler works, so a tick cannot
                                     ' re-enter while stampa runs against the open print window;
                                     ' it restarts at the end.
                                     tmr.Stop()
                                     ' ToList takes a snapshot, because closing a form changes
                                     ' OpenForms during the loop.
                                     For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                         If f.GetType.Name = "MessageBoxForm" Then
                                             ' The message box's form class and its private text
                                             ' field are found by name through reflection, since
                                             ' neither is exposed.
                                             testi.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                             f.Close()
                                         ElseIf TypeOf f Is frmStampaGriglia Then
                                             ' stampa gets the window while it is still open, so
                                             ' it can read and change it before it closes.
                                             stampa(f)
                                             f.Close()
                                         End If
                                     Next
                                     tmr.Start()
                                 End Sub
            tmr.Start()
            ' azione runs on this thread, and once it returns, Using disposes the timer.
            azione()
        End Using
        Return testi
    End Function

    <Fact>
    Public Sub RicercaIntestatarioEProdottiDelContribuente()
        Ambiente.Prepara()
        CaricaDati()
        Using frm = Apri(Function(f) f.tabRicercaIntestatario)
            frm.btnRICerca.PerformClick()
            ' Sorting descending gives a fixed order: R sorts above 0, so the tax code comes
            ' before the VAT number.
            Assert.Equal({CF_ROSSI, PIVA_ALFA}, Colonna(frm.grdRIIntestatari, "CodiceFiscale").OrderByDescending(Function(x) x))
            ' Person type by list index: 1 a 16-character tax code, 2 a company.
            frm.cmbRIFiltroTipoPersona.SelectedIndex = 2
            frm.btnRICerca.PerformClick()
            Assert.Equal({"ALFA SRL"}, Colonna(frm.grdRIIntestatari, "RagioneSocialeCognome"))
            ' A cross-check "NO" also keeps the taxpayers never flagged (NULL).
            frm.cmbRIFiltroTipoPersona.SelectedIndex = 0
            frm.cmbRIIncrocioDocfa.Text = "NO"
            frm.btnRICerca.PerformClick()
            Assert.Equal({"ALFA SRL"}, Colonna(frm.grdRIIntestatari, "RagioneSocialeCognome"))
            ' Clearing the filters also empties the cross-check combos.
            frm.btnRISvuotaFiltri.PerformClick()
            Assert.Equal("", frm.cmbRIIncrocioDocfa.Text)
            ' Lower-case ross finds ROSSI, the birth-place filter by name finds the row that
            ' stores an ISTAT code, and the date is typed day first.
            frm.txtRIFiltroDenominazione.Text = "ross"
            frm.txtRIFiltroComuneNascita.Text = "ROMA"
            frm.txtRIFiltroDataNascita.Text = "01/01/1980"
            frm.cmbRIIncrocioCatasto.Text = "SI"
            frm.btnRICerca.PerformClick()
            Assert.Equal({"ROSSI"}, Colonna(frm.grdRIIntestatari, "RagioneSocialeCognome"))
            ' The residence column shows a municipality name rather than the stored ISTAT code.
            Assert.Equal({"MILANO"}, Colonna(frm.grdRIIntestatari, "ComuneResidenza"))

            ' Opening the taxpayer fills one grid per product: register properties, DOCFA, metric
            ' data and cadastre.
            DoppioClick(frm.grdRIIntestatari, 0)
            Assert.Equal({"VIA ROMA"}, Colonna(frm.grdRIDenunceImmobili, "DescrizioneVia"))
            Assert.Equal({"RM0001"}, Colonna(frm.grdRIDocfa, "fIDDocfa"))
            Assert.Equal({"U1"}, Colonna(frm.grdRIDatiMetrici, "Uiu_Id"))
            ' TotAmb adds up the two DatiMetrici rows of U1: 60 + 20 = 80.
            Assert.Equal({"80"}, Colonna(frm.grdRIDatiMetrici, "TotAmb"))
            ' Unit 1002 is left out because it belongs to the company.
            Assert.Equal({"1001"}, Colonna(frm.grdRICatasto, "IdentificativoImmobile"))
            Assert.Equal("CATASTO - 1 elementi visualizzati", frm.tabRICatasto.Text)
            ' The column set-up made while the tab was hidden survives showing it.
            frm.TabControl1.SelectedTab = frm.tabRICatasto
            Application.DoEvents()
            Assert.Equal("Sezione", frm.grdRICatasto.Columns("SezioneUrbana").HeaderText)

            ' Clearing also resets the text filters, and a code nobody holds returns an empty
            ' grid.
            frm.btnRISvuotaFiltri.PerformClick()
            Assert.Equal("", frm.txtRIFiltroDenominazione.Text)
            frm.txtRIFiltroCodFiscale.Text = "NESSUNO"
            frm.btnRICerca.PerformClick()
            Assert.Equal(0, frm.grdRIIntestatari.Rows.Count)

            ' A product whose database is gone reads "non connesso" on the next selection.
            frm.btnRISvuotaFiltri.PerformClick()
            frm.btnRICerca.PerformClick()
            ' Selecting a row, with no double-click, reloads the product tabs, so the deleted file
            ' shows up at once.
            File.Delete(Path.Combine(Ambiente.Cartella, "Docfa.db"))
            frm.grdRIIntestatari.Rows(1).Selected = True
            Assert.Equal("DOCFA - non connesso", frm.tabRIDocfa.Text)
            Assert.Null(frm.grdRIDocfa.DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub RicercaImmobileEProdottiPerFoglioParticellaSubalterno()
        Ambiente.Prepara()
        CaricaDati()
        Using frm = Apri(Function(f) f.tabImmobile)
            frm.btnRDCerca.PerformClick()
            ' Both register properties come back, VIA ROMA first and then VIA VERDI.
            Assert.Equal({"VIA ROMA", "VIA VERDI"}, Colonna(frm.grdRDDenunceImmobili, "DescrizioneVia"))
            ' A lower bound of 100 keeps the company's property of 120, whose NULL catasto flag
            ' passes the NO filter.
            frm.txtRDFiltroSupDa.Text = "100"
            frm.cmbRDIncrocioCatasto.Text = "NO"
            frm.btnRDCerca.PerformClick()
            Assert.Equal({"VIA VERDI"}, Colonna(frm.grdRDDenunceImmobili, "DescrizioneVia"))
            ' An invalid date filter is refused before any search.
            frm.txtRDFiltroDataDenuncia.Text = "31/02/2020"
            ' Assert.Single with an expected value also checks that the one message has this text.
            Assert.Single(Messaggi(Sub() frm.btnRDCerca.PerformClick()), "Filtro data denuncia non valido")
            frm.btnRDSvuotaFiltri.PerformClick()
            ' A day-first date, sheet 12 and DOCFA flag S select the person's 2020 declaration.
            frm.txtRDFiltroDataDenuncia.Text = "15/03/2020"
            frm.txtRDFiltroFoglio.Text = "12"
            frm.cmbRDIncrocioDocfa.Text = "SI"
            frm.btnRDCerca.PerformClick()
            Assert.Equal({"2020"}, Colonna(frm.grdRDDenunceImmobili, "AnnoDenuncia"))

            ' Sheet "12" of the register finds the metric unit filed as sheet "0012".
            DoppioClick(frm.grdRDDenunceImmobili, 0)
            Assert.Equal({CF_ROSSI}, Colonna(frm.grdRDIntestatari, "CodiceFiscale"))
            Assert.Equal({"U1"}, Colonna(frm.grdRDDatiMetrici, "Uiu_Id"))
            Assert.Equal({"1001", "1001"}, Colonna(frm.grdRDCatasto, "IdentificativoImmobile"))
            Assert.Equal({"RM0001"}, Colonna(frm.grdRDDocfa, "fIDDocfa"))

            ' ALFA's property is in no product.
            frm.btnRDSvuotaFiltri.PerformClick()
            ' Year 2021 selects the company's declaration alone.
            frm.txtRDFiltroAnno.Text = "2021"
            frm.btnRDCerca.PerformClick()
            DoppioClick(frm.grdRDDenunceImmobili, 0)
            Assert.Equal({"ALFA SRL"}, Colonna(frm.grdRDIntestatari, "RagioneSocialeCognome"))
            ' Sheet 99 is in no product, so all three product grids are empty.
            Assert.Equal(0, frm.grdRDDatiMetrici.Rows.Count + frm.grdRDCatasto.Rows.Count + frm.grdRDDocfa.Rows.Count)

            frm.txtRDFiltroAnno.Text = "1999"
            frm.btnRDCerca.PerformClick()
            Assert.Equal(0, frm.grdRDDenunceImmobili.Rows.Count)
        End Using
    End Sub

    ''' <summary>The program writes beside its exe (the entry assembly), which the test runner's
    ''' AppDomain lacks: an empty exe is made and run once, to become it.</summary>
    Private Shared Sub EseguibileDiAvvio()
        ' When the exe is already the entry assembly, nothing needs to be built.
        If Assembly.GetEntryAssembly() IsNot Nothing Then Exit Sub
        Dim cartella = AppDomain.CurrentDomain.BaseDirectory
        ' Save access writes Avvio.exe into the test folder. Its Main only returns, so running it
        ' does nothing beyond making it the AppDomain's entry assembly.
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Avvio"), Emit.AssemblyBuilderAccess.Save, cartella)
        Dim tb = ab.DefineDynamicModule("Avvio", "Avvio.exe").DefineType("Avvio")
        Dim main = tb.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, GetType(Void), Type.EmptyTypes)
        main.GetILGenerator().Emit(Emit.OpCodes.Ret)
        tb.CreateType()
        ab.SetEntryPoint(main)
        ab.Save("Avvio.exe")
        ' ExecuteAssembly is what sets the entry assembly; building and saving alone would not.
        AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(cartella, "Avvio.exe"))
    End Sub

    <Fact>
    Public Sub StampaScriveLaGrigliaInHtml()
        EseguibileDiAvvio()
        Ambiente.Prepara()
        CaricaDati()
        ' The print output sits in the Temp folder beside the entry exe. It is deleted first so
        ' that the content read later can only come from this print.
        Dim file = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "Temp", "outGirglia")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Using frm = Apri(Function(f) f.tabImmobile)
            frm.btnRDCerca.PerformClick()
            Dim prima As String = Nothing, dopo As String = Nothing
            ' The print button opens the print window, which Messaggi hands to the lambda before
            ' closing it.
            Messaggi(Sub() frm.btnStampaGrigliaImmobile.PerformClick(),
                     Sub(st)
                         prima = IO.File.ReadAllText(file)
                         ' Choosing font 12 and refreshing rewrites the same file, which is then
                         ' read again for comparison.
                         st.cmbDimensioneFont.SelectedItem = 12
                         st.btnAggiornaFont.PerformClick()
                         dopo = IO.File.ReadAllText(file)
                     End Sub)
            Assert.Contains("<h1 align='center'>Denunce/Immobili</h1>", prima)
            ' 9px is the font size before any change.
            Assert.Contains("font-size:9px", prima)
            Assert.Contains("font-size:12px", dopo)
            ' The grid's visible columns, the hidden taxpayer code left out, and its rows.
            Dim intestazioni = Text.RegularExpressions.Regex.Matches(prima, "<td><b>(.*?)</b></td>").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value)
            ' The printed headers follow the grid's visible columns in order, 13 of them.
            Assert.Equal(frm.grdRDDenunceImmobili.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.HeaderText), intestazioni)
            Assert.Equal(13, intestazioni.Count())
            Assert.DoesNotContain("CodiceContribuenteTARSU", prima)
            Assert.Contains("<td>VIA ROMA</td>", prima)
            Assert.Contains("<td>VIA VERDI</td>", prima)
        End Using
    End Sub

    ''' <summary>A right-click on a row (the pointer there) and a click on one of the menu's items.</summary>
    Private Shared Sub VoceMenu(ByVal menu As ContextMenuStrip, ByVal grd As DataGridView, ByVal riga As Integer, ByVal voce As ToolStripItem)
        ' A point 5 pixels inside column 1 of the row. The mouse pointer is moved there as well as
        ' the menu being shown, as a real right-click would leave it.
        Dim punto = grd.GetCellDisplayRectangle(1, riga, False).Location + New Drawing.Size(5, 5)
        Cursor.Position = grd.PointToScreen(punto)
        menu.Show(grd, punto)
        Application.DoEvents()
        ' OnItemClicked is protected; invoking it raises the menu's ItemClicked for the given item
        ' as a click would.
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(menu, {New ToolStripItemClickedEventArgs(voce)})
    End Sub

    <Fact>
    Public Sub ApriProdottiCollegatiEGePra()
        ' Each {cartella} becomes the temp folder, so three links start the same script, while
        ' Collegamento.LeggiDocfa stays unset.
        Dim cartella = Ambiente.Prepara("Collegamento.LeggiTarsu={cartella}/prodotto.sh" & vbLf & "Collegamento.LeggiCatasto={cartella}/prodotto.sh" & vbLf & "Collegamento.GePra={cartella}/prodotto.sh")
        Dim registro = Path.Combine(cartella, "chiamate.txt")
        ' The script writes its arguments to a temporary file and then renames it, so the test
        ' never reads a half-written log.
        File.WriteAllText(Path.Combine(cartella, "prodotto.sh"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & registro & ".tmp""; mv """ & registro & ".tmp"" """ & registro & """" & vbLf)
        ' The program can only start the script once it is executable, which here takes a Unix
        ' chmod.
        Process.Start("chmod", "+x " & Path.Combine(cartella, "prodotto.sh")).WaitForExit()
        CaricaDati()
        ' Logs in as admin, whose user and password then appear in the command lines.
        ControllaUsername("admin", "admin")
        ' The linked program's command line once it has run.
        Dim chiamata = Function(azione As Action) As String
                           ' Deletes the old log, expects no message box, then waits up to 10
                           ' seconds for the separate process to write the new one.
                           File.Delete(registro)
                           Assert.Empty(Messaggi(azione))
                           Dim fine = Date.Now.AddSeconds(10)
                           While Not File.Exists(registro) AndAlso Date.Now < fine
                               Threading.Thread.Sleep(50)
                           End While
                           Return File.ReadAllText(registro).Trim()
                       End Function
        Using frm = Apri(Function(f) f.tabRicercaIntestatario)
            frm.btnRICerca.PerformClick()
            ' Finds the person's row by code instead of assuming the grid order.
            DoppioClick(frm.grdRIIntestatari, Array.IndexOf(Colonna(frm.grdRIIntestatari, "CodiceFiscale"), CF_ROSSI))
            ' The taxpayer link passes the user, the password, a caller tag and the tax code, each
            ' behind its own /X_ prefix.
            Assert.Equal("/U_admin /P_admin /C_EsploraDati_CF /A_" & CF_ROSSI, chiamata(Sub() frm.btnRIApriLeggiTarsu.PerformClick()))
            frm.TabControl1.SelectedTab = frm.tabRICatasto
            Assert.Equal("/U_admin /P_admin /C_EsploraDati_CF /A_" & CF_ROSSI, chiamata(Sub() frm.btnRIApriLeggiCatasto.PerformClick()))
            Dim alfa = Array.IndexOf(Colonna(frm.grdRIIntestatari, "CodiceFiscale"), PIVA_ALFA)
            ' The context-menu item for a VAT number sends the RicercaIncrociata_CF tag with the
            ' company's VAT number.
            Assert.Equal("/U_admin /P_admin /C_RicercaIncrociata_CF /A_" & PIVA_ALFA, chiamata(Sub() VoceMenu(frm.ctxMenuSoggetti, frm.grdRIIntestatari, alfa, frm.tsitmSoggettiApriRicercaIncrociataGepraPIVA)))
            ' Leggi Docfa not configured: the button says so and starts nothing; then the user links it.
            frm.TabControl1.SelectedTab = frm.tabRIDocfa
            File.Delete(registro)
            Assert.StartsWith("Connessione con il prodotto Leggi Docfa non disponibile", Assert.Single(Messaggi(Sub() frm.btnRIApriLeggiDocfa.PerformClick())))
            Assert.False(File.Exists(registro))
            ' Imposta changes the setting while the form is open, and the next click reads it.
            LicenseManager.ProductConfiguration.Current.Imposta("Collegamento.LeggiDocfa", Path.Combine(cartella, "prodotto.sh"))
            Assert.Equal("/U_admin /P_admin /C_EsploraDati_CF /A_" & CF_ROSSI, chiamata(Sub() frm.btnRIApriLeggiDocfa.PerformClick()))

            frm.tabcGestionaleTarsu.SelectedTab = frm.tabImmobile
            frm.btnRDCerca.PerformClick()
            DoppioClick(frm.grdRDDenunceImmobili, 0)
            ' Property links send section, sheet, parcel and subalterno joined by |, so the empty
            ' section gives |12|345|3.
            Assert.Equal("/U_admin /P_admin /C_EsploraDati_IMM /A_|12|345|3", chiamata(Sub() frm.btnRDApriLeggiTarsu.PerformClick()))
            frm.TabControl2.SelectedTab = frm.tabRDCatasto
            Assert.Equal("/U_admin /P_admin /C_EsploraDati_IMM /A_|12|345|3", chiamata(Sub() frm.btnRDApriLeggiCatasto.PerformClick()))
            frm.TabControl2.SelectedTab = frm.tabRDDocfa
            Assert.Equal("/U_admin /P_admin /C_EsploraDati_IMM /A_|12|345|3", chiamata(Sub() frm.btnRDApriLeggiDocfa.PerformClick()))
            Assert.Equal("/U_admin /P_admin /C_RicercaIncrociata_CF /A_" & CF_ROSSI, chiamata(Sub() VoceMenu(frm.ctxMenuImmobiliSoggetti, frm.grdRDIntestatari, 0, frm.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF)))
            ' Without GE.PRA. the item reports the failed start.
            LicenseManager.ProductConfiguration.Current.Imposta("Collegamento.GePra", "")
            File.Delete(registro)
            Assert.Single(Messaggi(Sub() VoceMenu(frm.ctxMenuImmobiliSoggetti, frm.grdRDIntestatari, 0, frm.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA)))
            Assert.False(File.Exists(registro))
        End Using
    End Sub

    <Fact>
    Public Sub IntestazioneSincronizzazioneEPannelloDopoUnaRicercaFallita()
        Ambiente.Prepara()
        CaricaDati()
        Using frm = Apri(Function(f) f.tabRicercaIntestatario)
            ' Uiu and CAT_Titolarita hold rows the stored counts (0) do not know.
            Assert.True(frm.lblNonSincronizzato.Visible)
            Assert.False(frm.lblSincronizzato.Visible)
            ' A detail search that fails on a double-click is reported, and the panel is hidden.
            frm.btnRICerca.PerformClick()
            ' Without the DOCFA index table, the detail search run by the double-click fails.
            Dichiarazioni.DBDocfa.ExecQry("DROP TABLE DocfaIndicizzazione")
            Assert.Single(Messaggi(Sub() DoppioClick(frm.grdRIIntestatari, 0)))
            ' The loading panel must be hidden again after the error.
            Assert.False(frm.pnlCaricamento.Visible)
            frm.tabcGestionaleTarsu.SelectedTab = frm.tabImmobile
            frm.btnRDCerca.PerformClick()
            Assert.Single(Messaggi(Sub() DoppioClick(frm.grdRDDenunceImmobili, 0)))
            Assert.False(frm.pnlCaricamento.Visible)
            ' A double-click on the header with no row selected loads nothing and reports nothing.
            frm.grdRDDenunceImmobili.ClearSelection()
            Assert.Empty(Messaggi(Sub() DoppioClick(frm.grdRDDenunceImmobili, 0, False)))
            ' No row was loaded, so the owners grid keeps no data source.
            Assert.Null(frm.grdRDIntestatari.DataSource)
            frm.tabcGestionaleTarsu.SelectedTab = frm.tabRicercaIntestatario
            ' Losing comuni breaks the main taxpayer search, and the message names that table.
            Dichiarazioni.DB.ExecQry("DROP TABLE comuni")
            Dim msg = Messaggi(Sub() frm.btnRICerca.PerformClick())
            Assert.Contains("comuni", Assert.Single(msg))
            Assert.False(frm.pnlCaricamento.Visible)
            frm.tabcGestionaleTarsu.SelectedTab = frm.tabImmobile
            ' Dropping ENT_TARSUOggetti breaks the property search in the same way.
            Dichiarazioni.DB.ExecQry("DROP TABLE ENT_TARSUOggetti")
            Assert.Single(Messaggi(Sub() frm.btnRDCerca.PerformClick()))
            Assert.False(frm.pnlCaricamento.Visible)
        End Using
        ' After AggiornaSincronizzazione stores the current state, an explorer opened afterwards
        ' shows the synchronised label.
        TARSUGestionale.AggiornaSincronizzazione()
        Using frm = Apri(Function(f) f.tabRicercaIntestatario)
            Assert.True(frm.lblSincronizzato.Visible)
            Assert.False(frm.lblNonSincronizzato.Visible)
        End Using
    End Sub

End Class
