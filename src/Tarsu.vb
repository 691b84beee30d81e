' Manages a database of building units (Uiu), each with its identifiers, address, location, metric
' surfaces and linked subjects (Pf, Pnf), and imports or deletes whole supplies keyed by IDImport.
' The search methods build Access-style SQL strings that use IIf, IsNumeric, CLng and & for
' concatenation. They run these through DBTarsu.ExecQry, which fills the DataTable passed in as
' Nothing, and several then pass the result to RimuoviFabbricatiDoppioni, which depends on the
' ORDER BY having placed equal identifiers next to each other. The subject lookups return tables
' of Uiu_Id that ElencaRisultati turns into an IN list for the unit queries. EseguiImport writes
' an XML supply into the tables named in TabelleFlusso inside one transaction, and EliminaFlusso
' deletes a supply from those same nineteen tables by IDImport.
Imports Orm.Data
Imports Orm.Utils
Imports ormdb=Orm.Data.OrmDb

''' <summary>
''' The class holds no instance data except the subscribers of MessaggioImport, so every method
''' works only on its arguments and the database.
''' </summary>
Public Class Tarsu
    ' Read from the settings (Password.Tarsu), not written into the program.
    Public Shared ReadOnly Property PasswordDB As String
        Get
            ' The value is read again from ProductSettings.Current on each Get and never cached,
            ' so a change in the settings applies at the next read.
            Return LicenseManager.ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Tarsu).DatabasePassword
        End Get
    End Property

    ''' <summary>
    ''' Counts distinct identifier groups, not Uiu rows. A unit with several Identificativo rows
    ''' first yields one row each, and then RimuoviFabbricatiDoppioni collapses equal (SezUrb,
    ''' Foglio, Numero, Denominatore, Sub) runs before the rows are counted.
    ''' </summary>
    Public Function FabbricatiConteggio() As Integer
        Dim qry As String
        Dim tbl As DataTable = Nothing

        ' The ORDER BY on all five identifier parts makes the duplicate removal below work,
        ' because it removes only rows that are next to each other.
        qry = "  SELECT Uiu.Uiu_Id,Identificativo.SezUrb,Identificativo.Foglio,Identificativo.Numero,Identificativo.Denominatore,Identificativo.Sub "
        qry &= " FROM  Uiu "
        qry &= "        LEFT JOIN Identificativo ON Uiu.Uiu_Id = Identificativo.Uiu_Id  "
        qry &= " ORDER BY Identificativo.SezUrb,Identificativo.Foglio,Identificativo.Numero,Identificativo.Denominatore,Identificativo.Sub "

        Dichiarazioni.DBTarsu.ExecQry(qry, tbl)

        RimuoviFabbricatiDoppioni(tbl)

        Return tbl.Rows.Count
    End Function
    ''' <summary>
    ''' Restituisce la tabella "fabbricati" filtrata(o non filtrata) rispetto al
    ''' codice fiscale o partita iva
    ''' </summary>
    ''' <param name="cf">Codice fiscale o partita iva se non vuoti filtrano il risultato</param>
    Public Function SoggettiFabbricatiRicerca(ByVal cf As String) As DataTable
        ' When cf is empty or only spaces, tbl stays Nothing, no WHERE is added and every unit is
        ' returned. Otherwise the Uiu_Id table from SoggettiOttieniUiuId restricts the result.
        Dim qry As String
        Dim tbl As DataTable = Nothing

        If cf.Trim <> "" Then
            tbl = SoggettiOttieniUiuId(cf)
        End If

        ' Numeric-looking parts are converted with CLng so they sort as numbers, for example
        ' Foglio 9 before 10 rather than '10' before '9', and a Denominatore of 0 is shown as
        ' empty. For a unit with DatiMetrici A=50, B=20, C=5 the query gives TotAmb 75, TotA 50,
        ' TotB 20, TotC 5, and TotH is Null because SUM over no rows is Null.
        qry = " SELECT DISTINCT Uiu.Uiu_Id, Uiu.Categoria, TipCategorieFabbricati.Descrizione AS DescrizioneCategoria, IIf(IsNumeric(Identificativo.SezUrb),CLng(Identificativo.SezUrb),Identificativo.SezUrb) AS SezUrb, IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio) AS Foglio, IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero) AS Numero, IIf(Identificativo.Denominatore=0,'',IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)) AS Denominatore, IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub) AS Sub, Identificativo.IDImport,  Uiu.Superficie"
        qry &= ",(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND (Ambiente='A' OR Ambiente='B' OR Ambiente='C' OR Ambiente='H')) AS TotAmb,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='A') AS TotA,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='B') AS TotB,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='C') AS TotC,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='H') AS TotH"
        qry &= ", Indirizzo.Toponimo & ' ' & Indirizzo.Denom & ' ' & Indirizzo.Civico AS IndirizzoFabbricato,Indirizzo.Localita, Ubicazione.Piano, Ubicazione.Interno, Ubicazione.Scala "
        qry &= " FROM (((Uiu "
        qry &= " LEFT JOIN Identificativo ON Uiu.Uiu_Id = Identificativo.Uiu_Id) "
        qry &= " LEFT JOIN Indirizzo ON Identificativo.Uiu_Id = Indirizzo.Uiu_Id) "
        qry &= " LEFT JOIN TipCategorieFabbricati ON Uiu.Categoria = TipCategorieFabbricati.ID) "
        qry &= " LEFT JOIN Ubicazione ON Uiu.Uiu_Id = Ubicazione.Uiu_Id "
        If cf.Trim <> "" Then
            ' ElencaRisultati turns the Uiu_Id rows fetched above into the list that follows IN.
            qry &= " WHERE Uiu.Uiu_Id IN " & Dichiarazioni.DBTarsu.ElencaRisultati(tbl, True)
        End If
        ' The ORDER BY repeats the SELECT expressions so rows sort by the converted values.
        ' IDImport DESC puts the row with the highest IDImport first in each identifier group, and
        ' RimuoviFabbricatiDoppioni keeps that row.
        qry &= " ORDER BY IIf(IsNumeric(Identificativo.SezUrb), CLng(Identificativo.SezUrb),Identificativo.SezUrb),"
        qry &= "          IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio),"
        qry &= "          IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero), "
        qry &= "          IIf(Identificativo.Denominatore=0,'',IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)), "
        qry &= "          IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub), "
        qry &= "          Identificativo.IDImport DESC "
        ' ExecQry replaces the Uiu_Id table held in tbl with the unit rows.
        Dichiarazioni.DBTarsu.ExecQry(qry, tbl)

        RimuoviFabbricatiDoppioni(tbl)

        Return tbl
    End Function

    ''' <summary>
    ''' Keeps the first row of each run of rows whose five identifier columns are equal as strings
    ''' and removes the later ones. Only adjacent rows are compared, so the table must already be
    ''' sorted by these columns, and all five columns must exist. For example, the rows (1,10,5,'',2
    ''' with IDImport 7), (1,10,5,'',2 with IDImport 3) and (1,10,6,'',1) become two rows, and the
    ''' row with IDImport 3 is the one removed. The table is changed in place.
    ''' </summary>
    Public Sub RimuoviFabbricatiDoppioni(ByRef tbl As DataTable)
        Dim SezUrb As String = ""
        Dim Foglio As String = ""
        Dim Numero As String = ""
        Dim Denominatore As String = ""
        Dim Sub1 As String = ""

        Dim i2 As Integer

        ' The For bound is evaluated only once, from the starting row count. The check below stops
        ' the loop once removals have made i2 reach the current count.
        For i2 = 0 To tbl.Rows.Count - 1
            If i2 >= tbl.Rows.Count Then Exit For

            ' Comparing the ToString forms lets values converted by CLng and text values compare
            ' alike, and a DBNull value compares as an empty string.
            If tbl.Rows(i2)("SezUrb").ToString <> SezUrb Or tbl.Rows(i2)("Foglio").ToString <> Foglio Or tbl.Rows(i2)("Numero").ToString <> Numero Or tbl.Rows(i2)("Denominatore").ToString <> Denominatore Or tbl.Rows(i2)("Sub").ToString <> Sub1 Then
                SezUrb = tbl.Rows(i2)("SezUrb").ToString
                Foglio = tbl.Rows(i2)("Foglio").ToString
                Numero = tbl.Rows(i2)("Numero").ToString
                Denominatore = tbl.Rows(i2)("Denominatore").ToString
                Sub1 = tbl.Rows(i2)("Sub").ToString
            Else
                ' Decrementing after RemoveAt makes Next return to the same index, which now holds
                ' the row that followed the removed one, so no row is skipped.
                tbl.Rows.RemoveAt(i2)
                i2 -= 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Restituisce la tabella "fabbricati" filtrata(o non filtrata) rispetto al
    ''' codice fiscale o partita iva
    ''' </summary>
    ''' <param name="cf">Codice fiscale o partita iva se non vuoti filtrano il risultato</param>
    Public Function SoggettiFabbricatiRicerca(ByVal flagGiuridica As Boolean, ByVal cf As String, ByVal denominazione As String, ByVal nome As String, ByVal sesso As String, ByVal datanasc As String, ByVal com As String, ByVal aggiungiColonnaDocfa As Boolean) As DataTable
        ' Unlike the one-argument overload, this one always filters by the subject lookup and does
        ' not select IDImport. It has no ORDER BY and does not call RimuoviFabbricatiDoppioni, so
        ' rows come back in database order. When aggiungiColonnaDocfa is True, the SELECT gains a
        ' constant empty DocfaPresente column.
        Dim qry As String
        Dim tbl As DataTable = SoggettiOttieniUiuId(flagGiuridica, cf, denominazione, nome, sesso, datanasc, com)

        qry = " SELECT DISTINCT Uiu.Uiu_Id, Uiu.Categoria, TipCategorieFabbricati.Descrizione AS DescrizioneCategoria, IIf(IsNumeric(Identificativo.SezUrb),CLng(Identificativo.SezUrb),Identificativo.SezUrb) AS SezUrb, IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio) AS Foglio, IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero) AS Numero, IIf(Identificativo.Denominatore=0,'',IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)) AS Denominatore, IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub) AS Sub, Uiu.Superficie,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND (Ambiente='A' OR Ambiente='B' OR Ambiente='C' OR Ambiente='H')) AS TotAmb,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='A') AS TotA,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='B') AS TotB,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='C') AS TotC,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='H') AS TotH" & IIf(aggiungiColonnaDocfa, " ,'' AS DocfaPresente", "") &
                ", Indirizzo.Toponimo & ' ' & Indirizzo.Denom & ' ' & Indirizzo.Civico AS IndirizzoFabbricato,Indirizzo.Localita, Ubicazione.Piano, Ubicazione.Interno, Ubicazione.Scala " &
                " FROM (((Uiu " &
                " LEFT JOIN Identificativo ON Uiu.Uiu_Id = Identificativo.Uiu_Id) " &
                " LEFT JOIN Indirizzo ON Identificativo.Uiu_Id = Indirizzo.Uiu_Id) " &
                " LEFT JOIN TipCategorieFabbricati ON Uiu.Categoria = TipCategorieFabbricati.ID) " &
                " LEFT JOIN Ubicazione ON Uiu.Uiu_Id = Ubicazione.Uiu_Id " &
                " WHERE Uiu.Uiu_Id IN " & Dichiarazioni.DBTarsu.ElencaRisultati(tbl, True)

        ' ExecQry overwrites the Uiu_Id table with the unit rows, and the method returns that
        ' table.
        Dichiarazioni.DBTarsu.ExecQry(qry, tbl)
        Return tbl
    End Function
    ''' <summary>
    ''' Restituisce la tabella dei Uiu_ID, associati al codice fiscale cf passato come parametro.
    ''' </summary>
    ''' <param name="cf">Codice fiscale o partita iva se non vuoti filtrano il risultato</param>
    Public Function SoggettiOttieniUiuId(ByVal cf As String) As DataTable
        ' Finds units whose subject has the given CF in either Pnf or Pf. UNION drops repeated
        ' Uiu_Id values, so a unit reached through both tables appears once.
        Dim qry As String
        Dim tbl As DataTable = Nothing

        qry = "  SELECT DISTINCT Soggetti.Uiu_Id "
        qry &= " FROM Soggetti "
        qry &= "        INNER JOIN Pnf ON Soggetti.Soggetti_Id=Pnf.Soggetti_Id"
        qry &= " WHERE Pnf.CF=" & DB.fStr(cf)
        qry &= "        UNION "
        qry &= " SELECT DISTINCT Soggetti.Uiu_Id "
        qry &= " FROM Soggetti "
        qry &= "        INNER JOIN Pf ON Soggetti.Soggetti_Id=Pf.Soggetti_Id"
        qry &= " WHERE Pf.CF=" & DBTarsu.fStr(cf)
        Dichiarazioni.DBTarsu.ExecQry(qry, tbl)

        Return tbl
    End Function
    ''' <summary>
    ''' Restituisce la tabella dei Uiu_ID, associati al codice fiscale cf passato come parametro.
    ''' </summary>
    ''' <param name="cf">Codice fiscale o partita iva se non vuoti filtrano il risultato</param>
    Public Function SoggettiOttieniUiuId(ByVal flagGiuridica As Boolean, ByVal cf As String, ByVal denominazione As String, ByVal nome As String, ByVal sesso As String, ByVal datanasc As String, ByVal com As String) As DataTable
        ' Every given field must match exactly. For Pnf the match is on CF, Denominazione and
        ' Sede. For Pf it is on CF, Cognome (from denominazione), Nome, Sesso, DataNascita and
        ' Comune.
        Dim qry As String
        Dim tbl As DataTable = Nothing

        If flagGiuridica = True Then
            qry = " SELECT DISTINCT Soggetti.Uiu_Id " &
             " FROM Soggetti " &
             " INNER JOIN Pnf ON Soggetti.Soggetti_Id=Pnf.Soggetti_Id" &
             " WHERE Pnf.CF=" & DBTarsu.fStr(cf) & " AND Pnf.Denominazione=" & DBTarsu.fStr(denominazione) & " AND Pnf.Sede=" & DBTarsu.fStr(com)
        Else
            ' An empty sesso becomes IS NULL, because an equality test with Null never matches,
            ' and any other value is formatted with fNum. Slashes are removed from datanasc, so a
            ' value in the form dd/mm/yyyy is compared as ddmmyyyy.
            qry = "SELECT DISTINCT Soggetti.Uiu_Id " &
                " FROM Soggetti " &
                " INNER JOIN Pf ON Soggetti.Soggetti_Id=Pf.Soggetti_Id" &
                " WHERE Pf.CF=" & DBTarsu.fStr(cf) & " AND Pf.Cognome=" & DBTarsu.fStr(denominazione) & " AND Pf.Nome=" & DBTarsu.fStr(nome) & " AND Pf.Sesso" & IIf(sesso = "", " IS NULL ", "=" & DBTarsu.fNum(sesso)) & " AND Pf.DataNascita=" & DBTarsu.fStr(datanasc.Replace("/", "")) &
                " AND Pf.Comune=" & DBTarsu.fStr(com)
        End If
        Dichiarazioni.DBTarsu.ExecQry(qry, tbl)
        Return tbl
    End Function
    
    ''' <summary>
    ''' restituisce la lista non ordinata dei codici fiscali nella tabella Pnf e Pf
    ''' </summary>
    ''' <remarks>
    ''' può contenere duplicati, si consiglia di postprocessare il risultato
    ''' </remarks>
    Public Function SoggettiOttieniCodiceFiscalePIVA() As DataTable
        Dim qry As String
        Dim tbl As DataTable = Nothing
        ' Plain UNION, unlike UNION ALL, merges equal CF values from both tables into one row.
        ' With no ORDER BY, the database decides the row order.
        qry = " SELECT Pnf.CF FROM Pnf UNION SELECT Pf.CF FROM Pf "
        DBTarsu.ExecQry(qry, tbl)
        Return tbl
    End Function

    Public Function FabbricatoRicerca(ByVal filtrocf As String, ByVal filtropiva As String, ByVal sezione As String, ByVal foglio As String, ByVal numero As String, ByVal denomin As String, ByVal subalterno As String, ByVal rimuoviDoppioni As Boolean) As DataTable
        ' Joins two SELECTs with UNION, one through Pf and one through Pnf, and both use the same
        ' optional filters. A unit appears once for each distinct CF of a linked subject. A unit
        ' with no subject shows a Null CF, which is possible only when no CF filter is given. The
        ' joins to Soggetti and Pf or Pnf also require an equal IDImport, so the query pairs
        ' subjects only with units from the same supply.
        Dim qry As String
        Dim tbl As New DataTable

        ' WHERE 1=1 lets each optional filter below be appended starting with AND, whichever of
        ' them are present.
        qry = " SELECT DISTINCT Uiu.Uiu_Id, Uiu.Categoria, TipCategorieFabbricati.Descrizione AS DescrizioneCategoria, IIf(IsNumeric(Identificativo.SezUrb),CLng(Identificativo.SezUrb),Identificativo.SezUrb) AS SezUrb, IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio) AS Foglio, IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero) AS Numero, IIf(Identificativo.Denominatore=0,'',IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)) AS Denominatore, IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub) AS Sub, Identificativo.IDImport,  Uiu.Superficie,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND (Ambiente='A' OR Ambiente='B' OR Ambiente='C' OR Ambiente='H')) AS TotAmb,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='A') AS TotA,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='B') AS TotB,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='C') AS TotC,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='H') AS TotH, Indirizzo.Toponimo & ' ' & Indirizzo.Denom & ' ' & Indirizzo.Civico AS IndirizzoFabbricato,Indirizzo.Localita, Ubicazione.Piano, Ubicazione.Interno, Ubicazione.Scala,Pf.CF " &
        " FROM (((((Uiu " &
        " LEFT JOIN Identificativo ON Uiu.Uiu_Id = Identificativo.Uiu_Id) " &
        " LEFT JOIN Indirizzo ON Identificativo.Uiu_Id = Indirizzo.Uiu_Id) " &
        " LEFT JOIN TipCategorieFabbricati ON Uiu.Categoria = TipCategorieFabbricati.ID) " &
        " LEFT JOIN Ubicazione ON Uiu.Uiu_Id = Ubicazione.Uiu_Id) " &
        " LEFT JOIN Soggetti ON Soggetti.Uiu_Id = Uiu.Uiu_Id AND Soggetti.IDImport = Uiu.IDImport) " &
        " LEFT JOIN Pf ON Soggetti.Soggetti_Id = Pf.Soggetti_Id AND Soggetti.IDImport = Pf.IDImport " &
        " WHERE 1=1 "

        If sezione.Trim <> "" Then
            ' Each identifier filter compares the same IIf/CLng expression used in the SELECT, so
            ' a value such as 10 matches a stored '010' after the numeric conversion.
            qry &= " AND " & "IIf(IsNumeric(Identificativo.SezUrb),CLng(Identificativo.SezUrb),Identificativo.SezUrb)=" & DB.fStr(sezione)
        End If
        If foglio.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio)=" & DB.fStr(foglio)
        End If
        If numero.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero)=" & DB.fStr(numero)
        End If
        If denomin.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)=" & DB.fStr(denomin)
        End If
        If subalterno.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub)=" & DB.fStr(subalterno)
        End If

        ' CF and partita IVA go into one IN list against the same CF column. The comma is added
        ' only when both are given, so giving only filtropiva produces IN (value) with no leading
        ' comma.
        If filtropiva.Trim <> "" Or filtrocf.Trim <> "" Then
            qry &= "" & "AND Pf.CF IN ("
            If filtrocf.Trim <> "" Then
                qry &= "" & DBTarsu.fStr(filtrocf)
            End If
            If filtropiva.Trim <> "" Then
                qry &= "" & IIf(filtrocf.Trim <> "", ",", "") & DBTarsu.fStr(filtropiva)
            End If
            qry &= " )"
        End If


        ' This UNION merges rows that are identical in every column across the Pf and Pnf halves.
        qry &= "  UNION "

        ' The column list matches the first SELECT position by position, which UNION requires,
        ' except that the last column comes from Pnf.CF.
        qry &= " SELECT DISTINCT Uiu.Uiu_Id, Uiu.Categoria, TipCategorieFabbricati.Descrizione AS DescrizioneCategoria, IIf(IsNumeric(Identificativo.SezUrb),CLng(Identificativo.SezUrb),Identificativo.SezUrb) AS SezUrb, IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio) AS Foglio, IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero) AS Numero, IIf(Identificativo.Denominatore=0,'',IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)) AS Denominatore, IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub) AS Sub, Identificativo.IDImport,  Uiu.Superficie,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND (Ambiente='A' OR Ambiente='B' OR Ambiente='C' OR Ambiente='H')) AS TotAmb,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='A') AS TotA,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='B') AS TotB,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='C') AS TotC,(SELECT SUM(SuperficieA) FROM DatiMetrici WHERE DatiMetrici.Uiu_id=Uiu.Uiu_Id AND Ambiente='H') AS TotH, Indirizzo.Toponimo & ' ' & Indirizzo.Denom & ' ' & Indirizzo.Civico AS IndirizzoFabbricato,Indirizzo.Localita, Ubicazione.Piano, Ubicazione.Interno, Ubicazione.Scala,Pnf.CF " &
        " FROM (((((Uiu " &
        " LEFT JOIN Identificativo ON Uiu.Uiu_Id = Identificativo.Uiu_Id) " &
        " LEFT JOIN Indirizzo ON Identificativo.Uiu_Id = Indirizzo.Uiu_Id) " &
        " LEFT JOIN TipCategorieFabbricati ON Uiu.Categoria = TipCategorieFabbricati.ID) " &
        " LEFT JOIN Ubicazione ON Uiu.Uiu_Id = Ubicazione.Uiu_Id) " &
        " LEFT JOIN Soggetti ON Soggetti.Uiu_Id = Uiu.Uiu_Id AND Soggetti.IDImport = Uiu.IDImport) " &
        " LEFT JOIN Pnf ON Soggetti.Soggetti_Id = Pnf.Soggetti_Id AND Soggetti.IDImport = Pnf.IDImport " &
        " WHERE 1=1 "

        If sezione.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.SezUrb),CLng(Identificativo.SezUrb),Identificativo.SezUrb)=" & DB.fStr(sezione)
        End If
        If foglio.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Foglio),CLng(Identificativo.Foglio),Identificativo.Foglio)=" & DB.fStr(foglio)
        End If
        If numero.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Numero),CLng(Identificativo.Numero),Identificativo.Numero)=" & DB.fStr(numero)
        End If
        If denomin.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Denominatore),CLng(Identificativo.Denominatore),Identificativo.Denominatore)=" & DB.fStr(denomin)
        End If
        If subalterno.Trim <> "" Then
            qry &= " AND " & "IIf(IsNumeric(Identificativo.Sub),CLng(Identificativo.Sub),Identificativo.Sub)=" & DB.fStr(subalterno)
        End If

        If filtropiva.Trim <> "" Or filtrocf.Trim <> "" Then
            qry &= "" & "AND Pnf.CF IN ("
            If filtrocf.Trim <> "" Then
                qry &= "" & DBTarsu.fStr(filtrocf)
            End If
            If filtropiva.Trim <> "" Then
                qry &= "" & IIf(filtrocf.Trim <> "", ",", "") & DBTarsu.fStr(filtropiva)
            End If
            qry &= " )"
        End If

        ' The ORDER BY uses positions because it applies to the combined UNION result: 4 to 8 are
        ' SezUrb, Foglio, Numero, Denominatore and Sub, and 9 is IDImport in descending order.
        qry &= " ORDER BY 4,5,6,7,8,9 DESC "

        DBTarsu.ExecQry(qry, tbl)

        ' With rimuoviDoppioni False, one row per CF is kept. With True, each identifier keeps
        ' only its highest-IDImport row, whose CF is whichever row the database returned first for
        ' that group.
        If rimuoviDoppioni Then RimuoviFabbricatiDoppioni(tbl)

        Return tbl
    End Function

    ''' <summary>
    ''' Deletes the supply's rows from each of the nineteen tables listed in TabelleFlusso, one
    ''' DELETE at a time. No transaction is opened in this method, so if one statement fails, the
    ''' tables before it have already been cleared.
    ''' </summary>
    Public Sub EliminaFlusso(ByVal IDImport As String)
        Dim qry As String
        qry = "DELETE FROM DatiAtto WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM DatiMetrici WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM DatiOut WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM DatiRichiesta WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM EsitiAgenzia WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM EsitiComune WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Identificativo WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Indirizzo WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Pf WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Pnf WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Quadratura WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Repertorio WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Riepilogo WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Soggetti WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Ubicazione WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM DatiNuovi WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Provvedimento WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM CodiceStradaNazionale WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
        qry = "DELETE FROM Uiu WHERE IDImport=" & DBTarsu.fNum(IDImport)
        DBTarsu.ExecQry(qry)
    End Sub

    ''' <summary>
    ''' Returns one row per pair of DatiOut and DatiRichiesta rows that share an IDImport. A supply
    ''' with several DatiOut rows therefore appears more than once. The RIGHT JOIN keeps supplies
    ''' whose DatiOut.Comune has no match in Comuni, and their comune, provincia and cap columns are
    ''' Null.
    ''' </summary>
    Public Function OttieniRiepilogoFlussi() As DataTable
        Dim qry As String
        Dim tbl As New DataTable
        qry = " SELECT DatiRichiesta.IDImport, DatiRichiesta.DataIniziale, DatiRichiesta.N_File, DatiRichiesta.N_File_Tot, Comuni.comune, Comuni.provincia, Comuni.cap " & _
                " FROM Comuni RIGHT JOIN (DatiOut INNER JOIN DatiRichiesta ON DatiOut.IDImport = DatiRichiesta.IDImport) ON Comuni.codice_catastale = DatiOut.Comune "
        DBTarsu.ExecQry(qry, tbl)
        Return tbl
    End Function

    ''' <summary>
    ''' The DBTarsu tables of a metric-data supply: each XML element of one of these names goes into
    ''' the table of the same name.
    ''' </summary>
    Public Shared ReadOnly TabelleFlusso As String() = {"DatiRichiesta", "DatiOut", "Uiu", "Identificativo", "Indirizzo", "Ubicazione", "DatiMetrici", "Soggetti", "Pf", "Pnf", "DatiNuovi", "Provvedimento", "CodiceStradaNazionale", "DatiAtto", "Repertorio", "EsitiAgenzia", "EsitiComune", "Quadratura", "Riepilogo"}

    ''' <summary>
    ''' EseguiImport raises these progress messages together with the file name. RaiseEvent calls
    ''' subscribers synchronously on the importing thread and does nothing when no subscriber is
    ''' attached.
    ''' </summary>
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal nomeFile As String)
    Public Event MessaggioImport As MessaggioImportDelegato

    ''' <summary>
    ''' Imports one supply file under a new IDImport and returns it. DataSet.ReadXml makes one table
    ''' per element name and links nested elements through the hidden *_Id columns it numbers from
    ''' 0 (Uiu_Id, Soggetti_Id, Pf_Id ...): they are written as 'IDImport-n', so they stay unique
    ''' across supplies. Only the columns that the DBTarsu table has are written. Everything goes in
    ''' one transaction, so a file that cannot be read or written leaves nothing behind.
    ''' </summary>
    Public Function EseguiImport(ByVal pathFile As String) As Long
        Dim nomeFile As String = IO.Path.GetFileName(pathFile)
        Dim ds As New DataSet

        RaiseEvent MessaggioImport("Lettura file", nomeFile)
        ' With no schema loaded first, ReadXml infers the tables from the file itself. An
        ' unreadable file throws here, before any connection is opened.
        ds.ReadXml(pathFile)
        ' The supply is listed and deleted through DatiRichiesta, and its IDImport is taken from it.
        If Not ds.Tables.Contains("DatiRichiesta") Then Throw New Exception("il file non contiene un flusso dati metrici (DatiRichiesta mancante)")

        ' BeginTransaction is called right away, so OttieniConnesione must return an open
        ' connection.
        Dim conn As System.Data.Common.DbConnection = DBTarsu.OttieniConnesione
        Dim trans As System.Data.Common.DbTransaction = conn.BeginTransaction
        Try
            ' The new IDImport is computed from DatiRichiesta on the same connection and
            ' transaction as the inserts that use it.
            Dim IDImport As Long = DBTarsu.ProssimoID("IDImport", "DatiRichiesta", conn, trans)
            ' Tables whose names are not in TabelleFlusso are skipped without notice. Tables are
            ' written in the order ReadXml created them, not in the order of TabelleFlusso.
            For Each tbl As DataTable In ds.Tables
                If Not TabelleFlusso.Contains(tbl.TableName) Then Continue For
                RaiseEvent MessaggioImport("tabella " & tbl.TableName & " (" & tbl.Rows.Count & " righe)", nomeFile)
                ImportaTabella(tbl, IDImport, conn, trans)
            Next
            trans.Commit()
            Return IDImport
        Catch ex As Exception
            trans.Rollback()
            Throw
        Finally
            trans.Dispose()
            conn.Dispose()
        End Try
    End Function

    Private Sub ImportaTabella(ByVal tbl As DataTable, ByVal IDImport As Long, ByVal conn As System.Data.Common.DbConnection, ByVal trans As System.Data.Common.DbTransaction)
        Dim colonneDB As DataTable = Nothing
        ' WHERE 1=0 returns no rows, only the columns of the target table, which are then used to
        ' choose what to insert.
        DBTarsu.ExecQry("SELECT * FROM " & tbl.TableName & " WHERE 1=0", colonneDB, conn, trans)

        Dim colonne As New List(Of DataColumn)
        For Each col As DataColumn In tbl.Columns
            If colonneDB.Columns.Contains(col.ColumnName) AndAlso col.ColumnName.ToUpper <> "IDIMPORT" Then colonne.Add(col)
        Next

        Using cmd As System.Data.Common.DbCommand = conn.CreateCommand()
            cmd.Transaction = trans
            ' Field names and parameter names are built in the same order, so values line up even
            ' with providers that bind parameters by position. For an XML table with Foglio and
            ' Numero the command is INSERT INTO Identificativo (IDImport,Foglio,Numero) VALUES
            ' (@p0,@p1,@p2).
            Dim campi As String = "IDImport"
            Dim valori As String = "@p0"
            cmd.Parameters.Add(cmd.CreateParameter())
            cmd.Parameters(0).ParameterName = "@p0"
            For i As Integer = 0 To colonne.Count - 1
                campi &= "," & colonne(i).ColumnName
                valori &= ",@p" & (i + 1)
                cmd.Parameters.Add(cmd.CreateParameter())
                cmd.Parameters(i + 1).ParameterName = "@p" & (i + 1)
            Next
            cmd.CommandText = "INSERT INTO " & tbl.TableName & " (" & campi & ") VALUES (" & valori & ")"

            For Each riga As DataRow In tbl.Rows
                ' @p0 holds the same value for every row and is set inside the loop alongside the
                ' other parameters.
                cmd.Parameters(0).Value = IDImport
                For i As Integer = 0 To colonne.Count - 1
                    Dim valore As Object = riga(colonne(i))
                    ' The nesting keys that ReadXml adds are its hidden columns.
                    If colonne(i).ColumnMapping = MappingType.Hidden AndAlso valore IsNot DBNull.Value Then valore = IDImport & "-" & valore.ToString
                    cmd.Parameters(i + 1).Value = valore
                Next
                ' Each row is a separate INSERT inside the shared transaction, and a failing row
                ' throws up to EseguiImport, which rolls back all rows already written.
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub
End Class
