' Builds SQL text for the lease tables and runs it. Ricerca joins three SELECTs with UNION, one
' for each import type (telematic contracts, telematic contracts with identifiers and manual lease
' acts), and returns the combined DataTable. The DETTAGLIO region loads the header, parties and
' properties of one record by its IDDati. The three Sql builders take the same filter arguments in
' the same order. Each one fixes locazioniimport.fIDLocazioniTipoImport to its own TipoImport
' value and answers a filter it has no column for with AND 1=0, which drops that branch from the
' union. Every query is built by string concatenation, with filter values passed through
' DBGallarex helpers, and run by DBGallarex.ExecQry with no connection or transaction supplied.
Imports Orm.Data
Imports Orm.Data.SqlParam
Public Class Locazioni
    ''' <summary>
    ''' Import kinds, compared with locazioniimport.fIDLocazioniTipoImport after conversion through
    ''' Fn.cnInt. The builders below select their rows with 1, 4 and 5, so these numbers must match
    ''' the values stored in that column.
    ''' </summary>
    Public Enum TipoImport
        ContrattiTelematici = 1
        VariazioniContrattiTelematici = 2
        ContrattiLocazioneManuali = 3
        AttiLocazioneManuali = 4
        ContrattiTelematiciConIdentificativi = 5
    End Enum

    ''' <summary>
    ''' Returns one table with the matching rows of all three sources. The three column lists are
    ''' passed separately because each source uses its own table names. UNION needs them to give the
    ''' same number of columns in a compatible order, and a mismatch makes the query fail when it
    ''' runs. UNION also drops rows that are fully identical, so one row per party collapses only
    ''' when the selected columns are equal.
    ''' </summary>
    Public Shared Function Ricerca(ByVal colonneElencoLT As String, ByVal colonneElencoLTI As String, ByVal colonneElencoAM As String,
                                  ByVal codFlusso As String,
                                  ByVal cf As String,
                                  ByVal indirizzo As String,
                                  ByVal numeroContratto As String,
                                  ByVal codiceOggetto As String,
                                  ByVal anno As String,
                                  ByVal conVariazione As Boolean,
                                  ByVal rimuoviDuplicati As Boolean,
                                  ByVal filtroFlusso As String,
                                  ByVal filtroNegozio As String,
                                  ByVal filtroSez As String,
                                  ByVal filtroFog As String,
                                  ByVal filtroNum As String,
                                  ByVal filtroSub As String,
                                  ByVal filtroCFIn As List(Of String)) As DataTable


        Dim dtconfronto As New DataTable

        Dim sql As String
        ' Each branch is wrapped in parentheses so that its own WHERE clause stays with it. All
        ' three builders get the same filter arguments, and each decides whether a filter applies
        ' to one of its columns or empties the branch.
        sql = "(" & SqlLocazioniTelematiche(colonneElencoLT, codFlusso, cf, indirizzo, numeroContratto, codiceOggetto, anno, conVariazione, rimuoviDuplicati, filtroFlusso, filtroNegozio, filtroSez, filtroFog, filtroNum, filtroSub, filtroCFIn) & ")"

        sql &= " UNION "

        sql &= "(" & SqlLocazioniTelematicheConIdentificativi(colonneElencoLTI, codFlusso, cf, indirizzo, numeroContratto, codiceOggetto, anno, conVariazione, rimuoviDuplicati, filtroFlusso, filtroNegozio, filtroSez, filtroFog, filtroNum, filtroSub, filtroCFIn) & ")"

        sql &= " UNION "

        sql &= " (" & SqlAttiLocazioneManuali(colonneElencoAM, codFlusso, cf, indirizzo, numeroContratto, codiceOggetto, anno, conVariazione, rimuoviDuplicati, filtroFlusso, filtroNegozio, filtroSez, filtroFog, filtroNum, filtroSub, filtroCFIn) & ")"

        ' Both stay Nothing, so ExecQry gets no open connection or transaction from this method.
        Dim cn As Common.DbConnection = Nothing
        Dim localTransaction As Common.DbTransaction = Nothing
        DBGallarex.ExecQry(sql, dtconfronto, cn, localTransaction)


        Return dtconfronto
    End Function
    ''' <summary>
    ''' Returns the SELECT for telematic contracts (type 1) without running it. The FROM clause
    ''' starts at the contract data and left-joins parties, municipality, party type, fee type,
    ''' object, contract variations, party variations and the import header. A contract has several
    ''' parties, so the result has one row per party. colonneElenco goes in verbatim after SELECT
    ''' and may name any of these tables. The negozio and property-location filters empty this
    ''' branch because it joins no negozio or property table.
    ''' </summary>
    Public Shared Function SqlLocazioniTelematiche(ByVal colonneElenco As String,
                                                    ByVal codFlusso As String,
                                                    ByVal cf As String,
                                                   ByVal indirizzo As String,
                                                   ByVal numeroContratto As String,
                                                   ByVal codiceOggetto As String,
                                                   ByVal anno As String, ByVal conVariazione As Boolean, ByVal rimuoviDuplicati As Boolean, ByVal filtroFlusso As String, ByVal filtroNegozio As String, ByVal filtroSez As String, ByVal filtroFog As String, ByVal filtroNum As String, ByVal filtroSub As String, ByVal filtroCFIn As List(Of String))
        Dim sql As String


        Dim TBContrattiDati As String = "locazionicontrattitelematicidati"
        Dim TBContrattiSoggetti As String
        Dim TBTipiSoggetti As String = "locazionitipisoggetti"
        Dim TBLocazioniOggetti As String
        Dim TBLocazioniTipiCanoni As String
        Dim TBComuni As String
        Dim TBVariazioniDati As String = "locazionivariazionicontrattitelematicidati"
        Dim TBVariazioniSoggetti As String = "locazionivariazionicontrattitelematicisoggetti"
        Dim TBImport As String
        Dim TBContrattiImmobili As String


        TBContrattiImmobili = "locazionicontrattitelematiciimmobili"
        TBImport = "locazioniimport"
        TBContrattiSoggetti = "locazionicontrattitelematicisoggetti"
        TBComuni = "comuni"
        TBLocazioniTipiCanoni = "locazionitipicanoni"
        TBLocazioniOggetti = "locazionioggetti"

        sql = " SELECT " & colonneElenco
        ' The seven opening parentheses match the seven joins below that end with ')'. The last
        ' join has none, so adding or removing a join means changing this count as well.
        sql &= " FROM (((((((" & TBContrattiDati
        sql &= "               LEFT JOIN " & TBContrattiSoggetti & " ON " & TBContrattiSoggetti & ".fIDDati = " & TBContrattiDati & ".IDDati)  "

        sql &= "               LEFT JOIN " & TBComuni & " ON " & TBComuni & ".codice_catastale = " & TBContrattiDati & ".Comune) "

        sql &= "               LEFT JOIN " & TBTipiSoggetti & " ON " & TBTipiSoggetti & ".CodiceSoggetto = " & TBContrattiSoggetti & ".TipoSoggetto) "
        sql &= "               LEFT JOIN " & TBLocazioniTipiCanoni & " ON " & TBLocazioniTipiCanoni & ".CodiceCanone = " & TBContrattiDati & ".TipoCanone) "
        sql &= "               LEFT JOIN " & TBLocazioniOggetti & "    ON " & TBContrattiDati & ".CodiceOggetto = " & TBLocazioniOggetti & ".CodiceOggetto) "

        ' A contract counts as varied when a variation row has the same Anno, Serie and Numero.
        ' The party variation join matches on fiscal code, party type and progressive plus those
        ' three contract keys.
        sql &= "               LEFT JOIN " & TBVariazioniDati & " ON ((" & TBContrattiDati & ".Anno = " & TBVariazioniDati & ".Anno) "
        sql &= "                                                                             AND  (" & TBContrattiDati & ".Serie = " & TBVariazioniDati & ".Serie) "
        sql &= "                                                                             AND  (" & TBContrattiDati & ".Numero = " & TBVariazioniDati & ".Numero))) "

        sql &= "               LEFT JOIN " & TBVariazioniSoggetti & " ON ((" & TBContrattiSoggetti & ".CodiceFiscale = " & TBVariazioniSoggetti & ".CodiceFiscale) "
        sql &= "                                                                                 AND  (" & TBContrattiSoggetti & ".TipoSoggetto = " & TBVariazioniSoggetti & ".TipoSoggetto) "
        sql &= "                                                                                 AND  (" & TBContrattiSoggetti & ".ProgressivoSoggetto = " & TBVariazioniSoggetti & ".ProgressivoSoggetto) "
        sql &= "                                                                                 AND  (" & TBContrattiSoggetti & ".Numero = " & TBVariazioniSoggetti & ".Numero) "
        sql &= "                                                                                 AND  (" & TBContrattiSoggetti & ".Serie = " & TBVariazioniSoggetti & ".Serie) "
        sql &= "                                                                                 AND  (" & TBContrattiSoggetti & ".Anno = " & TBVariazioniSoggetti & ".Anno)))"

        ' The WHERE test on fIDLocazioniTipoImport discards any row with no matching import,
        ' because a NULL type never equals 1. So this LEFT JOIN behaves as a required match.
        sql &= "               LEFT JOIN " & TBImport & " ON " & TBContrattiDati & ".fidImport=" & TBImport & ".IDImport "

        ' 1=1 lets every optional condition below start with AND, whichever of them are present.
        sql &= " WHERE 1=1 "
        sql &= " AND " & TBImport & ".fIDLocazioniTipoImport=" & DBGallarex.fNum(Fn.cnInt(TipoImport.ContrattiTelematici).ToString)
        ' filtroFlusso adds a second equality on the same column, so it can only keep or empty
        ' this branch. filtroFlusso 1 changes nothing here. A value of 4 or 5 makes the two tests
        ' contradict each other, which leaves only the matching branch in Ricerca's union.
        If filtroFlusso.Trim <> "" Then
            sql &= " AND " & TBImport & ".fIDLocazioniTipoImport=" & DBGallarex.fNum(filtroFlusso)
        End If

        ' codFlusso selects one specific import by its IDImport.
        If codFlusso.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".fIDImport=" & DBGallarex.fNum(codFlusso)
        End If
        ' Substring match: cf 'RSS' is sent as '%RSS%' and matches any fiscal code that contains
        ' it.
        If cf.Trim <> "" Then
            sql &= " AND " & TBContrattiSoggetti & ".CodiceFiscale LIKE " & DBGallarex.fStr("%" & cf & "%")
        End If
        ' A list that is not Nothing adds a membership condition on the party's fiscal code, built
        ' by PreparaFiltroIn. It is ANDed with the LIKE above, so when both are given both must
        ' hold.
        If filtroCFIn IsNot Nothing Then
            sql &= " AND " & DBGallarex.PreparaFiltroIn(filtroCFIn, TBContrattiSoggetti & ".CodiceFiscale", False, False)

        End If
        If indirizzo.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".Indirizzo LIKE " & DBGallarex.fStr("%" & indirizzo & "%")
        End If
        If numeroContratto.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".Numero = " & DBGallarex.fNum(numeroContratto)
        End If
        If codiceOggetto.Trim <> "" Then
            sql &= " AND " & DBGallarex.fCnLng(TBContrattiDati & ".CodiceOggetto") & " = " & DBGallarex.fStr(codiceOggetto)
        End If
        If anno.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".Anno = " & DBGallarex.fNum(anno)
        End If
        ' The joined tables here carry no negozio code, so any negozio filter makes this branch
        ' return nothing.
        If filtroNegozio.Trim <> "" Then
            sql &= " AND 1=0"
        End If
        ' Keeps only contracts that have a recorded variation of the contract data or of one of
        ' its parties. The other two builders return nothing when this flag is set.
        If conVariazione Then
            sql &= " AND (" & TBVariazioniDati & ".IDDati IS NOT NULL    OR " & TBVariazioniSoggetti & ".fIDDati IS NOT NULL) "
        End If
        ' Cadastral section, sheet, parcel and subunit are in the properties table, which this
        ' query does not join, so any of them empties the branch.
        If filtroSez.Trim <> "" Or filtroFog.Trim <> "" Or filtroNum.Trim <> "" Or filtroSub.Trim <> "" Then
            sql &= " AND 1=0 "
        End If
        ' Keeps a row only when no import with a later DataFile holds the same contract (Anno,
        ' Numero, Comune) for the same fiscal code. Example: contract 2019/55 for one party is
        ' imported from a January file and a March file. The January row counts 1 and is dropped,
        ' and the March row counts 0 and stays. Two imports with equal DataFile both count 0 and
        ' both stay, because the test is strictly greater.
        If rimuoviDuplicati Then
            sql &= "  AND  ( SELECT COUNT(*) " &
                    "  FROM (( " & TBContrattiDati & " da " &
                    "              INNER JOIN  " & TBContrattiSoggetti & " so ON da.iddati=so.fiddati ) " &
                    "              INNER JOIN  " & TBImport & " li ON da.fIDImport=li.IDImport) " &
                    "WHERE       da.anno= " & TBContrattiDati & ".Anno " &
                    "  AND da.Numero=  " & TBContrattiDati & ".Numero " &
                    "  AND so.CodiceFiscale= " & TBContrattiSoggetti & ".CodiceFiscale" &
                    " AND da.Comune= " & TBContrattiDati & ".Comune" &
                    " AND li.DataFile> " & TBImport & ".DataFile ) IN (0)"
        End If

        Return sql
    End Function
    ''' <summary>
    ''' Builds the SELECT for telematic contracts with identifiers (type 5). Unlike the plain
    ''' telematic query, it also joins the contract's properties and the negozio table, so it can
    ''' apply the negozio and cadastral filters. It has no variation tables, so the variation filter
    ''' empties it. Parties and properties both join on the same IDDati, so each contract gives one
    ''' row for every combination of party and property.
    ''' </summary>
    Public Shared Function SqlLocazioniTelematicheConIdentificativi(ByVal colonneElenco As String,
                                                    ByVal codFlusso As String,
                                                    ByVal cf As String,
                                                   ByVal indirizzo As String,
                                                   ByVal numeroContratto As String,
                                                   ByVal codiceOggetto As String,
                                                   ByVal anno As String, ByVal conVariazione As Boolean, ByVal rimuoviDuplicati As Boolean, ByVal filtroFlusso As String, ByVal filtroNegozio As String, ByVal filtroSez As String, ByVal filtroFog As String, ByVal filtroNum As String, ByVal filtroSub As String, ByVal filtroCFIn As List(Of String))
        Dim sql As String

        Dim TBContrattiDati As String = "locazionicontrattitelematicidati"
        Dim TBContrattiSoggetti As String
        Dim TBLocazioniTipiSoggetti As String = "locazionitipisoggetti"
        Dim TBComuni As String
        Dim TBLocazioniTipiCanoni As String
        Dim TBLocazioniOggetti As String
        Dim TBImport As String
        Dim TBContrattiImmobili As String
        Dim TBContrattiNegozi As String

        TBContrattiImmobili = "locazionicontrattitelematiciimmobili"
        TBImport = "locazioniimport"

        TBLocazioniOggetti = "locazionioggetti"
        TBLocazioniTipiCanoni = "locazionitipicanoni"
        TBContrattiSoggetti = "locazionicontrattitelematicisoggetti"
        TBComuni = "comuni"
        TBContrattiNegozi = "locazionicontrattitelematicinegozi"

        sql = " SELECT " & colonneElenco
        'TABELLA PRINCIPALE CONTRATTI Dati
        sql &= " FROM (((((((" & TBContrattiDati

        ' Seven opening parentheses pair with the first seven joins. The eighth join, on the
        ' negozio table, closes nothing.
        sql &= "               LEFT JOIN " & TBContrattiSoggetti & " ON " & TBContrattiSoggetti & ".fIDDati = " & TBContrattiDati & ".IDDati)  "

        'TABELLA SUPPLEMENTARE IMMOBILE PER DENUNCE TELEMATICHE CON IDENTIFICATIVI ....UTILI PER LA RICERCA
        sql &= "               LEFT JOIN " & TBContrattiImmobili & " ON " & TBContrattiImmobili & ".fIDDati = " & TBContrattiDati & ".IDDati)  "

        sql &= "               LEFT JOIN " & TBComuni & " ON " & TBComuni & ".codice_catastale = " & TBContrattiDati & ".Comune) "
        sql &= "               LEFT JOIN " & TBLocazioniTipiSoggetti & " ON " & TBLocazioniTipiSoggetti & ".CodiceSoggetto = " & TBContrattiSoggetti & ".TipoSoggetto) "
        sql &= "               LEFT JOIN " & TBLocazioniTipiCanoni & " ON " & TBLocazioniTipiCanoni & ".CodiceCanone = " & TBContrattiDati & ".TipoCanone) "
        sql &= "               LEFT JOIN " & TBLocazioniOggetti & "    ON " & TBContrattiDati & ".CodiceOggetto = " & TBLocazioniOggetti & ".CodiceOggetto) "
        ' This import join sits inside the parentheses rather than last, but the WHERE test on its
        ' type still drops rows without an import.
        sql &= "               LEFT JOIN " & TBImport & " ON " & TBContrattiDati & ".fidImport=" & TBImport & ".IDImport) "
        sql &= "               LEFT JOIN " & TBContrattiNegozi & " ON " & TBContrattiDati & ".CodiceNegozio=" & TBContrattiNegozi & ".CodiceNegozio "
        sql &= " WHERE 1=1 "
        ' Fixes the branch to type 5. filtroFlusso below can only confirm this or contradict it.
        sql &= " AND " & TBImport & ".fIDLocazioniTipoImport=" & DBGallarex.fNum(Fn.cnInt(TipoImport.ContrattiTelematiciConIdentificativi).ToString)
        If filtroFlusso.Trim <> "" Then
            sql &= " AND " & TBImport & ".fIDLocazioniTipoImport=" & DBGallarex.fNum(filtroFlusso)
        End If
        If codFlusso.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".fIDImport=" & DBGallarex.fNum(codFlusso)
        End If
        If cf.Trim <> "" Then
            sql &= " AND " & TBContrattiSoggetti & ".CodiceFiscale LIKE " & DBGallarex.fStr("%" & cf & "%")
        End If
        If filtroCFIn IsNot Nothing Then
            sql &= " AND " & DBGallarex.PreparaFiltroIn(filtroCFIn, TBContrattiSoggetti & ".CodiceFiscale", False, False)

        End If
        If indirizzo.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".Indirizzo LIKE " & DBGallarex.fStr("%" & indirizzo & "%")
        End If
        If numeroContratto.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".Numero = " & DBGallarex.fNum(numeroContratto)
        End If
        If codiceOggetto.Trim <> "" Then
            sql &= " AND " & DBGallarex.fCnLng(TBContrattiDati & ".CodiceOggetto") & " = " & DBGallarex.fStr(codiceOggetto)
        End If
        If anno.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".Anno = " & DBGallarex.fNum(anno)
        End If
        ' Exact match on the contract's negozio code.
        If filtroNegozio.Trim <> "" Then
            sql &= " AND " & TBContrattiDati & ".CodiceNegozio=" & DBGallarex.fStr(filtroNegozio)
        End If
        ' No variation tables are joined here, so asking for varied contracts removes this branch.
        If conVariazione Then
            sql &= " AND 1=0 "
        End If
        ' Each cadastral filter is an exact match on the same joined property row. A contract
        ' stays if at least one of its properties matches every part given, and only the matching
        ' property rows are returned.
        If filtroSez.Trim <> "" Then
            sql &= " AND " & TBContrattiImmobili & ".SezioneUrbana=" & DBGallarex.fStr(filtroSez)
        End If
        If filtroFog.Trim <> "" Then
            sql &= " AND " & TBContrattiImmobili & ".Foglio=" & DBGallarex.fStr(filtroFog)
        End If
        If filtroNum.Trim <> "" Then
            sql &= " AND " & TBContrattiImmobili & ".Particella=" & DBGallarex.fStr(filtroNum)
        End If
        If filtroSub.Trim <> "" Then
            sql &= " AND " & TBContrattiImmobili & ".Subalterno=" & DBGallarex.fStr(filtroSub)
        End If
        ' Applies the same newest-import rule as the plain telematic query. The contract key here
        ' also includes SottoNumero and ProgressivoNegozio, so rows that differ only in those stay
        ' apart instead of being treated as older copies.
        If rimuoviDuplicati Then
            sql &= "  AND  ( SELECT COUNT(*) " &
                    "  FROM (( " & TBContrattiDati & " da " &
                    "              INNER JOIN  " & TBContrattiSoggetti & " so ON da.iddati=so.fiddati ) " &
                    "              INNER JOIN  " & TBImport & " li ON da.fIDImport=li.IDImport) " &
                    "WHERE       da.anno= " & TBContrattiDati & ".Anno " &
                    "  AND da.Numero=  " & TBContrattiDati & ".Numero " &
                    "  AND da.SottoNumero=  " & TBContrattiDati & ".SottoNumero " &
                    "  AND da.ProgressivoNegozio=  " & TBContrattiDati & ".ProgressivoNegozio " &
                    "  AND so.CodiceFiscale= " & TBContrattiSoggetti & ".CodiceFiscale" &
                    " AND da.Comune= " & TBContrattiDati & ".Comune" &
                    " AND li.DataFile> " & TBImport & ".DataFile ) IN (0)"
        End If
        Return sql
    End Function

    ''' <summary>
    ''' Builds the SELECT for manually entered lease acts (type 4) from the act data, its parties,
    ''' negozio descriptions, the import header and party types. Variation filters and cadastral
    ''' filters empty this branch, because none of its tables hold that data.
    ''' </summary>
    Public Shared Function SqlAttiLocazioneManuali(ByVal colonneElenco As String,
                                                    ByVal codFlusso As String,
                                                    ByVal cf As String,
                                                   ByVal indirizzo As String,
                                                   ByVal numeroContratto As String,
                                                   ByVal codiceOggetto As String,
                                                   ByVal anno As String, ByVal conVariazione As Boolean, ByVal rimuoviDuplicati As Boolean, ByVal filtroFlusso As String, ByVal filtroNegozio As String, ByVal filtroSez As String, ByVal filtroFog As String, ByVal filtroNum As String, ByVal filtroSub As String, ByVal filtroCFIn As List(Of String))
        Dim sql As String


        Dim TBAttiLocazioneDati As String = "locazioniattimanualidati"
        Dim TBAttiLocazioneSoggetti As String = "locazioniattimanualisoggetti"
        Dim TBAttiLocazioneNegozi As String = "locazioniattimanualinegozi"
        Dim TblLocazioniTipiSoggetti As String = "locazionitipisoggetti"
        Dim TBImport As String = "locazioniimport"


        sql = "  SELECT  " & colonneElenco
        'TABELLA PRINCIPALE CONTRATTI Dati
        sql &= " FROM (((" & TBAttiLocazioneDati
        ' Parties must match both fIDImport and IDDati. The three opening parentheses match the
        ' three joins that close with ')', and the fourth join, on party types, closes nothing.
        sql &= "        LEFT JOIN " & TBAttiLocazioneSoggetti & " ON (" & TBAttiLocazioneDati & ".fIDImport = " & TBAttiLocazioneSoggetti & ".fIDImport)"
        sql &= "                                                           AND (" & TBAttiLocazioneDati & ".IDDati = " & TBAttiLocazioneSoggetti & ".fIDDati)) "
        sql &= "        LEFT JOIN " & TBAttiLocazioneNegozi & " ON " & TBAttiLocazioneDati & ".CodiceNegozio = " & TBAttiLocazioneNegozi & ".CodiceNegozio) "
        sql &= "        LEFT JOIN " & TBImport & " ON " & TBAttiLocazioneDati & ".fIDImport=" & TBImport & ".IDImport) "
        sql &= "        LEFT JOIN " & TblLocazioniTipiSoggetti & " ON " & TBAttiLocazioneSoggetti & ".TipoSoggetto = " & TblLocazioniTipiSoggetti & ".CodiceSoggetto"

        sql &= " WHERE 1=1 "
        ' Restricts the branch to type 4 imports. As in the other builders, the WHERE test on the
        ' import table turns its LEFT JOIN into a required match.
        sql &= " AND " & TBImport & ".fIDLocazioniTipoImport=" & DBGallarex.fNum(Fn.cnInt(TipoImport.AttiLocazioneManuali).ToString)

        If filtroFlusso.Trim <> "" Then
            sql &= " AND " & TBImport & ".fIDLocazioniTipoImport=" & DBGallarex.fNum(filtroFlusso)
        End If

        If codFlusso.Trim <> "" Then
            sql &= " AND " & TBAttiLocazioneDati & ".fIDImport=" & DBGallarex.fNum(codFlusso)
        End If
        ' Substring match on the party's fiscal code, the same as in the telematic branches.
        If cf.Trim <> "" Then
            sql &= " AND " & TBAttiLocazioneSoggetti & ".CodiceFiscale LIKE " & DBGallarex.fStr("%" & cf & "%")
        End If
        If filtroCFIn IsNot Nothing Then
            sql &= " AND " & DBGallarex.PreparaFiltroIn(filtroCFIn, TBAttiLocazioneSoggetti & ".CodiceFiscale", False, False)

        End If
        If numeroContratto.Trim <> "" Then
            sql &= " AND " & TBAttiLocazioneDati & ".Numero = " & DBGallarex.fNum(numeroContratto)
        End If
        If anno.Trim <> "" Then
            sql &= " AND " & TBAttiLocazioneDati & ".Anno = " & DBGallarex.fNum(anno)
        End If
        If filtroNegozio.Trim <> "" Then
            sql &= " AND " & TBAttiLocazioneDati & ".CodiceNegozio=" & DBGallarex.fStr(filtroNegozio)
        End If
        ' Manual acts have no variation tables, so this branch drops out when only varied
        ' contracts are wanted.
        If conVariazione Then
            sql &= " AND 1=0 "
        End If
        ' No property table is joined here, so any cadastral part empties the branch.
        If filtroSez.Trim <> "" Or filtroFog.Trim <> "" Or filtroNum.Trim <> "" Or filtroSub.Trim <> "" Then
            sql &= " AND 1=0 "
        End If

        Return sql
    End Function

#Region "DETTAGLIO"

    ''' <summary>
    ''' Returns section, sheet, parcel, subunit and address for every property row attached to the
    ''' given contract data id. An id with no properties gives an empty table.
    ''' </summary>
    Public Shared Function LocazioneTelematicaDettaglioImmobili(ByVal iddati As String) As DataTable
        Dim TBAttiLocazioneImmobileNegozi As String
        Dim rec As New DataTable


        TBAttiLocazioneImmobileNegozi = "locazionicontrattitelematiciimmobili"

        Dim sql As String

        sql = "  SELECT SezioneUrbana,Foglio,Particella,Subalterno,Indirizzo "
        sql &= " FROM " & TBAttiLocazioneImmobileNegozi
        sql &= " WHERE " & TBAttiLocazioneImmobileNegozi & ".fIDDati=" & DBGallarex.fNum(iddati)

        DBGallarex.ExecQry(sql, rec, Nothing, Nothing)
        Return rec
    End Function

    ''' <summary>
    ''' Returns the parties of one telematic contract with their type description and dates, taking
    ''' residence fields from a party variation when one exists. Variation rows are matched on
    ''' fiscal code, party type, progressive, Anno, Serie and Numero, not on the data id. So each
    ''' matching variation adds its own row for that party.
    ''' </summary>
    Public Shared Function LocazioneTelematicaDettaglioSoggetto(ByVal iddati As String) As DataTable
        Dim TBContrattiSoggetti As String
        Dim TBVariazioniSoggetti As String
        Dim TBTipiSoggetti As String
        Dim TBImport As String
        Dim rec As New DataTable

        TBContrattiSoggetti = "locazionicontrattitelematicisoggetti"
        TBVariazioniSoggetti = "locazionivariazionicontrattitelematicisoggetti"
        TBTipiSoggetti = "locazionitipisoggetti"
        TBImport = "locazioniimport"

        Dim sql As String

        sql = " SELECT " & TBContrattiSoggetti & ".ProgressivoSoggetto, " & TBTipiSoggetti & ".DescrizioneTipoSoggetto, " & TBContrattiSoggetti & ".CodiceFiscale, " & TBContrattiSoggetti & ".Sesso, " & TBContrattiSoggetti & ".CittaNascita, " & TBContrattiSoggetti & ".ProvinciaNascita, " & DBGallarex.fDateR(TBContrattiSoggetti & ".DataNascita") & " AS FDataNascita,"
        ' For each residence column, the subquery counts imports whose IDImport equals the
        ' variation's fIDImport. With no variation joined that value is NULL, the count is 0 and
        ' the contract's own value is used. Example: a party whose variation came from an import
        ' that still exists shows the variation's CittaResidenza. If that import row is gone, the
        ' original city is shown.
        sql &= DBGallarex.IIf("(SELECT COUNT(*) FROM " & TBImport & " WHERE IDImport=" & TBVariazioniSoggetti & ".fIDImport)>0", TBVariazioniSoggetti & ".CittaResidenza ", TBContrattiSoggetti & ".CittaResidenza") & " AS CittaResidenza,"
        sql &= DBGallarex.IIf("(SELECT COUNT(*) FROM " & TBImport & " WHERE IDImport=" & TBVariazioniSoggetti & ".fIDImport)>0", TBVariazioniSoggetti & ".ProvinciaResidenza ", TBContrattiSoggetti & ".ProvinciaResidenza") & " AS ProvinciaResidenza,"
        sql &= DBGallarex.IIf("(SELECT COUNT(*) FROM " & TBImport & " WHERE IDImport=" & TBVariazioniSoggetti & ".fIDImport)>0", TBVariazioniSoggetti & ".IndirizzoResidenza ", TBContrattiSoggetti & ".IndirizzoResidenza") & " AS IndirizzoResidenza,"
        sql &= DBGallarex.IIf("(SELECT COUNT(*) FROM " & TBImport & " WHERE IDImport=" & TBVariazioniSoggetti & ".fIDImport)>0", TBVariazioniSoggetti & ".Civico ", TBContrattiSoggetti & ".Civico") & " AS Civico,"
        ' Dates pass through fDateR and are returned under F-prefixed aliases.
        sql &= DBGallarex.fDateR(TBContrattiSoggetti & ".DataSubentro") & " AS FDataSubentro, "
        sql &= DBGallarex.fDateR(TBContrattiSoggetti & ".DataCessione") & " AS FDataCessione "

        sql &= " FROM ( " & TBContrattiSoggetti
        sql &= "                 LEFT JOIN " & TBVariazioniSoggetti & " ON (" & TBContrattiSoggetti & ".CodiceFiscale = " & TBVariazioniSoggetti & ".CodiceFiscale) " _
                                                                                & "                                                                                     AND (" & TBContrattiSoggetti & ".TipoSoggetto = " & TBVariazioniSoggetti & ".TipoSoggetto) " _
                                                                                & "                                                                                     AND (" & TBContrattiSoggetti & ".ProgressivoSoggetto = " & TBVariazioniSoggetti & ".ProgressivoSoggetto) " _
                                                                                & "                                                                                     AND (" & TBContrattiSoggetti & ".Numero = " & TBVariazioniSoggetti & ".Numero) " _
                                                                                & "                                                                                     AND (" & TBContrattiSoggetti & ".Serie = " & TBVariazioniSoggetti & ".Serie) " _
                                                                                & "                                                                                     AND (" & TBContrattiSoggetti & ".Anno = " & TBVariazioniSoggetti & ".Anno))"
        ' If the type code has no match, DescrizioneTipoSoggetto is NULL but the party row is
        ' still returned.
        sql &= "                 LEFT JOIN " & TBTipiSoggetti & " ON " & TBContrattiSoggetti & ".TipoSoggetto = " & TBTipiSoggetti & ".CodiceSoggetto "

        sql &= " WHERE " & TBContrattiSoggetti & ".fIDDati=" & DBGallarex.fNum(iddati)

        DBGallarex.ExecQry(sql, rec, Nothing, Nothing)
        Return rec
    End Function

    ''' <summary>
    ''' Returns the parties of one manual act with their type description and their subentry and
    ''' cession dates. This query has no residence columns and no variation lookup.
    ''' </summary>
    Public Shared Function AttiLocazioneSoggetto(ByVal iddati As String) As DataTable
        Dim TBAttiLocazioneSoggetti As String
        Dim TBTipiSoggetti As String
        Dim TBImport As String
        Dim rec As New DataTable

        TBAttiLocazioneSoggetti = "locazioniattimanualisoggetti"
        TBTipiSoggetti = "locazionitipisoggetti"
        TBImport = "locazioniimport"
        Dim sql As String

        sql = " SELECT " & TBAttiLocazioneSoggetti & ".ProgressivoSoggetto, " & TBTipiSoggetti & ".DescrizioneTipoSoggetto, " & TBAttiLocazioneSoggetti & ".CodiceFiscale," & DBGallarex.fDateR(TBAttiLocazioneSoggetti & ".DataSubentro") & " AS FDataSubentro , " & DBGallarex.fDateR(TBAttiLocazioneSoggetti & ".DataCessione") & " AS FDataCessione "

        sql &= " FROM ( " & TBAttiLocazioneSoggetti
        sql &= "                 LEFT JOIN " & TBTipiSoggetti & " ON " & TBAttiLocazioneSoggetti & ".TipoSoggetto = " & TBTipiSoggetti & ".CodiceSoggetto) " _
                                                                                & " WHERE " & TBAttiLocazioneSoggetti & ".fIDDati=" & DBGallarex.fNum(iddati)


        DBGallarex.ExecQry(sql, rec, Nothing, Nothing)
        Return rec
    End Function

    ''' <summary>
    ''' Returns the header of one manual act together with its negozio description, as at most the
    ''' rows matching the given IDDati.
    ''' </summary>
    Public Shared Function AttiLocazioneDettaglio(ByVal iddati As String) As DataTable
        Dim TBAttiLocazioneDati As String
        Dim TBAttiLocazioneNegozi As String
        Dim TBImport As String
        Dim rec As New DataTable


        TBAttiLocazioneDati = "locazioniattimanualidati"
        TBAttiLocazioneNegozi = "locazioniattimanualinegozi"
        TBImport = "locazioniimport"

        Dim sql As String

        ' Importocanone is divided by 100.00 before fImpR, so a stored 123450 comes out as
        ' 1234.50. The decimal literal keeps the division from truncating to a whole number.
        ' DataRegistrazione is selected as stored, while the other dates pass through fDateR.
        sql = " SELECT " & TBAttiLocazioneDati & ".Ufficio, " & TBAttiLocazioneDati & ".Anno, " & TBAttiLocazioneDati & ".Serie, " & TBAttiLocazioneDati & ".Numero, " & TBAttiLocazioneDati & ".DataRegistrazione, " & DBGallarex.fDateR(TBAttiLocazioneDati & ".DataStipula") & " AS FDataStipula, " & DBGallarex.fImpR("Importocanone/100.00") & " AS ImpCanone, " & DBGallarex.fDateR(TBAttiLocazioneDati & ".DataInizio") & " AS FDataInizio, " & DBGallarex.fDateR(TBAttiLocazioneDati & ".DataFine") & " AS FDataFine," & TBAttiLocazioneNegozi & ".DescrizioneNegozio "
        sql &= " FROM ( " & TBAttiLocazioneDati
        sql &= "                 LEFT JOIN " & TBAttiLocazioneNegozi & " ON " & TBAttiLocazioneDati & ".CodiceNegozio=" & TBAttiLocazioneNegozi & ".CodiceNegozio) " _
                                                                                & " WHERE " & TBAttiLocazioneDati & ".IDDati=" & DBGallarex.fNum(iddati)

        DBGallarex.ExecQry(sql, rec, Nothing, Nothing)
        Return rec
    End Function

    ''' <summary>
    ''' Returns the header of one telematic contract: office, year, series, number, formatted dates
    ''' and fee, object and fee-type descriptions, municipality, province, address and negozio
    ''' description. The variation join here also requires the same Comune, whereas the search query
    ''' matches on Anno, Serie and Numero only.
    ''' </summary>
    Public Shared Function LocazioneTelematicaDettaglio(ByVal iddati As String) As DataTable
        Dim TBContrattiDati As String
        Dim TBTipiCanoni As String
        Dim TBComuni As String
        Dim TBVariazioniDati As String
        Dim TBOggetti As String
        Dim TBImport As String
        Dim TBContrattiNegozi As String
        Dim rec As New DataTable

        TBContrattiDati = "locazionicontrattitelematicidati"

        TBTipiCanoni = "locazionitipicanoni"
        TBComuni = "comuni"
        TBVariazioniDati = "locazionivariazionicontrattitelematicidati"

        TBOggetti = "locazionioggetti"
        TBImport = "locazioniimport"
        TBContrattiNegozi = "locazionicontrattitelematicinegozi"

        Dim sql As String

        sql = " SELECT " & TBContrattiDati & ".Ufficio, " & TBContrattiDati & ".Anno, " & TBContrattiDati & ".Serie, " & TBContrattiDati & ".Numero, " & DBGallarex.fDateR(TBContrattiDati & ".DataRegistrazione") & " AS FDataRegistrazione, " & DBGallarex.fDateR(TBContrattiDati & ".DataStipula") & " AS FDataStipula, " & TBOggetti & ".DescrizioneOggetto, " & DBGallarex.fImpR("Importocanone/100.00") & " AS ImpCanone, " & TBTipiCanoni & ".Descrizione, " & DBGallarex.fDateR(TBContrattiDati & ".DataInizio") & " AS FDataInizio, " & DBGallarex.fDateR(TBContrattiDati & ".DataFine") & " AS FDataFine, " & TBComuni & ".comune, " & TBComuni & ".provincia,"
        ' The address comes from the variation when that variation's import still exists,
        ' otherwise from the contract. It uses the same count test as the party residence fields.
        sql &= DBGallarex.IIf("(SELECT COUNT(*) FROM " & TBImport & " WHERE IDImport=" & TBVariazioniDati & ".fIDImport)>0", TBVariazioniDati & ".Indirizzo", TBContrattiDati & ".Indirizzo") & " AS Indirizzo," & TBContrattiNegozi & ".DescrizioneNegozio "
        ' Four opening parentheses close the first four joins. The last join, on the negozio
        ' table, closes nothing.
        sql &= " FROM (((( " _
                 & TBContrattiDati _
                 & "                 LEFT JOIN " & TBTipiCanoni & " ON " & TBContrattiDati & ".TipoCanone = " & TBTipiCanoni & ".CodiceCanone) " _
                 & "                  LEFT JOIN " & TBComuni & " ON " & TBContrattiDati & ".Comune = " & TBComuni & ".codice_catastale) " _
                 & "                  LEFT JOIN " & TBVariazioniDati & " ON (" & TBContrattiDati & ".Anno = " & TBVariazioniDati & ".Anno) " _
                                                & "                              AND (" & TBContrattiDati & ".Serie = " & TBVariazioniDati & ".Serie) " _
                                                & "                              AND (" & TBContrattiDati & ".Numero = " & TBVariazioniDati & ".Numero) " _
                                                & "                              AND (" & TBContrattiDati & ".Comune = " & TBVariazioniDati & ".Comune)) " _
                 & "                  LEFT JOIN " & TBOggetti & " ON " & TBContrattiDati & ".CodiceOggetto = " & TBOggetti & ".CodiceOggetto) " _
                 & "                  LEFT JOIN " & TBContrattiNegozi & " ON " & TBContrattiDati & ".CodiceNegozio=" & TBContrattiNegozi & ".CodiceNegozio "

        sql &= " WHERE " & TBContrattiDati & ".IDDati=" & DBGallarex.fNum(iddati)

        DBGallarex.ExecQry(sql, rec, Nothing, Nothing)
        Return rec
    End Function


#End Region

End Class
