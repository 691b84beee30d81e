' These methods gather cross-reference data for a declaration cleanup report. Each one builds a
' query, or delegates to a search helper, and runs it against its own connection: catasto,
' Gallarex or Docfa. Each returns the result as a DataTable, except the surface method, which
' returns formatted text. The methods share no state; they only use the common helper
' PreparaFiltroCF and the constant PERCENTUALE_SUPERFICIE_TASSARE, so they can be called in any
' order.
Imports Tares.Dichiarazioni

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Returns the ICI object rows for one declaration year, number and object code, each joined to
    ''' its declaration and the matching taxpayer record. dt starts as Nothing, so the result is
    ''' whatever ExecQry leaves in it.
    ''' </summary>
    Public Function Elaborazione2OggettiICIDettaglio(ByVal annoDich As String, ByVal numDich As String, ByVal codOgg As String) As DataTable
        Dim sSQL As String = ""
        Dim dt As DataTable = Nothing

        sSQL = "  SELECT eio.AnnoDichiarazione, eio.NumeroDichiarazione,eiac.CodiceFiscale,eiac.PartitaIVA,eiac.Cognome,eiac.Nome,eiac.RagioneSociale, eio.CodiceOggetto,eio.AbitazionePrincipale,eio.SezioneCatastale,eio.FoglioCatastale,eio.Mappale,eio.Subalterno,eio.DenominazioneVia,eio.NumeroCivico "
        sSQL += " FROM ((ENT_ICIOggetti eio "
        sSQL += "     INNER JOIN ENT_ICIDichiarazioni eid ON eio.AnnoDichiarazione=eid.AnnoDichiarazione "
        sSQL += "                                        AND eio.NumeroDichiarazione=eid.NumeroDichiarazione) "
        ' The taxpayer join matches on three keys, including CodiceContribuenteICI. Without that
        ' key, every registry row sharing the year and number would be duplicated onto each
        ' object.
        sSQL += "     INNER JOIN ENT_ICIAnagraficheContribuenti eiac ON eid.AnnoDichiarazione= eiac.AnnoDichiarazione "
        sSQL += "                                              AND eid.NumeroDichiarazione=eiac.NumeroDichiarazione "
        sSQL += "                                              AND eid.CodiceContribuenteICI=eiac.CodiceContribuenteICI) "
        ' fNum formats all three filters, and they are appended without quotes, so the columns are
        ' compared as numbers.
        sSQL += " WHERE eio.AnnoDichiarazione=" & Dichiarazioni.DB.fNum(annoDich)
        sSQL += "   AND eio.NumeroDichiarazione=" & Dichiarazioni.DB.fNum(numDich)
        sSQL += "   AND eio.CodiceOggetto=" & Dichiarazioni.DB.fNum(codOgg)


        Dichiarazioni.DBCatasto.ExecQry(sSQL, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Builds one select list per lease import type and hands all three, with the identifier list,
    ''' to Locazioni.Ricerca. Every other filter argument is left blank.
    ''' </summary>
    Public Function Elaborazione2OttieniLocazione(ByVal lstCFPIVAVerificare As List(Of String)) As DataTable
        Dim dt As DataTable
        Dim tLocazioniManuali As String
        Dim tLocazioniTelematiche As String = "locazionicontrattitelematicidati"
        tLocazioniManuali = "locazioniattimanualidati"

        ' The import type code is embedded inside quotes, so TipoFlusso comes back as text: a code
        ' of 2 yields '2'. DescFlusso adds a short label. Both telematic lists read IDDati from
        ' the same telematic table.
        Dim sCampiTelematici As String = " DISTINCT '" & Fn.cnInt(Locazioni.TipoImport.ContrattiTelematici).ToString() & "' AS TipoFlusso,'LT' AS DescFlusso," & tLocazioniTelematiche & ".IDDati "
        Dim sCampiTelematiciIdent As String = " DISTINCT '" & Fn.cnInt(Locazioni.TipoImport.ContrattiTelematiciConIdentificativi).ToString() & "' AS TipoFlusso,'LTI' AS DescFlusso," & tLocazioniTelematiche & ".IDDati  "
        Dim sCampiManuali As String = " DISTINCT '" & Fn.cnInt(Locazioni.TipoImport.AttiLocazioneManuali).ToString() & "' AS TipoFlusso,'AL' AS DescFlusso," & tLocazioniManuali & ".IDDati "

        dt = Locazioni.Ricerca(sCampiTelematici, sCampiTelematiciIdent, sCampiManuali, "", "", "", "", "", "", False, True, "", "", "", "", "", "", lstCFPIVAVerificare)

        Return dt

    End Function

    ''' <summary>
    ''' Returns the distinct deceased IDs where any listed identifier appears either as an heir or
    ''' as the deceased. The two halves of the UNION share the same join chain and differ only in
    ''' the filtered column.
    ''' </summary>
    Public Function Elaborazione2OttieniSuccessioni(ByVal lstCFPIVAVerificare As List(Of String)) As DataTable
        Dim sSQL As String
        Dim tComuni As String
        ' Unlike the other query methods, dt is created empty here before ExecQry runs.
        Dim dt As DataTable = New DataTable()
        Dim tDefunti As String
        Dim tDevoluzioni As String
        Dim tDiritti As String

        Dim tEredi As String = "successionieredi"
        tDevoluzioni = "successionidevoluzioni"
        Dim tImmobili As String = "successioniimmobili"
        tDefunti = "successionidefunti"
        tComuni = "comuni"
        Dim tTipoDatiCatastali As String = "successionitipodaticatastali"
        tDiritti = "successionidiritti"

        ' The inner joins keep only heirs that have a devolution, a property, a deceased record
        ' and a known municipality. The trailing LEFT JOINs filter nothing and add no selected
        ' column.
        sSQL = " SELECT DISTINCT " & tEredi & ".fiddefunto  FROM (((((" & _
               tEredi & " INNER JOIN " & tDevoluzioni & " ON (" & tEredi & ".ProgressivoErede = " & tDevoluzioni & ".ProgressivoErede)  AND (" & _
               tEredi & ".fIDDefunto = " & tDevoluzioni & ".fIDDefunto)  AND (" & _
               tEredi & ".fIDSuccessione = " & tDevoluzioni & ".fIDSuccessione))  INNER JOIN " & _
               tImmobili & " ON (" & tDevoluzioni & ".ProgressivoImmobile = " & tImmobili & ".ProgressivoImmobile)  AND (" & _
               tDevoluzioni & ".fIDDefunto = " & tImmobili & ".fIDDefunto)  AND (" & _
               tDevoluzioni & ".fIDSuccessione = " & tImmobili & ".fIDSuccessione))  INNER JOIN " & _
               tDefunti & " ON " & tDevoluzioni & ".fIDDefunto = " & tDefunti & ".IDDefunto)  INNER JOIN " & _
               tComuni & " ON " & tDevoluzioni & ".Comune = " & tComuni & ".codice_catastale)  LEFT JOIN " & _
               tTipoDatiCatastali & " ON " & tImmobili & ".fIDTipoDatiCatastali=" & tTipoDatiCatastali & ".IDTipoDatiCatastali)  LEFT JOIN " & _
               tDiritti & " ON " & tImmobili & ".fIDCodiceDirittoTrasferito=" & tDiritti & ".IDDiritto  WHERE " & _
               PreparaFiltroCF(lstCFPIVAVerificare, tEredi & ".CFErede", False)
        ' UNION removes duplicates across both halves, so a deceased matched both as heir and as
        ' deceased appears once.
        sSQL += " UNION "
        sSQL += " SELECT DISTINCT " & tEredi & ".fiddefunto    FROM (((((" & _
               tEredi & " INNER JOIN " & tDevoluzioni & " ON (" & tEredi & ".ProgressivoErede = " & tDevoluzioni & ".ProgressivoErede)  AND (" & _
               tEredi & ".fIDDefunto = " & tDevoluzioni & ".fIDDefunto)  AND (" & _
               tEredi & ".fIDSuccessione = " & tDevoluzioni & ".fIDSuccessione))  INNER JOIN " & _
               tImmobili & " ON (" & tDevoluzioni & ".ProgressivoImmobile = " & tImmobili & ".ProgressivoImmobile)  AND (" & _
               tDevoluzioni & ".fIDDefunto = " & tImmobili & ".fIDDefunto)  AND (" & _
               tDevoluzioni & ".fIDSuccessione = " & tImmobili & ".fIDSuccessione))  INNER JOIN " & _
               tDefunti & " ON " & tDevoluzioni & ".fIDDefunto = " & tDefunti & ".IDDefunto)  INNER JOIN " & _
               tComuni & " ON " & tDevoluzioni & ".Comune = " & tComuni & ".codice_catastale) LEFT JOIN " & _
               tTipoDatiCatastali & " ON " & tImmobili & ".fIDTipoDatiCatastali=" & tTipoDatiCatastali & ".IDTipoDatiCatastali)  LEFT JOIN " & _
               tDiritti & " ON " & tImmobili & ".fIDCodiceDirittoTrasferito=" & tDiritti & ".IDDiritto  WHERE " & _
               PreparaFiltroCF(lstCFPIVAVerificare, tDefunti & ".CFDefunto", False)

        Dichiarazioni.DBGallarex.ExecQry(sSQL, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Reads only the first row's Superficie value. A missing table, an empty table or a blank
    ''' value gives an empty string. Otherwise the result is the value divided by 100 and multiplied
    ''' by the percentage, then formatted with FormattaVirgola. For example, Superficie 120 with a
    ''' percentage of 80 gives 120/100*80 = 96 before formatting.
    ''' </summary>
    Public Function Elaborazione2ImmobiliSupArt15D1201(ByVal tblImmobiliDatiMetriciSister As DataTable) As String
        If tblImmobiliDatiMetriciSister Is Nothing OrElse tblImmobiliDatiMetriciSister.Rows.Count = 0 OrElse tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString().ToString().Trim() = "" Then
            Return ""
        End If
        Return CStr(Fn.FormattaVirgola(CStr(Fn.cnDbl(tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString()) / 100 * PERCENTUALE_SUPERFICIE_TASSARE)))
    End Function

    ''' <summary>
    ''' Finds Docfa filings whose IntestatariCF column matches the given identifiers. Each row
    ''' returns the cadastral parcel, the address, the holder's code and name, the variation
    ''' description and the filing details.
    ''' </summary>
    Public Function Elaborazione2DocfaRicercaIntestatario(ByVal cfpiva As List(Of String)) As DataTable
        Dim sSQL As String
        Dim dt As DataTable = Nothing
        Dim tDocfa As String
        Dim tTipoVariazione As String
        Dim tIntestati As String

        tDocfa = "DocfaIndicizzazione"
        tTipoVariazione = "TipoVariazione"
        tIntestati = "Intestati"

        ' Denominatore and Civico pass through ValoreSeNullo with an empty-string literal. Civico
        ' is then concatenated after Indirizzo with a space to form IndirizzoIncrocio.
        sSQL = "  SELECT DISTINCT " & tDocfa & ".Sezione, " & tDocfa & ".Foglio, " & tDocfa & ".Numero," & _
                Dichiarazioni.DBDocfa.ValoreSeNullo(tDocfa & ".Denominatore", "''") & ", " & tDocfa & ".Subalterno, " & _
                Dichiarazioni.DBDocfa.Concat(tDocfa & ".Indirizzo", "' '", Dichiarazioni.DBDocfa.ValoreSeNullo(tDocfa & ".Civico", "''", True)) & " AS IndirizzoIncrocio ," & _
                tIntestati & ".CodiceFiscale AS CFPIVA," & tIntestati & ".Denominazione," & _
                tTipoVariazione & ".DescrizioneVariazione, " & _
                tDocfa & ".Categoria," & tDocfa & ".SuperficieCatastale," & tDocfa & ".PeriodoRiferimento," & tDocfa & ".ProtocolloDOCFA "
        sSQL += " FROM ( " & tDocfa
        ' Both joins are LEFT, so a filing with no matching variation type or no holder rows is
        ' still returned, with empty holder columns.
        sSQL += "        LEFT JOIN " & tTipoVariazione & "  ON " & tDocfa & ".TipoOperazione = " & tTipoVariazione & ".CodiceVariazione) "
        sSQL += "        LEFT JOIN " & tIntestati & "       ON " & tDocfa & ".fIDImportIDDocfa = " & tIntestati & ".fIDImportIDDocfa "

        ' WHERE 1=1 lets the identifier filter be appended with a leading AND.
        sSQL += " WHERE 1=1 "
        ' The filter targets the Docfa table's IntestatariCF column, not Intestati.CodiceFiscale,
        ' and passes True where the other callers pass False.
        sSQL += "        AND " & PreparaFiltroCF(cfpiva, tDocfa & ".IntestatariCF", True)

        DBDocfa.ExecQry(sSQL, dt)

        Return dt

    End Function

End Class
