' Builds SQL text and runs it to look up the property records that the TARSU declaration clean-up
' report compares. Each public function appends its own filters to a string and fills a DataTable
' through ExecQry. It uses one of three connections: DB for TARSU declarations and taxpayers,
' DBCatasto for ICI objects and the SISTER cadastral import, and DBTarsu for the metric-data
' tables. Elaborazione1OttieniIdentificativiImmobiliAnalizzare returns sezione, foglio, numero and
' subalterno keys together with declaration keys, and those values match the parameters that the
' lookup functions take. VistaCatastoPersone returns no data of its own; its SQL fragment is
' embedded as a derived table in the SISTER holders query.
Imports System.Data.Common
Imports Updater.UpdaterFTP

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Joins TARSU declarations to their taxpayer and to the objects on year, number, taxpayer and
    ''' object code, then applies the optional filters. Each filter string is trimmed, so none may
    ''' be Nothing, and a filter that is blank after trimming adds no condition. The return type is
    ''' not declared, so callers receive the DataTable as Object.
    ''' </summary>
    Public Function Elaborazione1OttieniIdentificativiImmobiliAnalizzare(ByVal filtroSezione As String, ByVal filtroFoglio As String, ByVal filtroNumero As String, ByVal filtroSubaltero As String, ByVal filtroCategoria As String, ByVal filtroSoloPosizioniAttive As Boolean, ByVal includiIdentificativiSoloFoglioNumero As Boolean)
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing

        ' DISTINCT works on the listed columns only, so rows that differ only in columns left out
        ' of the list are merged into one.
        cmd = "  SELECT DISTINCT eto.SezioneCatastale,eto.FoglioCatastale,eto.NumeroMappaleCatastale,eto.SubalternoCatastale, etd.NumeroDenuncia,etd.CodiceContribuenteTARSU,etd.DataDenuncia,etd.DataVariazioneDenuncia,etd.DataFineDenuncia,etd.CodiceOggetto "
        cmd += "  FROM ((ENT_TARSUDenunce etd"
        cmd += "        INNER JOIN ENT_TARSUAnagraficheContribuenti etc ON etd.CodiceContribuenteTARSU=etc.CodiceContribuente) "
        cmd += "        INNER JOIN ENT_TARSUOggetti eto ON etd.AnnoDenuncia = eto.AnnoDichiarazione  "
        cmd += "                                       AND etd.NumeroDenuncia = eto.NumeroDichiarazione"
        cmd += "                                       AND etd.CodiceContribuenteTARSU = eto.CodiceContribuente "
        cmd += "                                       AND etd.CodiceOggetto= eto.CodiceOggetto) "
        ' The always-true condition lets every optional filter below begin with AND, whichever
        ' filters are present.
        cmd += " WHERE 1=1 "
        'SEZIONE
        If filtroSezione.Trim <> "" Then
            cmd += " AND eto.SezioneCatastale=" & DB.fStr(filtroSezione.Trim)
        End If
        'FOGLIO
        If filtroFoglio.Trim <> "" Then
            cmd += " AND eto.FoglioCatastale=" & DB.fStr(filtroFoglio.Trim)
        End If
        'NUMERO
        If filtroNumero.Trim <> "" Then
            cmd += " AND eto.NumeroMappaleCatastale=" & DB.fStr(filtroNumero.Trim)
        End If
        'SUBALTERNO
        If filtroSubaltero.Trim <> "" Then
            cmd += " AND eto.SubalternoCatastale=" & DB.fStr(filtroSubaltero.Trim)
        End If
        'CATEGORIA
        If filtroCategoria.Trim <> "" Then
            ' The category filter is a comma-separated list turned into literals by
            ' ElencoValoriFiltroIn, so "A02, 3" becomes a text literal for A02 and a numeric
            ' literal for 3.
            cmd += " AND eto.CodiceCategoriaCatastale IN (" & ElencoValoriFiltroIn(filtroCategoria) & ")"
        End If
        'SOLO DENUNCE ATTIVE
        If filtroSoloPosizioniAttive Then
            ' Keeps only declarations whose end date is still in the future or is missing. Now()
            ' is evaluated by the database engine, not by .NET.
            cmd += " AND (DataFineDenuncia>Now() OR DataFineDenuncia IS NULL)"
        End If
        'SOLO IDENTIFICATIVI CON TUTTO
        cmd += " AND ("
        cmd += "        ("
        cmd += DB.Trim(DB.IsNULL("FoglioCatastale", "''")) & "<>'' AND "
        cmd += DB.Trim(DB.IsNULL("NumeroMappaleCatastale", "''")) & "<>'' AND "
        cmd += DB.Trim(DB.IsNULL("SubalternoCatastale", "''")) & "<>''"
        cmd += "        )"
        ' With the flag set, the same 12/345 row with no subalterno is accepted through the second
        ' alternative. The outer parentheses keep the OR from mixing with the earlier AND filters.
        If includiIdentificativiSoloFoglioNumero Then
            cmd += " OR (" & DB.Trim(DB.IsNULL("FoglioCatastale", "''")) & "<>'' AND " & DB.Trim(DB.IsNULL("NumeroMappaleCatastale", "''")) & "<>'')"
        End If
        cmd += " )"
        'ORDINA LISTA
        cmd += " ORDER BY SezioneCatastale,FoglioCatastale,NumeroMappaleCatastale,SubalternoCatastale "
        DB.ExecQry(cmd, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Each comma-separated token is trimmed. A quoted token loses its outer quotes and has doubled
    ''' quotes collapsed before fStr re-quotes it. A token that parses as a decimal goes through
    ''' fNum, and anything else goes through fStr. Split ignores quotes, so a comma inside a quoted
    ''' value still splits it. An empty token such as the one in "A,,B" becomes fStr("").
    ''' </summary>
    Private Function ElencoValoriFiltroIn(ByVal elenco As String) As String
        Dim valori As New List(Of String)
        For Each elemento As String In elenco.Split(","c)
            Dim valore As String = elemento.Trim
            Dim numero As Decimal
            ' The length check stops a lone "'" from counting as both opening and closing quote,
            ' which would make Substring get a length of -1.
            If valore.Length >= 2 AndAlso valore.StartsWith("'") AndAlso valore.EndsWith("'") Then
                valori.Add(DB.fStr(valore.Substring(1, valore.Length - 2).Replace("''", "'")))
            ElseIf Decimal.TryParse(valore, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, numero) Then
                valori.Add(DB.fNum(valore))
            Else
                valori.Add(DB.fStr(valore))
            End If
        Next
        Return String.Join(",", valori)
    End Function

    '###############################################################################
    'OGGETTI ICI

    '------------------------------------------------------
    'EFFETTUA LA RICERCA DEGLI OGGETTI ICI DA RICERCARE PER IDENTIFICATIVO 
    '------------------------------------------------------
    Public Function Elaborazione1OggettiICIRicercaIdentificativo(ByVal sez As String, ByVal fog As String, ByVal num As String, ByVal subal As String) As System.Data.DataTable
        ' Finds ICI objects whose cadastral identifier matches exactly, keeping only each object's
        ' latest declaration. The parameters are not trimmed here, unlike in the TARSU queries.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        ' The constant TipoRicerca column tags each row with the search that found it, so rows
        ' from this function and from the fiscal-code search stay distinguishable if combined.
        cmd = "  SELECT eio.AnnoDichiarazione, eio.NumeroDichiarazione, eio.CodiceOggetto,eio.AbitazionePrincipale,'RicercaIdentificativo' AS TipoRicerca "
        cmd += " FROM            ENT_ICIOggetti eio "
        ' Null columns are turned into '' before comparison, so passing "" for the section matches
        ' objects whose SezioneCatastale is null as well as empty.
        cmd += " WHERE  " & DBCatasto.IsNULL("eio.SezioneCatastale", "''") & "=" & DBCatasto.fStr(sez)
        cmd += "    AND " & DBCatasto.IsNULL("eio.FoglioCatastale", "''") & "=" & DBCatasto.fStr(fog)
        cmd += "    AND " & DBCatasto.IsNULL("eio.Mappale", "''") & "=" & DBCatasto.fStr(num)
        cmd += "    AND " & DBCatasto.IsNULL("eio.Subalterno", "''") & "=" & DBCatasto.fStr(subal)
        'Solo l'ultima dichiarazione
        cmd += " AND  " & DBCatasto.Concat("eio.AnnoDichiarazione", "'-'", "eio.NumeroDichiarazione", "'-'", "eio.CodiceOggetto") & " IN "
        cmd += "( SELECT TOP 1 " & DBCatasto.Concat("eiov.AnnoDichiarazione", "'-'", "eiov.NumeroDichiarazione", "'-'", "eiov.CodiceOggetto")
        cmd += "  FROM ENT_ICIOggetti eiov "
        cmd += "  WHERE eiov.CodiceOggetto=eio.CodiceOggetto"
        cmd += "  ORDER BY eiov.AnnoDichiarazione DESC,eiov.NumeroDichiarazione DESC)"
        DBCatasto.ExecQry(cmd, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Finds ICI objects declared by taxpayers whose fiscal code or VAT number appears in the list.
    ''' It applies the same latest-declaration rule as the identifier search.
    ''' </summary>
    Public Function Elaborazione1OggettiICIRicercaCodiceFiscale(ByVal lstCFPIVA As List(Of String)) As System.Data.DataTable
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        cmd = "  SELECT eio.AnnoDichiarazione, eio.NumeroDichiarazione, eio.CodiceOggetto,eio.AbitazionePrincipale,'RicercaCodiceFiscalePIVA' AS TipoRicerca "
        cmd += " FROM ((ENT_ICIOggetti eio "
        cmd += "     INNER JOIN ENT_ICIDichiarazioni eid ON eio.AnnoDichiarazione=eid.AnnoDichiarazione "
        cmd += "                                        AND eio.NumeroDichiarazione=eid.NumeroDichiarazione) "
        cmd += "     INNER JOIN ENT_ICIAnagraficheContribuenti eiac ON eid.AnnoDichiarazione= eiac.AnnoDichiarazione "
        cmd += "                                              AND eid.NumeroDichiarazione=eiac.NumeroDichiarazione "
        cmd += "                                              AND eid.CodiceContribuenteICI=eiac.CodiceContribuenteICI) "
        cmd += " WHERE 1=1 "
        ' The two list filters are wrapped in parentheses so their OR does not bind with the
        ' latest-declaration AND that follows.
        cmd += " AND ( "
        ' The same list is tested against both columns because a value in it may be either a
        ' fiscal code or a VAT number.
        cmd += DBCatasto.PreparaFiltroIn(lstCFPIVA, "eiac.CodiceFiscale")
        cmd += " OR "
        cmd += DBCatasto.PreparaFiltroIn(lstCFPIVA, "eiac.PartitaIVA")
        cmd += "     ) "
        'Solo l'ultima dichiarazione
        cmd += " AND  " & DBCatasto.Concat("eio.AnnoDichiarazione", "'-'", "eio.NumeroDichiarazione", "'-'", "eio.CodiceOggetto") & " IN "
        cmd += "( SELECT TOP 1 " & DBCatasto.Concat("eiov.AnnoDichiarazione", "'-'", "eiov.NumeroDichiarazione", "'-'", "eiov.CodiceOggetto")
        cmd += "  FROM ENT_ICIOggetti eiov "
        cmd += "  WHERE eiov.CodiceOggetto=eio.CodiceOggetto"
        cmd += "  ORDER BY eiov.AnnoDichiarazione DESC,eiov.NumeroDichiarazione DESC)"
        DBCatasto.ExecQry(cmd, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Returns the full detail of one ICI object, addressed by declaration year, declaration number
    ''' and object code. All three are rendered as numeric literals.
    ''' </summary>
    Public Function Elaborazione1OggettiICIDettaglio(ByVal annoDich As String, ByVal numDich As String, ByVal codOgg As String) As System.Data.DataTable
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        cmd = "  SELECT eio.AnnoDichiarazione, eio.NumeroDichiarazione,eiac.CodiceFiscale,eiac.PartitaIVA,eiac.Cognome,eiac.Nome,eiac.RagioneSociale, eio.CodiceOggetto,eio.AbitazionePrincipale,eio.SezioneCatastale,eio.FoglioCatastale,eio.Mappale,eio.Subalterno,eio.DenominazioneVia,eio.NumeroCivico "
        cmd += " FROM ((ENT_ICIOggetti eio "
        cmd += "     INNER JOIN ENT_ICIDichiarazioni eid ON eio.AnnoDichiarazione=eid.AnnoDichiarazione "
        cmd += "                                        AND eio.NumeroDichiarazione=eid.NumeroDichiarazione) "
        cmd += "     INNER JOIN ENT_ICIAnagraficheContribuenti eiac ON eid.AnnoDichiarazione= eiac.AnnoDichiarazione "
        cmd += "                                              AND eid.NumeroDichiarazione=eiac.NumeroDichiarazione "
        cmd += "                                              AND eid.CodiceContribuenteICI=eiac.CodiceContribuenteICI) "
        cmd += " WHERE eio.AnnoDichiarazione=" & DB.fNum(annoDich)
        cmd += "   AND eio.NumeroDichiarazione=" & DB.fNum(numDich)
        cmd += "   AND eio.CodiceOggetto=" & DB.fNum(codOgg)
        DBCatasto.ExecQry(cmd, dt)
        Return dt
    End Function

    'ENDREGION---------------------------

    'FINE DENUNCE

    Public Function Elaborazione1OttieniImmobiliDenunceTarsu(ByVal numDenuncia As String, ByVal numContribuente As String, ByVal numOggetto As String) As System.Data.DataTable
        ' Returns the TARSU object rows for one declaration number, taxpayer and object. The year
        ' is not filtered, so the same number from different years can return several rows.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        '------------------------------------------------------------------
        'IMMOBILI DENUNCE TARSU
        '------------------------------------------------------------------
        cmd = "  SELECT DISTINCT  eto.AnnoDichiarazione,eto.NumeroDichiarazione,eto.DataDichiarazione,eto.DescrizioneVia,eto.NumeroCivico,eto.SezioneCatastale,eto.FoglioCatastale,eto.NumeroMappaleCatastale,eto.SubalternoCatastale,eto.CodiceCategoriaCatastale,eto.RenditaCatastale,eto.SuperficeCatastale,etd.SuperficieDichiarata,eto.CodiceContribuente,eto.CodiceStradario "
        cmd += " FROM   (ENT_TARSUDenunce etd "
        cmd += "         INNER JOIN ENT_TARSUOggetti eto ON etd.AnnoDenuncia = eto.AnnoDichiarazione  "
        cmd += "                 AND etd.NumeroDenuncia = eto.NumeroDichiarazione  "
        cmd += "                 AND etd.CodiceContribuenteTARSU = eto.CodiceContribuente  "
        cmd += "                 AND etd.CodiceOggetto = eto.CodiceOggetto) "
        ' No columns come from the taxpayer table. The inner join only drops declarations whose
        ' taxpayer code has no registry row.
        cmd += "         INNER JOIN ENT_TARSUAnagraficheContribuenti  etac ON etd.CodiceContribuenteTARSU = etac.CodiceContribuente"
        cmd += " WHERE 1=1 "
        'RICERCA PER DENUNCIA CONTRIBUENTE E OGGETTO
        cmd += "        AND etd.NumeroDenuncia = " & DB.fNum(numDenuncia)
        cmd += "        AND etd.CodiceContribuenteTARSU = " & DB.fNum(numContribuente)
        cmd += "        AND etd.CodiceOggetto = " & DB.fNum(numOggetto)
        DB.ExecQry(cmd, dt)
        Return dt
    End Function

    '------------------------------------------------------------------
    'INTESTATARI DENUNCE TARSU
    '------------------------------------------------------------------
    Public Function Elaborazione1OttieniIntestatariDenunceTarsu(ByVal codiceContribuente As String) As System.Data.DataTable
        ' Reads the registry row of a single TARSU taxpayer, with the code rendered as a numeric
        ' literal.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        cmd = "  SELECT CodiceContribuente,PartitaIVA,CodiceFiscale,Cognome,Nome,RagioneSociale,DescrizioneVia,NumeroCivico "
        cmd += " FROM ENT_TARSUAnagraficheContribuenti "
        cmd += " WHERE CodiceContribuente = " & DB.fNum(codiceContribuente)
        DB.ExecQry(cmd, dt)
        Return dt
    End Function




    '###############################################################################
    'FINE OGGETTI ICI

    '###############################################################################
    'DATI METRICI (TARSU) - ELABORAZIONE 1 )

    '------------------------------------------------------------------
    'IMMOBILI DATI METRICI TARSU
    '------------------------------------------------------------------
    Public Function Elaborazione1OttieniImmobileDatiMetriciTarsu(ByVal sezione As String, ByVal foglio As String, ByVal numero As String, ByVal subalterno As String, ByVal confrontaSezione As Boolean) As System.Data.DataTable
        ' Looks up metric-data units by cadastral identifier and returns the address, category and
        ' surface from the left-joined tables.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        cmd = "  SELECT  Identificativo.IDImport, Identificativo.Uiu_Id, "
        ' A numeric-looking part is converted to a long and back to text, so "0012" becomes "12"
        ' while non-numeric values pass unchanged. The WHERE clause compares against this
        ' normalised form, so callers must pass values without leading zeros.
        cmd += DB.IIf(DB.IsNumeric("Identificativo.SezUrb"), DB.fCnStr(DB.fCnLng("Identificativo.SezUrb")), "Identificativo.SezUrb") & " AS SezUrb,"
        cmd += DB.IIf(DB.IsNumeric("Identificativo.Foglio"), DB.fCnStr(DB.fCnLng("Identificativo.Foglio")), "Identificativo.Foglio") & " AS Foglio,"
        cmd += DB.IIf(DB.IsNumeric("Identificativo.Numero"), DB.fCnStr(DB.fCnLng("Identificativo.Numero")), "Identificativo.Numero") & " AS Numero,"
        ' A zero denominator is shown as an empty string. Any other value is normalised the same
        ' way as the other parts.
        cmd += DB.IIf("Identificativo.Denominatore=0", "''", DB.fCnStr(DB.IIf(DB.IsNumeric("Identificativo.Denominatore"), DB.fCnStr(DB.fCnLng("Identificativo.Denominatore")), "Identificativo.Denominatore"))) & " AS Denominatore,"
        cmd += DB.IIf(DB.IsNumeric("Identificativo.Sub"), DB.fCnStr(DB.fCnLng("Identificativo.Sub")), "Identificativo.Sub") & " AS Sub,"
        cmd += DB.Concat("Indirizzo.Toponimo", "' '", "Indirizzo.Denom", "' '", "Indirizzo.Civico") & " AS IndirizzoFabbricato, Uiu.Categoria, Uiu.Superficie,Indirizzo.fIDStrada,Indirizzo.Toponimo,Indirizzo.Denom,"
        ' The house number has its leading zeros removed so it can be compared with addresses
        ' stored without them.
        cmd += DBTarsu.fStrRimuoviZeroIniziali("Indirizzo.Civico") & " AS FCivico "
        cmd += " FROM  (Identificativo "
        ' Left joins keep identifiers that have no address or unit row, leaving those columns
        ' null.
        cmd += "        LEFT OUTER JOIN   Indirizzo ON Identificativo.IDImport = Indirizzo.IDImport"
        cmd += "                                       AND Identificativo.Uiu_Id = Indirizzo.Uiu_Id) "
        cmd += "        LEFT OUTER JOIN  Uiu ON Identificativo.Uiu_Id = Uiu.Uiu_Id  "
        cmd += "                                AND Identificativo.IDImport = Uiu.IDImport"
        cmd += " WHERE 1=1 "
        'SEZIONE
        If confrontaSezione Then
            ' Section is compared only when requested. When the section passed is empty, a null
            ' SezUrb also matches.
            cmd += " AND (" & DB.IIf(DB.IsNumeric("Identificativo.SezUrb"), DB.fCnStr(DB.fCnLng("Identificativo.SezUrb")), "Identificativo.SezUrb") & " =" & DB.fStr(sezione.Trim) & IIf(sezione = "", " OR Identificativo.SezUrb IS NULL ", "") & ") "
        End If
        'FOGLIO
        cmd += " AND " & DB.IIf(DB.IsNumeric("Identificativo.Foglio"), DB.fCnStr(DB.fCnLng("Identificativo.Foglio")), "Identificativo.Foglio") & "=" & DB.fStr(foglio.Trim)
        'NUMERO
        cmd += " AND " & DB.IIf(DB.IsNumeric("Identificativo.Numero"), DB.fCnStr(DB.fCnLng("Identificativo.Numero")), "Identificativo.Numero") & "=" & DB.fStr(numero.Trim)
        'SUBALTERNO
        cmd += " AND " & DB.IIf(DB.IsNumeric("Identificativo.Sub"), DB.fCnStr(DB.fCnLng("Identificativo.Sub")), "Identificativo.Sub") & "=" & DB.fStr(subalterno.Trim)
        DBTarsu.ExecQry(cmd, dt)
        Return dt
    End Function

    '------------------------------------------------------------------
    'INTESTATARIO DATI METRICI TARSU
    '------------------------------------------------------------------
    Public Function Elaborazione1OttieniIntestatarioDatiMetriciTarsu(ByVal uiu As String)
        ' Lists the holders of one metric-data unit. It stacks natural persons (Pf) and other
        ' subjects (Pnf) with UNION, which also removes identical rows. The Pnf branch fills Nome,
        ' Sesso and DataNascita with '' so both branches return the same columns.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        cmd = " SELECT Pf.Soggetti_Id, Pf.Pf_Id AS IDPers,Pf.CF, Pf.Cognome AS Denominazione, Pf.Nome, "
        ' Sesso code 1 gives 'M', and any other value, including null, gives 'F'.
        cmd += DB.IIf("Pf.Sesso=1", "'M'", "'F'") & " AS Sesso, "
        cmd += DB.FormattaDataGGMMAAAA("Pf.DataNascita") & " AS DataNascita, comuni.comune, comuni.provincia"
        cmd += " FROM  (Pf "
        cmd += "         LEFT JOIN Soggetti ON Soggetti.Soggetti_Id = Pf.Soggetti_Id) "
        cmd += "         LEFT JOIN comuni  ON comuni.codice_catastale = Pf.Comune "
        ' Because the filter tests a Soggetti column, persons with no matching Soggetti row are
        ' excluded even though the join is a LEFT JOIN.
        cmd += " WHERE Soggetti.Uiu_Id=" & DB.fStr(uiu)
        cmd += " UNION "
        cmd += " SELECT Pnf.Soggetti_Id, Pnf.Pnf_Id  AS IDPers, Pnf.CF, Pnf.Denominazione, '' AS Nome, '' AS Sesso, '' AS DataNascita, comuni.comune, comuni.provincia "
        cmd += " FROM (Pnf "
        cmd += "         LEFT JOIN Soggetti  ON Soggetti.Soggetti_Id = Pnf.Soggetti_Id)  "
        cmd += "         LEFT JOIN comuni ON Pnf.Sede = comuni.codice_catastale "
        cmd += " WHERE Soggetti.Uiu_Id=" & DB.fStr(uiu)
        ' Sorts the combined result by its fourth column, Denominazione, which holds the surname
        ' for natural persons.
        cmd += " ORDER BY 4"

        DBTarsu.ExecQry(cmd, dt)
        Return dt
    End Function

    '###############################################################################
    'VISURA CATASTALE (SISTER)

    '------------------------------------------------------------------
    'IMMOBILI VISURA CATASTALE (SISTER)
    '------------------------------------------------------------------
    Public Function Elaborazione1OttieniImmobiliCatastoSISTER(ByVal filtroIDImportFabbricati As String, ByVal filtroSezione As String, ByVal filtroFoglio As String, ByVal filtroNumero As String, ByVal filtroSubalterno As String, ByVal confrontaSezione As Boolean)
        ' Looks up SISTER buildings by identifier and joins their data, addresses and street-type
        ' descriptions. The import filter is optional, and foglio, numero and subalterno are
        ' always compared.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing

        cmd = "  SELECT CAT_FabbricatiIdentificativi.fIDImport,CAT_FabbricatiIdentificativi.IdentificativoImmobile,CAT_FabbricatiIdentificativi.SezioneUrbana,CAT_FabbricatiIdentificativi.Foglio,CAT_FabbricatiIdentificativi.Numero,CAT_FabbricatiIdentificativi.Subalterno,"
        cmd += DB.Concat("CAT_Toponimi.DescrizioneToponimo", "' '", "CAT_FabbricatiIndirizzi.Indirizzo", "' '", "CAT_FabbricatiIndirizzi.Civico1") & " AS IndirizImmobile,Categoria,Classe,Consistenza,Superficie,RenditaLire,RenditaEuro,Annotazione "
        cmd += " FROM  ((CAT_FabbricatiIdentificativi "
        cmd += "        LEFT JOIN  CAT_FabbricatiDati  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiDati.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiDati.fIDImport) "
        cmd += "        LEFT JOIN  CAT_FabbricatiIndirizzi  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiIndirizzi.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiIndirizzi.fIDImport) "
        cmd += "        LEFT JOIN  CAT_Toponimi ON CAT_FabbricatiIndirizzi.Toponimo=CAT_Toponimi.CodToponimo "
        cmd += " WHERE 1=1 "
        'IDIMPORT
        If filtroIDImportFabbricati.Trim <> "" Then
            ' Restricts the search to one import batch when an import id is given. A blank value
            ' searches every import.
            cmd += " AND CAT_FabbricatiIdentificativi.fIDImport=" & DB.fNum(filtroIDImportFabbricati)
        End If
        'SEZIONE
        If confrontaSezione Then
            ' The section value is used untrimmed, unlike the other parts. An empty section also
            ' matches a null SezioneUrbana.
            cmd += " AND (SezioneUrbana=" & DB.fStr(filtroSezione) & IIf(filtroSezione = "", " OR SezioneUrbana IS NULL ", "") & ") "
        End If
        'FOGLIO
        cmd += "    AND Foglio=" & DB.fStr(filtroFoglio.Trim)
        'NUMERO
        cmd += "    AND Numero=" & DB.fStr(filtroNumero.Trim)
        'SUBALTERNO
        cmd += "    AND Subalterno=" & DB.fStr(filtroSubalterno.Trim)
        ' The positions refer to SezioneUrbana, Foglio, Numero and Subalterno in the select list.
        cmd += " ORDER BY 3,4,5,6"

        DBCatasto.ExecQry(cmd, dt)
        Return dt
    End Function

    '------------------------------------------------------------------
    'INTESTATARI VISURA CATASTALE (SISTER)
    '------------------------------------------------------------------
    Public Function Elaborazione1OttieniIntestatariCatastoSISTER(ByVal fIDImport As String, ByVal identificativoImmobile As String)
        ' Lists the ownership rows of one building within one import, with the right type, owner
        ' data and ownership share.
        Dim cmd As String
        Dim dt As System.Data.DataTable = Nothing
        cmd = "  SELECT  " & DB.fDateR("CAT_Titolarita.DataRegistrazioneAtti1") & " AS DataReg,CAT_Titolarita.NumeroNota1 AS NumNota,Soggetti.CodiceFiscale, Soggetti.Denominazione, "
        ' Quota expresses the share as a percentage, numerator divided by denominator times 100.
        cmd += "        Soggetti.DatNas, CAT_Titolarita.QuotaNumeratore/CAT_Titolarita.QuotaDenominatore * 100  AS Quota,CAT_DirittiTipi.DescrizioneDirittto  "
        cmd += " FROM (CAT_Titolarita  "
        cmd += "            LEFT JOIN CAT_DirittiTipi ON CAT_Titolarita.CodiceDiritto=CAT_DirittiTipi.CodDiritto)"
        ' The persons view is joined on both the subject identifier and the import id, so subjects
        ' are matched only within the same import batch as the ownership row.
        cmd += "            LEFT JOIN " & VistaCatastoPersone() & " ON (CAT_Titolarita.IdentificativoSoggetto = Soggetti.IdentificativoSoggetto) AND (CAT_Titolarita.fIDImport = Soggetti.fIDImport) "
        cmd += " WHERE 1=1 "
        cmd += "            AND CAT_Titolarita.fIDImport=" & DB.fNum(fIDImport)
        cmd += "            AND CAT_Titolarita.IdentificativoImmobile=" & DB.fNum(identificativoImmobile)
        ' Sorts by registration date, newest first, and then by note number.
        cmd += " ORDER BY 1 DESC,2 "
        DBCatasto.ExecQry(cmd, dt)
        Return dt
    End Function

    '------------------------------------------------------------------
    'FINE INTESTATARI VISURA CATASTALE (SISTER)
    '------------------------------------------------------------------

    Public Function VistaCatastoPersone() As String
        ' Returns a parenthesised derived table aliased Soggetti, for use only inside a FROM or
        ' JOIN clause. It unites natural persons, with surname and name concatenated and a
        ' formatted birth date, and legal persons, with their name and an empty birth date.
        ' Callers depend on the alias and on the IdentificativoSoggetto, fIDImport, CodiceFiscale,
        ' Denominazione and DatNas columns.
        Dim cmd As String
        cmd = "  (SELECT CAT_SoggettiPF.IdentificativoSoggetto,CAT_SoggettiPF.fIDImport,CAT_SoggettiPF.CodiceFiscale, "
        cmd += DB.Concat("CAT_SoggettiPF.Cognome", "' '", "CAT_SoggettiPF.Nome") & " AS Denominazione, "
        cmd += "        " & DB.fDateR("CAT_SoggettiPF.DataNascita") & " AS DatNas "
        cmd += " FROM CAT_SoggettiPF"
        cmd += " UNION "
        cmd += " SELECT  CAT_SoggettiPG.IdentificativoSoggetto,CAT_SoggettiPG.fIDImport,CAT_SoggettiPG.CodiceFiscale, CAT_SoggettiPG.Denominazione,'' AS DatNas"
        cmd += " FROM CAT_SoggettiPG ) AS Soggetti  "
        Return cmd
    End Function

End Class
