' Builds and runs the SQL queries a report uses to compare TARSU declarations with cadastral
' (SISTER) imports and with metric data, and adds small helpers that compare the tables those
' queries return. The queries use three connections: DB for declarations and the taxpayer
' registry, DBCatasto for cadastral imports, and DBTarsu for metric data and the street directory.
' PreparaFiltroCF turns a list of tax codes into the WHERE clause that the cadastral and metric
' lookups share. The comparison helpers read columns produced here: PartitaIva and CodiceFiscale
' from the registry query, CF and Uiu_Id from the metric holder query, and SuperficieDichiarata
' from the declared-property query. No state is shared between methods apart from those
' connections.
Imports Orm

Partial Public Class ReportBonificaBancaDatiDenunceTarsu


    Public Delegate Sub AvanzamentoElaborazione1Delegato()
    Public Delegate Sub AvanzamentoElaborazione2Delegato()

    ''' <summary>
    ''' Values are set explicitly, and ImmobiliDenunceDatiMetriciSuperficieUguale80 takes 5, after
    ''' AltreCasistiche. Sorting by numeric value therefore does not keep the three superficie cases
    ''' together.
    ''' </summary>
    Public Enum Elaborazione1CasisticaReport
        ImmobiliDenunceDatiMetriciSuperficie0 = 0
        ImmobiliDenunceDatiMetriciSuperficieSup80 = 1
        ImmobiliDenunceDatiMetriciSuperficieInf80 = 2
        ImmobiliSoloDenunceTarsu = 3
        AltreCasistiche = 4
        ImmobiliDenunceDatiMetriciSuperficieUguale80 = 5
    End Enum

#Region "FUNZIONI PER ELABORAZIONE 1"

    ''' <summary>
    ''' Returns a parenthesised OR of conditions on campo, one for each non-empty value, with each
    ''' value quoted by DB.fStr. Blank entries are skipped. lstCF must not be Nothing, because Count
    ''' is read without a check. For example, {"A", "", "B"} gives "(campo=&lt;A&gt; OR
    ''' campo=&lt;B&gt; )".
    ''' </summary>
    Public Function PreparaFiltroCF(ByVal lstCF As List(Of String), ByVal campo As String, Optional ByVal filtroLike As Boolean = False) As String
        Dim strFiltro As String = "("
        Dim almenoUno As Boolean = False
        For i As Integer = 0 To lstCF.Count - 1
            If lstCF.Item(i) <> "" Then
                If filtroLike Then
                    ' Wrapping the value in % gives a substring match rather than an exact one.
                    strFiltro &= campo & " LIKE " & DB.fStr("%" & lstCF.Item(i) & "%") & " OR "
                Else
                    strFiltro &= campo & "=" & DB.fStr(lstCF.Item(i)) & " OR "
                End If

                almenoUno = True
            End If
        Next
        ' When no value is usable, "1=0" keeps the parentheses valid and makes the caller's AND
        ' match no rows instead of every row.
        If Not almenoUno Then
            strFiltro &= "1=0 "
        Else
            ' Cuts the trailing "OR " (three characters), leaving one space before the closing
            ' parenthesis.
            strFiltro = strFiltro.Substring(0, strFiltro.Length - 3)
        End If
        strFiltro &= ")"
        Return strFiltro
    End Function

#End Region

#Region "Funzioni di tipo identiche FASE 1"

    ''' <summary>
    ''' Resolves a street id to the street it is merged into and returns that street's internal
    ''' code, toponym and name, trimmed and upper-cased, through the ByRef arguments. The outputs
    ''' are cleared first, so a blank, non-numeric or unmatched id leaves all three empty.
    ''' </summary>
    Public Sub StradarioDatiMetriciOttieniInformazioni(ByVal idstrada As String, ByRef codstradinterno As String, ByRef toponim As String, ByRef denomi As String)
        Dim Stringa_Sql As String
        Dim TDBIndirizzo As DataTable = Nothing
        codstradinterno = ""
        toponim = ""
        denomi = ""
        Stringa_Sql = "  SELECT * "
        Stringa_Sql &= " FROM STRD_StradarioDatiMetrici "
        ' The subquery reads fIDStradaUnione of the given street, and the outer query reads the
        ' row of that target street. A merged street therefore reports the surviving street's
        ' data.
        Stringa_Sql &= " WHERE IDStrada = (SELECT TOP 1 fIDStradaUnione FROM STRD_StradarioDatiMetrici WHERE IDStrada=" & DBTarsu.fNum(idstrada) & ")"
        ' The SQL is built before validation, but it only runs for a non-blank id that IsLong
        ' accepts.
        If idstrada.Trim <> "" AndAlso IsLong(idstrada) Then
            DBTarsu.ExecQry(Stringa_Sql, TDBIndirizzo)
            If TDBIndirizzo IsNot Nothing AndAlso TDBIndirizzo.Rows.Count > 0 Then
                codstradinterno = TDBIndirizzo.Rows.Item(0)("CodStradaEnte").ToString.Trim.ToUpper
                toponim = TDBIndirizzo.Rows.Item(0)("Specifica").ToString.Trim.ToUpper
                denomi = TDBIndirizzo.Rows.Item(0)("Denominazione").ToString.Trim.ToUpper
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the holders of one property in one cadastral import, with the registration date,
    ''' note number, tax code, name, birth date, quota and right description. The declared type is
    ''' Object, so callers must cast the result to DataTable.
    ''' </summary>
    Public Function Elaborazione2OttieniIntestatariCatastoSISTER(ByVal fIDImport As String, ByVal identificativoImmobile As String) As Object
        Dim Stringa_Sql As String
        Dim TDBCatastoIntestatari As DataTable = Nothing
        Stringa_Sql = "  SELECT  " & DB.fDateR("CAT_Titolarita.DataRegistrazioneAtti1") & " AS DataReg,CAT_Titolarita.NumeroNota1 AS NumNota,Soggetti.CodiceFiscale, Soggetti.Denominazione, "
        ' The quota is numerator divided by denominator times 100, a percentage of ownership.
        Stringa_Sql &= "        Soggetti.DatNas, CAT_Titolarita.QuotaNumeratore/CAT_Titolarita.QuotaDenominatore * 100 AS Quota,CAT_DirittiTipi.DescrizioneDirittto  "

        Stringa_Sql &= " FROM (CAT_Titolarita  "
        Stringa_Sql &= "            LEFT JOIN CAT_DirittiTipi ON CAT_Titolarita.CodiceDiritto=CAT_DirittiTipi.CodDiritto)"
        ' VistaCatastoPersone() must expose the alias Soggetti, because both the select list and
        ' the join condition refer to Soggetti columns.
        Stringa_Sql &= "            LEFT JOIN " & VistaCatastoPersone() & " ON (CAT_Titolarita.IdentificativoSoggetto = Soggetti.IdentificativoSoggetto) AND (CAT_Titolarita.fIDImport = Soggetti.fIDImport) "

        Stringa_Sql &= " WHERE 1=1 "
        Stringa_Sql &= "            AND CAT_Titolarita.fIDImport=" & DB.fNum(fIDImport)
        Stringa_Sql &= "            AND CAT_Titolarita.IdentificativoImmobile=" & DB.fNum(identificativoImmobile)
        ' Sorts by the registration date, newest first, then by note number, using the select-list
        ' positions.
        Stringa_Sql &= " ORDER BY 1 DESC,2 "
        DBCatasto.ExecQry(Stringa_Sql, TDBCatastoIntestatari)

        Return TDBCatastoIntestatari
    End Function


    ''' <summary>
    ''' Unions two identical selects: one joins natural-person subjects (PF), the other legal-person
    ''' subjects (PG). Each branch is filtered either by tax code or by the parcel identifiers.
    ''' UNION removes duplicate rows, so a property held by several matching subjects appears once.
    ''' The result is a DataTable returned as Object.
    ''' </summary>
    Public Function Elaborazione2OttieniImmobiliCatastoSISTER(ByVal filtroIDImportFabbricati As String, ByVal filtroSezione As String, ByVal filtroFoglio As String, ByVal filtroNumero As String, ByVal filtroSubalterno As String, ByVal confrontaSezione As Boolean, ByVal filtroCFPiva As List(Of String)) As Object
        Dim Stringa_Sql As String
        Dim TDBCatastoImmobili As DataTable = Nothing
        Stringa_Sql = "  SELECT CAT_FabbricatiIdentificativi.fIDImport,CAT_FabbricatiIdentificativi.IdentificativoImmobile,CAT_FabbricatiIdentificativi.SezioneUrbana,CAT_FabbricatiIdentificativi.Foglio,CAT_FabbricatiIdentificativi.Numero,CAT_FabbricatiIdentificativi.Subalterno,"
        Stringa_Sql &= DB.Concat("CAT_Toponimi.DescrizioneToponimo", "' '", "CAT_FabbricatiIndirizzi.Indirizzo", "' '", "CAT_FabbricatiIndirizzi.Civico1") & " AS IndirizImmobile,Categoria,Classe,Consistenza,Superficie,RenditaLire,RenditaEuro,Annotazione "
        Stringa_Sql &= " FROM  ((((CAT_FabbricatiIdentificativi "
        Stringa_Sql &= "        LEFT JOIN  CAT_FabbricatiDati  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiDati.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiDati.fIDImport) "
        Stringa_Sql &= "        LEFT JOIN  CAT_FabbricatiIndirizzi  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiIndirizzi.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiIndirizzi.fIDImport) "
        Stringa_Sql &= "        LEFT JOIN  CAT_Toponimi ON CAT_FabbricatiIndirizzi.Toponimo=CAT_Toponimi.CodToponimo) "
        Stringa_Sql &= "        LEFT JOIN  CAT_Titolarita ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_Titolarita.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_Titolarita.fIDImport) "
        Stringa_Sql &= "        LEFT JOIN  CAT_SoggettiPF ON CAT_Titolarita.IdentificativoSoggetto=CAT_SoggettiPF.IdentificativoSoggetto AND CAT_Titolarita.fIDImport=CAT_SoggettiPF.fIDImport "
        Stringa_Sql &= " WHERE 1=1 "
        ' A blank import id leaves the import unfiltered, so matches from every import are
        ' returned.
        If filtroIDImportFabbricati.Trim <> "" Then
            Stringa_Sql &= " AND CAT_FabbricatiIdentificativi.fIDImport=" & DB.fNum(filtroIDImportFabbricati)
        End If
        ' A non-empty tax-code list replaces the parcel filter entirely. In that case sezione,
        ' foglio, numero and subalterno are ignored.
        If (filtroCFPiva IsNot Nothing AndAlso filtroCFPiva.Count > 0) Then
            Stringa_Sql &= "                 AND " & PreparaFiltroCF(filtroCFPiva, "CAT_SoggettiPF.CodiceFiscale")
        Else
            If confrontaSezione Then
                ' An empty filtroSezione matches both blank and NULL sections. Any other value
                ' must match exactly.
                Stringa_Sql &= " AND (SezioneUrbana=" & DB.fStr(filtroSezione) & IIf(filtroSezione = "", " OR SezioneUrbana IS NULL ", "") & ") "
            End If
            Stringa_Sql &= "    AND Foglio=" & DB.fStr(filtroFoglio.Trim)
            Stringa_Sql &= "    AND Numero=" & DB.fStr(filtroNumero.Trim)
            Stringa_Sql &= "    AND Subalterno=" & DB.fStr(filtroSubalterno.Trim)
        End If

        Stringa_Sql &= " UNION "
        Stringa_Sql &= " SELECT CAT_FabbricatiIdentificativi.fIDImport,CAT_FabbricatiIdentificativi.IdentificativoImmobile,CAT_FabbricatiIdentificativi.SezioneUrbana,CAT_FabbricatiIdentificativi.Foglio,CAT_FabbricatiIdentificativi.Numero,CAT_FabbricatiIdentificativi.Subalterno,"
        Stringa_Sql &= DB.Concat("CAT_Toponimi.DescrizioneToponimo", "' '", "CAT_FabbricatiIndirizzi.Indirizzo", "' '", "CAT_FabbricatiIndirizzi.Civico1") & " AS IndirizImmobile,Categoria,Classe,Consistenza,Superficie,RenditaLire,RenditaEuro,Annotazione "
        Stringa_Sql &= " FROM  ((((CAT_FabbricatiIdentificativi "
        Stringa_Sql &= "        LEFT JOIN  CAT_FabbricatiDati  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiDati.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiDati.fIDImport) "
        Stringa_Sql &= "        LEFT JOIN  CAT_FabbricatiIndirizzi  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiIndirizzi.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiIndirizzi.fIDImport) "
        Stringa_Sql &= "        LEFT JOIN  CAT_Toponimi ON CAT_FabbricatiIndirizzi.Toponimo=CAT_Toponimi.CodToponimo) "
        Stringa_Sql &= "        LEFT JOIN  CAT_Titolarita ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_Titolarita.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_Titolarita.fIDImport) "
        ' The subject table is joined only so its CodiceFiscale can be filtered. None of its
        ' columns is selected.
        Stringa_Sql &= "        LEFT JOIN  CAT_SoggettiPG ON CAT_Titolarita.IdentificativoSoggetto=CAT_SoggettiPG.IdentificativoSoggetto AND CAT_Titolarita.fIDImport=CAT_SoggettiPG.fIDImport "
        Stringa_Sql &= " WHERE 1=1 "
        If filtroIDImportFabbricati.Trim <> "" Then
            Stringa_Sql &= " AND CAT_FabbricatiIdentificativi.fIDImport=" & DB.fNum(filtroIDImportFabbricati)
        End If

        If (filtroCFPiva IsNot Nothing AndAlso filtroCFPiva.Count > 0) Then
            Stringa_Sql &= "                 AND " & PreparaFiltroCF(filtroCFPiva, "CAT_SoggettiPG.CodiceFiscale")
        Else
            If confrontaSezione Then
                Stringa_Sql &= " AND (SezioneUrbana=" & DB.fStr(filtroSezione) & IIf(filtroSezione = "", " OR SezioneUrbana IS NULL ", "") & ") "
            End If
            Stringa_Sql &= "    AND Foglio=" & DB.fStr(filtroFoglio.Trim)
            Stringa_Sql &= "    AND Numero=" & DB.fStr(filtroNumero.Trim)
            Stringa_Sql &= "    AND Subalterno=" & DB.fStr(filtroSubalterno.Trim)
        End If
        ' The ORDER BY applies to the whole union and sorts by section, sheet, number and
        ' subalterno.
        Stringa_Sql &= " ORDER BY 3,4,5,6"
        DBCatasto.ExecQry(Stringa_Sql, TDBCatastoImmobili)

        Return TDBCatastoImmobili
    End Function

    ''' <summary>
    ''' Returns the registry rows for one contributor code. Its PartitaIVA and CodiceFiscale columns
    ''' are the ones Elaborazione2ImmobiliIntestatarioDifferente compares.
    ''' </summary>
    Public Function Elaborazione2OttieniIntestatariDenunceTarsu(ByVal codiceContribuente As String) As DataTable
        Dim Stringa_Sql As String
        Dim TDBIntestatariDenunce As DataTable = Nothing
        Stringa_Sql = "  SELECT CodiceContribuente,PartitaIVA,CodiceFiscale,Cognome,Nome,RagioneSociale,DescrizioneVia,NumeroCivico "
        Stringa_Sql &= " FROM ENT_TARSUAnagraficheContribuenti "
        Stringa_Sql &= " WHERE CodiceContribuente = " & DB.fNum(codiceContribuente)
        DB.ExecQry(Stringa_Sql, TDBIntestatariDenunce)

        Return TDBIntestatariDenunce
    End Function

    ''' <summary>
    ''' Returns the cadastral and surface data of one object within one declaration, identified by
    ''' the full four-part key. The declared surface comes from ENT_TARSUDenunce and the cadastral
    ''' surface from ENT_TARSUOggetti.
    ''' </summary>
    Public Function Elaborazione2OttieniImmobiliDenunceTarsu(ByVal annoDichiarazione As String, ByVal numeroDichiarazione As String, ByVal codiceContribuente As String, ByVal codiceOggetto As String) As DataTable
        Dim Stringa_Sql As String
        Dim TDBCatastoImmobiliDenunce As DataTable = Nothing
        Stringa_Sql = "  SELECT DISTINCT  eto.AnnoDichiarazione,eto.NumeroDichiarazione,eto.DataDichiarazione,eto.DescrizioneVia,eto.NumeroCivico,eto.SezioneCatastale,eto.FoglioCatastale,eto.NumeroMappaleCatastale,eto.SubalternoCatastale,eto.CodiceCategoriaCatastale,eto.RenditaCatastale,eto.SuperficeCatastale,etd.SuperficieDichiarata,eto.CodiceContribuente,eto.CodiceStradario "
        Stringa_Sql &= " FROM   (ENT_TARSUDenunce etd "
        Stringa_Sql &= "         INNER JOIN ENT_TARSUOggetti eto ON etd.AnnoDenuncia = eto.AnnoDichiarazione  "
        Stringa_Sql &= "                 AND etd.NumeroDenuncia = eto.NumeroDichiarazione  "
        Stringa_Sql &= "                 AND etd.CodiceContribuenteTARSU = eto.CodiceContribuente  "
        Stringa_Sql &= "                 AND etd.CodiceOggetto = eto.CodiceOggetto) "
        Stringa_Sql &= "         INNER JOIN ENT_TARSUAnagraficheContribuenti  etac ON etd.CodiceContribuenteTARSU = etac.CodiceContribuente"

        Stringa_Sql &= " WHERE 1=1 "
        Stringa_Sql &= "        AND etd.AnnoDenuncia=" & DB.fNum(annoDichiarazione)
        Stringa_Sql &= "        AND etd.NumeroDenuncia=" & DB.fNum(numeroDichiarazione)
        Stringa_Sql &= "        AND etd.CodiceContribuenteTARSU=" & DB.fNum(codiceContribuente)
        Stringa_Sql &= "        AND etd.CodiceOggetto=" & DB.fNum(codiceOggetto)
        Stringa_Sql &= " ORDER BY eto.AnnoDichiarazione DESC, eto.NumeroDichiarazione DESC "
        DB.ExecQry(Stringa_Sql, TDBCatastoImmobiliDenunce)

        Return TDBCatastoImmobiliDenunce
    End Function
    ''' <summary>
    ''' Selects declarations whose object has a blank or NULL sheet, number or subalterno after
    ''' trimming, together with the holder's tax code and VAT number.
    ''' </summary>
    Public Function Elaborazione2OttieniSoggettiAnalizzareDenunceTarsu(ByVal filtroSoloAttive As Boolean, ByVal filtroCategoria As String, ByVal escludiIdentificativiSoloFoglioNumero As Boolean) As DataTable
        Dim Stringa_Sql As String
        Dim TDBCATASTOFABBRICATI As DataTable = Nothing
        Stringa_Sql = "  SELECT DISTINCT etc.CodiceFiscale,etc.PartitaIVA,etd.AnnoDenuncia,etd.NumeroDenuncia,etd.CodiceContribuenteTARSU,etd.CodiceOggetto,etd.DataDenuncia,etd.DataVariazioneDenuncia,etd.DataFineDenuncia  "
        Stringa_Sql &= "  FROM ((ENT_TARSUDenunce etd"
        Stringa_Sql &= "        INNER JOIN ENT_TARSUAnagraficheContribuenti etc ON etd.CodiceContribuenteTARSU=etc.CodiceContribuente) "
        Stringa_Sql &= "        INNER JOIN ENT_TARSUOggetti eto ON etd.AnnoDenuncia = eto.AnnoDichiarazione  "
        Stringa_Sql &= "                                       AND etd.NumeroDenuncia = eto.NumeroDichiarazione"
        Stringa_Sql &= "                                       AND etd.CodiceContribuenteTARSU = eto.CodiceContribuente "
        Stringa_Sql &= "                                       AND etd.CodiceOggetto= eto.CodiceOggetto) "

        Stringa_Sql &= " WHERE ("
        Stringa_Sql &= "             (" & DB.Trim(DB.IsNULL("eto.FoglioCatastale", "''")) & ")=''"
        Stringa_Sql &= "          OR (" & DB.Trim(DB.IsNULL("eto.NumeroMappaleCatastale", "''")) & "='')"
        Stringa_Sql &= "          OR (" & DB.Trim(DB.IsNULL("eto.SubalternoCatastale", "''")) & " = '')"
        Stringa_Sql &= "       )"
        ' When the flag is set, objects that have sheet and number but lack only the subalterno
        ' are dropped. For example, sheet "12", number "34", sub "" is excluded, while sheet "" is
        ' kept.
        If escludiIdentificativiSoloFoglioNumero = True Then
            Stringa_Sql &= " AND NOT ("
            Stringa_Sql &= DB.Trim(DB.IsNULL("eto.FoglioCatastale", "''")) & "<>'' AND "
            Stringa_Sql &= DB.Trim(DB.IsNULL("eto.NumeroMappaleCatastale", "''")) & "<>'' AND "
            Stringa_Sql &= DB.Trim(DB.IsNULL("eto.SubalternoCatastale", "''")) & "='' "
            Stringa_Sql &= " ) "
        End If

        If filtroCategoria.Trim <> "" Then
            ' The category list is a comma-separated string, and each entry is re-quoted by
            ' PreparaElencoValoriIN.
            Stringa_Sql &= " AND eto.CodiceCategoriaCatastale IN (" & PreparaElencoValoriIN(filtroCategoria) & ")"
        End If

        If filtroSoloAttive Then
            ' A declaration counts as active when its end date is later than the database's Now()
            ' or is NULL.
            Stringa_Sql &= " AND (DataFineDenuncia>Now() OR DataFineDenuncia IS NULL)"
        End If
        Stringa_Sql &= " ORDER BY etc.CodiceFiscale DESC,etc.PartitaIVA"
        DB.ExecQry(Stringa_Sql, TDBCATASTOFABBRICATI)

        Return TDBCATASTOFABBRICATI
    End Function
    ''' <summary>
    ''' Splits the list on commas, trims each entry, strips one pair of matching single or double
    ''' quotes, turns doubled single quotes back into one, and re-quotes the result with DB.fStr.
    ''' For example, "A1, 'C2'" yields the quoted values A1 and C2 joined by a comma. A comma inside
    ''' quotes still splits the entry.
    ''' </summary>
    Private Function PreparaElencoValoriIN(ByVal elenco As String) As String
        Dim valori As New List(Of String)
        For Each elemento As String In elenco.Split(","c)
            Dim valore As String = elemento.Trim
            If valore.Length >= 2 AndAlso ((valore.StartsWith("'") AndAlso valore.EndsWith("'")) OrElse (valore.StartsWith("""") AndAlso valore.EndsWith(""""))) Then
                valore = valore.Substring(1, valore.Length - 2).Replace("''", "'")
            End If
            valori.Add(DB.fStr(valore))
        Next
        Return String.Join(",", valori.ToArray())
    End Function

    ''' <summary>
    ''' Returns the unit ids (Uiu_Id) of metric-data subjects whose CF is in cfpiva, covering
    ''' persons (Pf) and non-persons (Pnf). UNION removes repeated ids. A list with only blank codes
    ''' returns no rows because of the 1=0 clause.
    ''' </summary>
    Public Function Elaborazione2OttieniImmobiliDatiMetriciTarsu(ByVal cfpiva As List(Of String)) As Object
        Dim Stringa_Sql As String
        Dim TDBCompaniesDatiMetrici As DataTable = Nothing

        Stringa_Sql = " SELECT Soggetti.Uiu_Id "
        Stringa_Sql &= " FROM  (Pf "
        Stringa_Sql &= "         LEFT JOIN Soggetti ON Soggetti.Soggetti_Id = Pf.Soggetti_Id) "
        Stringa_Sql &= "         LEFT JOIN comuni  ON comuni.codice_catastale = Pf.Comune "
        Stringa_Sql &= " WHERE  1=1 "
        Stringa_Sql &= " AND " & PreparaFiltroCF(cfpiva, "Pf.CF")

        Stringa_Sql &= " UNION "
        Stringa_Sql &= " SELECT Soggetti.Uiu_Id "
        Stringa_Sql &= " FROM (Pnf "
        Stringa_Sql &= "         LEFT JOIN Soggetti  ON Soggetti.Soggetti_Id = Pnf.Soggetti_Id)  "
        Stringa_Sql &= "         LEFT JOIN comuni ON Pnf.Sede = comuni.codice_catastale "
        Stringa_Sql &= " WHERE  1=1 "
        Stringa_Sql &= " AND " & PreparaFiltroCF(cfpiva, "Pnf.CF")

        DBTarsu.ExecQry(Stringa_Sql, TDBCompaniesDatiMetrici)
        Return TDBCompaniesDatiMetrici
    End Function

    ''' <summary>
    ''' Returns every holder of one unit. Persons get sex and a formatted birth date; non-persons
    ''' get empty strings in those columns so both branches of the UNION have the same shape.
    ''' </summary>
    Public Function Elaborazione2OttieniIntestatarioDatiMetriciTarsu(ByVal UuiID As String) As Object
        Dim Stringa_Sql As String
        Dim TDBCompaniesDatiMetrici As DataTable = Nothing

        ' Sesso equal to 1 becomes 'M', and any other value becomes 'F'.
        Stringa_Sql = " SELECT Pf.Soggetti_Id, Pf.Pf_Id AS IDPers,Pf.CF, Pf.Cognome AS Denominazione, Pf.Nome, " & DB.IIf("Pf.Sesso=1", "'M'", "'F'") & " AS Sesso, " & DB.FormattaDataGGMMAAAA("Pf.DataNascita") & " AS DataNascita, comuni.comune, comuni.provincia,Soggetti.Uiu_Id "
        Stringa_Sql &= " FROM  (Pf "
        Stringa_Sql &= "         LEFT JOIN Soggetti ON Soggetti.Soggetti_Id = Pf.Soggetti_Id) "
        Stringa_Sql &= "         LEFT JOIN comuni  ON comuni.codice_catastale = Pf.Comune "
        Stringa_Sql &= " WHERE  1=1 "
        Stringa_Sql &= " AND Soggetti.Uiu_Id=" & DB.fStr(UuiID)

        Stringa_Sql &= " UNION "
        Stringa_Sql &= " SELECT Pnf.Soggetti_Id, Pnf.Pnf_Id  AS IDPers, Pnf.CF, Pnf.Denominazione, '' AS Nome, '' AS Sesso, '' AS DataNascita, comuni.comune, comuni.provincia,Soggetti.Uiu_Id "
        Stringa_Sql &= " FROM (Pnf "
        Stringa_Sql &= "         LEFT JOIN Soggetti  ON Soggetti.Soggetti_Id = Pnf.Soggetti_Id)  "
        Stringa_Sql &= "         LEFT JOIN comuni ON Pnf.Sede = comuni.codice_catastale "
        Stringa_Sql &= " WHERE  1=1 "
        Stringa_Sql &= " AND Soggetti.Uiu_Id=" & DB.fStr(UuiID)

        ' Position 4 is Denominazione, which holds the surname for persons and the company name
        ' for non-persons.
        Stringa_Sql &= " ORDER BY 4"

        DBTarsu.ExecQry(Stringa_Sql, TDBCompaniesDatiMetrici)
        Return TDBCompaniesDatiMetrici
    End Function

    ''' <summary>
    ''' Returns "" when either table is missing or empty. Returns "S" as soon as a declaration
    ''' holder matches no metric holder, and "N" when every declaration holder matches one. A match
    ''' means a trimmed, upper-cased, non-empty PartitaIva or CodiceFiscale equals CF. For example,
    ''' CodiceFiscale "ABC" matches CF "abc ".
    ''' </summary>
    Public Function Elaborazione2ImmobiliIntestatarioDifferente(ByVal tblIntDT As DataTable, ByVal tblIntDM As DataTable) As String
        Dim almenoUno As Boolean
        If tblIntDT Is Nothing OrElse tblIntDM Is Nothing OrElse tblIntDT.Rows.Count = 0 OrElse tblIntDM.Rows.Count = 0 Then
            Return ""
        End If

        For i As Integer = 0 To tblIntDT.Rows.Count - 1
            almenoUno = False
            For k As Integer = 0 To tblIntDM.Rows.Count - 1
                ' And and Or do not short-circuit, so PartitaIva, CodiceFiscale and CF must all
                ' exist as columns, even when an earlier test already decides the result.
                If (tblIntDT.Rows(i)("PartitaIva").ToString.Trim.ToUpper = tblIntDM.Rows(k)("CF").ToString.Trim.ToUpper And tblIntDT.Rows(i)("PartitaIva").ToString.Trim.ToUpper <> "" And tblIntDM.Rows(k)("CF").ToString.Trim.ToUpper <> "") Or
                    (tblIntDT.Rows(i)("CodiceFiscale").ToString.Trim.ToUpper = tblIntDM.Rows(k)("CF").ToString.Trim.ToUpper And tblIntDT.Rows(i)("CodiceFiscale").ToString.Trim.ToUpper <> "" And tblIntDM.Rows(k)("CF").ToString.Trim.ToUpper <> "") Then
                    almenoUno = True
                End If
            Next
            If almenoUno = False Then
                Return "S"
            End If
        Next
        Return "N"
    End Function

    ''' <summary>
    ''' Returns the declared surface of the first row as a percentage above or below the computed
    ''' surface, formatted by FormattaVirgola. For example, 120 over 100 gives 20, and 80 over 100
    ''' gives -20. Returns "" when the table is empty, a value is not numeric, or the computed
    ''' surface is zero, which avoids dividing by zero.
    ''' </summary>
    Public Function Elaborazione2ImmobiliDifferenzaSupPerc(ByVal tblImmDT As DataTable, ByVal calcSupArt14Dl201_11 As String) As String
        If tblImmDT IsNot Nothing AndAlso tblImmDT.Rows.Count <> 0 AndAlso IsDouble(tblImmDT.Rows.Item(0)("SuperficieDichiarata").ToString.Trim) AndAlso IsDouble(calcSupArt14Dl201_11) AndAlso cnDbl(calcSupArt14Dl201_11) <> 0 Then
            Dim calcRet As Double = (cnDbl(tblImmDT.Rows.Item(0)("SuperficieDichiarata").ToString) / cnDbl(calcSupArt14Dl201_11)) * 100
            Return FormattaVirgola(calcRet - 100)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns True when the table holds more than one distinct Uiu_Id, comparing each row with the
    ''' first. For example, ids 5, 5, 7 give True at the third row. An empty table skips the loop
    ''' and returns False. A table of Nothing throws.
    ''' </summary>
    Public Function Elaborazione2DatiMetriciVerificaPiuImmobili(ByVal tblIntestatariDatiMetriciTarsu As DataTable) As Boolean
        If tblIntestatariDatiMetriciTarsu.Rows.Count = 1 Then Return False

        For i As Integer = 1 To tblIntestatariDatiMetriciTarsu.Rows.Count - 1
            If tblIntestatariDatiMetriciTarsu.Rows.Item(0)("Uiu_Id").ToString.Trim <> tblIntestatariDatiMetriciTarsu.Rows.Item(i)("Uiu_Id").ToString.Trim Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the identifiers, address, category and surface of one unit. The joins match on both
    ''' IDImport and Uiu_Id, so a unit present in several imports yields one row per import.
    ''' </summary>
    Public Function Elaborazione2OttieniImmobileDatiMetriciTarsu(ByVal uiuID As String) As DataTable
        Dim Stringa_Sql As String
        Dim TDBComuneDatiMetrici As DataTable = Nothing
        ' Numeric identifier parts are converted to a long and back to a string, which drops
        ' leading zeros, so "0012" becomes "12". Non-numeric parts pass through unchanged.
        Stringa_Sql = "  SELECT  Identificativo.IDImport, Identificativo.Uiu_Id, " & DB.IIf(DB.IsNumeric("Identificativo.SezUrb"), DB.fCnStr(DB.fCnLng("Identificativo.SezUrb")), "Identificativo.SezUrb") & " AS SezUrb,"
        Stringa_Sql &= DB.IIf(DB.IsNumeric("Identificativo.Foglio"), DB.fCnStr(DB.fCnLng("Identificativo.Foglio")), "Identificativo.Foglio") & " AS Foglio,"
        Stringa_Sql &= DB.IIf(DB.IsNumeric("Identificativo.Numero"), DB.fCnStr(DB.fCnLng("Identificativo.Numero")), "Identificativo.Numero") & " AS Numero,"
        ' A denominator of 0 is returned as an empty string instead of "0".
        Stringa_Sql &= DB.IIf("Identificativo.Denominatore=0", "''", DB.fCnStr(DB.IIf(DB.IsNumeric("Identificativo.Denominatore"), DB.fCnStr(DB.fCnLng("Identificativo.Denominatore")), "Identificativo.Denominatore"))) & " AS Denominatore,"
        Stringa_Sql &= DB.IIf(DB.IsNumeric("Identificativo.Sub"), DB.fCnStr(DB.fCnLng("Identificativo.Sub")), "Identificativo.Sub") & " AS Sub,"

        Stringa_Sql &= DB.Concat("Indirizzo.Toponimo", "' '", "Indirizzo.Denom", "' '", "Indirizzo.Civico") & " AS IndirizzoFabbricato, Uiu.Categoria, Uiu.Superficie,Indirizzo.fIDStrada,Indirizzo.Toponimo,Indirizzo.Denom,"
        ' FCivico is the house number without leading zeros, while IndirizzoFabbricato keeps the
        ' raw Civico.
        Stringa_Sql &= DB.fStrRimuoviZeroIniziali("Indirizzo.Civico") & " AS FCivico "
        Stringa_Sql &= " FROM  (Identificativo "
        Stringa_Sql &= "        LEFT OUTER JOIN   Indirizzo ON Identificativo.IDImport = Indirizzo.IDImport"
        Stringa_Sql &= "                                       AND Identificativo.Uiu_Id = Indirizzo.Uiu_Id) "
        Stringa_Sql &= "        LEFT OUTER JOIN  Uiu ON Identificativo.Uiu_Id = Uiu.Uiu_Id  "
        Stringa_Sql &= "                                AND Identificativo.IDImport = Uiu.IDImport"
        Stringa_Sql &= " WHERE Identificativo.Uiu_Id=" & DB.fStr(uiuID)
        DBTarsu.ExecQry(Stringa_Sql, TDBComuneDatiMetrici)

        Return TDBComuneDatiMetrici
    End Function
#End Region

End Class
