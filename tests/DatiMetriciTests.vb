Imports System.Xml

''' <summary>
''' Tests XML metric-data imports into the Tarsu database, the supply summary and deletion, the
''' street list built from the data, and the CSV export of that list. The constructor prepares fresh
''' databases before every test.
''' </summary>
Public Class DatiMetriciTests

    ''' <summary>
    ''' Goes from src/Database two folders up to the project root, then into tests/data/datimetrici,
    ''' where flusso.xml and nonvalido.xml are read.
    ''' </summary>
    Private ReadOnly Dati As String = Path.GetFullPath(Path.Combine(Ambiente.CartellaSchema, "..", "..", "tests", "data", "datimetrici"))

    Public Sub New()
        Ambiente.Prepara()
    End Sub

    ''' <summary>
    ''' Runs a scalar query on the Tarsu file and returns the first cell as Long.
    ''' </summary>
    Private Function Conta(ByVal sql As String) As Long
        Return CLng(Ambiente.Leggi("Tarsu", sql).Rows(0)(0))
    End Function

    <Fact>
    Public Sub ImportFlussoScriveOgniElementoConChiaviUnichePerFlusso()
        Dim imp As New Tarsu
        ' EseguiImport returns the new IDImport, and the same file can be loaded twice, getting 1
        ' and then 2.
        Assert.Equal(1L, imp.EseguiImport(Path.Combine(Dati, "flusso.xml")))
        Assert.Equal(2L, imp.EseguiImport(Path.Combine(Dati, "flusso.xml")))

        ' Unit keys are built as IDImport-position, so the second load's three units become 2-0,
        ' 2-1 and 2-2 and do not collide with the first load's 1-0, 1-1 and 1-2.
        Dim uiu = Ambiente.Leggi("Tarsu", "SELECT Uiu_Id FROM Uiu WHERE IDImport=2 ORDER BY Uiu_Id")
        Assert.Equal({"2-0", "2-1", "2-2"}, uiu.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
        ' Nesting survives: owner -> unit, deed -> owner, register -> deed, street code -> new data.
        Assert.Equal("1-0", Ambiente.Leggi("Tarsu", "SELECT s.Uiu_Id FROM Pf INNER JOIN Soggetti s ON s.Soggetti_Id=Pf.Soggetti_Id WHERE Pf.CF='RSSMRA60C15Z999X' AND Pf.IDImport=1").Rows(0)(0))
        Assert.Equal("1234", Ambiente.Leggi("Tarsu", "SELECT r.Numero FROM Repertorio r INNER JOIN DatiAtto a ON a.DatiAtto_Id=r.DatiAtto_Id INNER JOIN Pf ON Pf.Pf_Id=a.Pf_Id WHERE Pf.IDImport=1").Rows(0)(0).ToString)
        Assert.Equal("99", Ambiente.Leggi("Tarsu", "SELECT r.Numero FROM Repertorio r INNER JOIN DatiAtto a ON a.DatiAtto_Id=r.DatiAtto_Id INNER JOIN Pnf ON Pnf.Pnf_Id=a.Pnf_Id WHERE Pnf.IDImport=1").Rows(0)(0).ToString)
        Assert.Equal("00042", Ambiente.Leggi("Tarsu", "SELECT c.ProgStrada FROM CodiceStradaNazionale c INNER JOIN DatiNuovi n ON n.DatiNuovi_Id=c.DatiNuovi_Id WHERE n.Uiu_Id='1-0'").Rows(0)(0).ToString)

        ' The explorer reads the imported units with their areas and owners of both kinds.
        Dim fab = imp.SoggettiFabbricatiRicerca("01234567890")
        Assert.Equal(1, fab.Rows.Count)
        Assert.Equal("VIA GARIBALDI GIUSEPPE 12", fab.Rows(0)("IndirizzoFabbricato"))
        Assert.Equal(40L, CLng(fab.Rows(0)("TotAmb")))
        Assert.Equal(3, imp.FabbricatoRicerca("", "", "", "", "", "", "", True).Rows.Count)
    End Sub

    <Fact>
    Public Sub FileNonImportabileNonLasciaNulla()
        Dim imp As New Tarsu
        ' Malformed XML surfaces as XmlException; a Function lambda is used because EseguiImport
        ' returns the IDImport.
        Assert.ThrowsAny(Of XmlException)(Function() imp.EseguiImport(Path.Combine(Dati, "nonvalido.xml")))
        Dim senzaRichiesta = Path.Combine(Ambiente.Cartella, "altro.xml")
        ' A well-formed file holding just one Uiu is refused as well.
        File.WriteAllText(senzaRichiesta, "<Fornitura><Uiu><Categoria>A02</Categoria></Uiu></Fornitura>")
        Assert.ThrowsAny(Of Exception)(Function() imp.EseguiImport(senzaRichiesta))
        ' A write failing after the first tables rolls back the whole supply.
        Dichiarazioni.DBTarsu.ExecQry("DROP TABLE Riepilogo")
        Assert.ThrowsAny(Of Exception)(Function() imp.EseguiImport(Path.Combine(Dati, "flusso.xml")))
        For Each tabella In Tarsu.TabelleFlusso.Where(Function(t) t <> "Riepilogo")
            Assert.Equal(0L, Conta("SELECT COUNT(*) FROM " & tabella))
        Next
    End Sub

    <Fact>
    Public Sub RiepilogoElencaIlFlussoEEliminaFlussoLoTogliedaOgniTabella()
        Dim imp As New Tarsu
        imp.EseguiImport(Path.Combine(Dati, "flusso.xml"))
        imp.EseguiImport(Path.Combine(Dati, "flusso.xml"))
        ' Adds the municipality with code Z999, which the summary uses to show PROVA as the
        ' supply's comune.
        Dichiarazioni.DBTarsu.ExecQry("INSERT INTO Comuni (codice_catastale, comune, provincia, cap) VALUES ('Z999', 'PROVA', 'PR', '00100')")

        Dim elenco = imp.OttieniRiepilogoFlussi()
        Assert.Equal(2, elenco.Rows.Count)
        Assert.Equal("PROVA", elenco.Rows(0)("comune"))
        ' The start date reads as the compact text 20130101.
        Assert.Equal("20130101", elenco.Rows(0)("DataIniziale").ToString)

        ' Supply 1 disappears from every table in TabelleFlusso, while supply 2 keeps its rows
        ' everywhere except Riepilogo, which the second check leaves out.
        imp.EliminaFlusso("1")
        Assert.Equal("2", imp.OttieniRiepilogoFlussi().Rows(0)("IDImport").ToString)
        For Each tabella In Tarsu.TabelleFlusso
            Assert.Equal(0L, Conta("SELECT COUNT(*) FROM " & tabella & " WHERE IDImport=1"))
            If tabella <> "Riepilogo" Then Assert.NotEqual(0L, Conta("SELECT COUNT(*) FROM " & tabella & " WHERE IDImport=2"))
        Next
    End Sub

    <Fact>
    Public Sub StradarioDalFlussoFinoAllaFinalizzazione()
        Dim imp As New Tarsu
        imp.EseguiImport(Path.Combine(Dati, "flusso.xml"))
        Dim str As New Stradario
        ' Generation, the similarity search and identifier set-up run in this order before any
        ' street search below.
        str.DatiMetriciGeneraStradario()
        str.DatiMetriciVerificaSomiglianze()
        str.DatiMetriciInizializzaIdentificativi()

        ' One street per Toponimo/Denom, its code built from the largest Uiu_Id: '1' & 1 & '0' & n.
        Dim strade As DataTable = str.DatiMetriciCercaStradario("", "", False, False, "", True, "", "", "", "", False)
        ' Each row lists IDStrada, Specifica, Denominazione, the similarity count and the
        ' suggested sheet and number. The two Garibaldi spellings count one similarity each, and
        ' PIAZZA ROMA counts none.
        Assert.Equal({"1100 VIA GIUSEPPE GARIBALDI 1 12 345", "1101 VIA GARIBALDI GIUSEPPE 1 12 345", "1102 PIAZZA ROMA 0 3 100"},
                     strade.Rows.Cast(Of DataRow).OrderBy(Function(r) CLng(r("IDStrada"))).Select(Function(r) String.Join(" ", r("IDStrada"), r("Specifica"), r("Denominazione"), r("NumeroSomiglianze"), r("Sugg_Fog"), r("Sugg_Num"))).ToArray)
        Assert.Equal(1, str.DatiMetriciCercaSomiglianze("1100", "GIUSEPPE GARIBALDI", "-1", True).Rows.Count)

        ' Maps street 1101 onto 1100. The mapping is then listed under 1100, and a search with the
        ' fourth flag set returns one row.
        str.DatiMetriciMappaStrade("1101", "1100")
        Assert.Equal("1101", str.DatiMetriciCercaMappature("1100").Rows(0)("IDStrada").ToString)
        Assert.Equal(1, str.DatiMetriciCercaStradario("", "", False, True, "", True, "", "", "", "", False).Rows.Count)
        ' Included ids come first (Priorita 1), as the map dialog lists them.
        Assert.Equal("1102", str.DatiMetriciCercaStradario("", "", False, False, "1102", True, "", "", "", "", False).Rows(0)("IDStrada").ToString)
        ' Removing the mapping and creating it again shows that it can be undone.
        str.DatiMetriciEliminaMappatura("1101")
        Assert.Equal(0, str.DatiMetriciCercaMappature("1100").Rows.Count)
        str.DatiMetriciMappaStrade("1101", "1100")

        ' Sets 1100 as the default street, links it to internal code G01 and clears 1102's
        ' similarities; a search by G01 then has the default street in its first row.
        str.DatiMetriciStradaPredefinitaCambia("1100")
        str.DatiMetriciAssociaCodiceStradaInterna("1100", "G01")
        str.DatiMetriciEliminaSomiglianzeStrada("1102")
        Dim g = str.DatiMetriciCercaStradario("", "", False, False, "", True, "", "", "", "G01", True)
        Assert.Equal("S", g.Rows(0)("StradaPredefinita"))

        str.DatiMetriciStradarioFinalizza()
        ' Finalisation writes a street into each address: both Garibaldi units get 1100 because
        ' 1101 was mapped onto it, and PIAZZA ROMA keeps 1102.
        Assert.Equal({"1100", "1100", "1102"}, Ambiente.Leggi("Tarsu", "SELECT fIDStrada FROM Indirizzo ORDER BY Uiu_Id").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
    End Sub

    <Fact>
    Public Sub EsportaCsvScriveLaGrigliaDelloStradario()
        Dim imp As New Tarsu
        imp.EseguiImport(Path.Combine(Dati, "flusso.xml"))
        Dim str As New Stradario
        str.DatiMetriciGeneraStradario()
        ' The internal code contains the ; separator, to exercise quoting in the CSV.
        str.DatiMetriciAssociaCodiceStradaInterna("1102", "R;1")

        Using frm As New frmEnterpriseStradarioBonifica
            ' Show creates the controls, Controls.Find with True searches nested containers by
            ' name, and clicking the search button fills the street grid.
            frm.Show()
            CType(frm.Controls.Find("btnDatiMetriciMappaSomiglianzeRicerca", True)(0), Button).PerformClick()
            Dim esporta As New frmEsportCSV
            esporta.DatiExport = CType(frm.Controls.Find("grdDatiMetriciStradario", True)(0), DataGridView)
            Dim csv = Path.Combine(Ambiente.Cartella, "stradario.csv")
            esporta.Esporta(csv)

            Dim righe = File.ReadAllLines(csv, System.Text.Encoding.Default)
            ' The header plus the three streets of the supply.
            Assert.Equal(4, righe.Length)
            ' Written in the system code page, as the reports are.
            Dim intestazione = "Cod.Strada;Specifica;Denominazione;N°Somiglianze;Som.azz.utente;Sezione;Foglio;Numero;Cod.StradaEnte"
            ' Round-tripping the header through the system code page matches what that code page
            ' makes of the ° sign.
            Assert.Equal(System.Text.Encoding.Default.GetString(System.Text.Encoding.Default.GetBytes(intestazione)), righe(0))
            ' Every field is quoted, so R;1 stays one field and empty cells become a pair of
            ' quotes.
            Assert.Equal("""1102"";""PIAZZA"";""ROMA"";"""";"""";"""";"""";"""";""R;1""", righe(1))
        End Using
    End Sub

End Class
