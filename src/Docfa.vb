' Keeps the queries and file actions for a database reached through Dichiarazioni.DBDocfa. It
' lists imported flows, deletes one flow with its dependent rows and archive folder, fills lookup
' lists, and runs filtered searches. Each query method builds a SQL string, seeds it with a base
' WHERE clause, adds an AND clause only for each non-blank filter, and hands it to ExecQry, whose
' table argument is returned afterwards. The caller's column list and ORDER BY text go into the
' SQL verbatim. Archived files sit under ProductConfiguration.Current.PathFile\Archivio\<import
' id>, where the viewing methods find a PDF, DAT or TIF and open it in a separate process.
Imports LicenseManager

Public Class Docfa
    ''' <summary>
    ''' Folder name joined straight onto a drive root by PathConverterPdf, so it carries no leading
    ''' backslash of its own.
    ''' </summary>
    Const PATH_CONVERTER_PDF As String = "PDFConverter"
    ' Read from the settings (Password.Docfa), not written into the program.
    Public Shared ReadOnly Property PasswordDB As String
        Get
            ' Each read goes back to ProductSettings.Current for the Docfa product entry, and
            ' nothing is stored in this class between reads.
            Return LicenseManager.ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Docfa).DatabasePassword
        End Get
    End Property

    ''' <summary>
    ''' No As clause, so the value is typed Object. Example: an entry assembly at
    ''' C:\Prog\App\app.exe gives directory C:\Prog\App, whose root is C:\, so the result is
    ''' C:\PDFConverter. MostraPDFDocfa writes this into its batch file's CD line.
    ''' </summary>
    Public Shared ReadOnly Property PathConverterPdf
        Get
            Return IO.Directory.GetDirectoryRoot(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)) & PATH_CONVERTER_PDF
        End Get
    End Property
    ''' <summary>
    ''' Returns one row per import, paired with its type description. The INNER JOIN drops any
    ''' import whose fIDTipoImport has no matching TipoImport row. Rows are ordered by extraction
    ''' date, oldest first.
    ''' </summary>
    Public Function OttieniRiepilogoFlussi() As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "  SELECT IDImport,PeriodoRiferimento,CodiceCatastale,DataEstrazione,NumeroUiuEstratte,NumeroUiuDatiMetrici,NumeroUiuSchedePlanimetriche,NumeroRecordFileDM,NumeroRecordFileSC,NumeroFileArchivioPL,DescrizioneTipoImport "
        Qry &= " FROM ImportDocfa "
        Qry &= "     INNER JOIN TipoImport ON ImportDocfa.fIDTipoImport=TipoImport.IDTipoImport "
        Qry &= " ORDER BY DataEstrazione"

        ' tbDati starts as Nothing, so the method returns whatever table ExecQry leaves in that
        ' argument.
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Reads the import's type first and lets it pick which tables are cleared: 0 covers
    ''' declarations, 2 covers FMD and 1 covers FTM. Any other type value falls through every
    ''' branch, and nothing is deleted. If idflusso matches no ImportDocfa row, Rows(0) throws
    ''' before any delete runs.
    ''' </summary>
    Public Sub EliminaFlusso(ByVal idflusso As String)
        Dim Qry As String
        Dim tbDati As DataTable
        tbDati = Nothing

        ' The id is passed through fNum before being concatenated, the same way as in every DELETE
        ' below.
        Dichiarazioni.DBDocfa.ExecQry("SELECT fIDTipoImport FROM ImportDocfa WHERE IDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso), tbDati)
        ' The string from ToString is compared with a number, so VB converts it numerically; a
        ' stored 0 therefore matches this branch.
        If tbDati.Rows(0)("fIDTipoImport").ToString = 0 Then 'Dichiarazioni
            Qry = "DELETE FROM Annotazioni WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM BeniComuniNonCensibili WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM DatiCensuari WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM DatiDichiarante WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM DatiGenerali WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM DatiMetrici WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM DocfaMessaggi WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            ' The header row goes in the middle of the sequence. The DELETEs after it match on the
            ' fIDImport value alone, so they still find their rows once the header is gone.
            Qry = "DELETE FROM ImportDocfa WHERE IDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM Intestati WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordB WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordC WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordH WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordI WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordL WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordM WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordN WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordO WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordP WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordQ WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM RecordR WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM Schede WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM UlterioriIndirizzi WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM UnitaImmobiliari WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM UnitaImmobiliariIdentificativiCatastali WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM UtilitaComuni WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            ' Has no WHERE clause, so every Sincronizzazione row is set to 0. DatiSincronizzati
            ' reads that table, so any deletion changes what it reports.
            Qry = "UPDATE Sincronizzazione SET Stato=0"
            Dichiarazioni.DBDocfa.ExecQry(Qry)

            ' The folder is named by the raw idflusso string and removed recursively, together
            ' with the PDF, DAT and Planimetrie files the viewer methods open. The Exists check
            ' lets a flow that has no archive folder be deleted without an exception.
            If System.IO.Directory.Exists(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & idflusso) Then
                System.IO.Directory.Delete(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & idflusso, True)
            End If

        ElseIf tbDati.Rows(0)("fIDTipoImport").ToString = 2 Then 'FMD
            ' FMD flows keep their data in the four FMD tables, and share DocfaMessaggi and the
            ' ImportDocfa header with the declaration branch.
            Qry = "DELETE FROM FMDDatiCensuari WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM FMDDatiMetrici WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM FMDImmobili WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM FMDSchede WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM DocfaMessaggi WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM ImportDocfa WHERE IDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "UPDATE Sincronizzazione SET Stato=0"
            Dichiarazioni.DBDocfa.ExecQry(Qry)

            If System.IO.Directory.Exists(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & idflusso) Then
                System.IO.Directory.Delete(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & idflusso, True)
            End If
        ElseIf tbDati.Rows(0)("fIDTipoImport").ToString = 1 Then 'FTM
            ' FTM flows use the three ImportCartelle tables; DocfaMessaggi is not cleared in this
            ' branch.
            Qry = "DELETE FROM ImportCartelleIdentificativi WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM ImportCartelleImmobili WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM ImportCartellePlanimetrie WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "DELETE FROM ImportDocfa WHERE IDImport=" & Dichiarazioni.DBDocfa.fNum(idflusso)
            Dichiarazioni.DBDocfa.ExecQry(Qry)
            Qry = "UPDATE Sincronizzazione SET Stato=0"
            Dichiarazioni.DBDocfa.ExecQry(Qry)

            If System.IO.Directory.Exists(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & idflusso) Then
                System.IO.Directory.Delete(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & idflusso, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Lookup of every variation type, sorted by description. SELECT * means the returned columns
    ''' follow the table layout.
    ''' </summary>
    Public Function OttieniTipiVariazione() As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "SELECT * FROM TipoVariazione ORDER BY DescrizioneVariazione"
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Lookup of presentation causes sorted by description, with every column of the table.
    ''' </summary>
    Public Function OttieniCausaliPresentazione() As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "SELECT * FROM CausaliPresentazione ORDER BY DescrizioneCausalePresentazione"
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Lookup of declaration types sorted by Descrizione, with every column of the table.
    ''' </summary>
    Public Function OttieniCausaliTipoDichiarazione() As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "SELECT * FROM TipoDichiarazione ORDER BY Descrizione"
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' A blank filter returns the period of every import. There is no DISTINCT, so a period shared
    ''' by several imports appears once for each of them.
    ''' </summary>
    Public Function OttieniPeriodiRiferimento(ByVal filtroTipoImport As String) As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "  SELECT  PeriodoRiferimento FROM ImportDocfa "
        Qry &= " WHERE 1=1 "
        If filtroTipoImport <> "" Then
            Qry &= " AND fIDTipoImport=" & Dichiarazioni.DBDocfa.fNum(filtroTipoImport)
        End If
        ' Sorts by year, compared as text, then by month, converted with CInt. Example: '10/2015'
        ' has '/' as its third character, so it sorts as year '2015', month 10. '3/2015' does not,
        ' so it reads year Mid(3,4)='2015' and month Mid(1,1)=3. The month-3 row therefore comes
        ' first.
        Qry &= " ORDER BY  IIF(MId(PeriodoRiferimento,3,1)='/',mid(PeriodoRiferimento,4,4),mid(PeriodoRiferimento,3,4))  ,  Cint(IIF(MId(PeriodoRiferimento,3,1)='/',mid(PeriodoRiferimento,1,2),mid(PeriodoRiferimento,1,1))) "

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Builds a category filter list. The first SELECT gives one row per full category code. The
    ''' second gives one row per first letter, labelled as a group. UNION removes repeated letters.
    ''' ORDER BY 1 sorts on CodCat, so a one-letter group code comes right before the longer codes
    ''' that start with it. Passed to FMDRicerca's category filter, a group code becomes the prefix
    ''' pattern 'X%' and so matches the whole group.
    ''' </summary>
    Public Function OttieniCategorie() As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "  SELECT DISTINCT IDCategoria AS CodCat, IDCategoria  & ' - ' & DescrizioneCategoria AS DescrizioneFiltroCat "
        Qry &= " FROM CategorieCatastali "
        Qry &= " UNION "
        Qry &= " SELECT DISTINCT Mid(IDCategoria,1,1)  AS CodCat ,Mid(IDCategoria,1,1)  & ' -  Categoria ' &  Mid(IDCategoria,1,1)   AS DescrizioneFiltroCat "
        Qry &= " FROM CategorieCatastali "
        Qry &= " ORDER BY 1"

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Declared without a return type, so callers get the DataTable back as Object.
    ''' </summary>
    Public Function FMDRicerca(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, _
                              ByVal filtroFMDPeriodo As String, ByVal filtroSezione As String, _
                              ByVal filtroFoglio As String, ByVal filtroNumero As String, _
                              ByVal filtroDenominatore As String, ByVal filtroSubalterno As String, _
                              ByVal filtroFMDSez As String, ByVal filtroFMDFoglio As String, _
                              ByVal filtroFMDNumero As String, ByVal filtroFMDInclusione As Int32, ByVal filtroProtocolloDocfa As String, _
                              ByVal filtroIndirizzo As String, ByVal filtroCategoria As String, _
                              ByVal escludiIncrocianoDocfa As Boolean, ByVal filtroProvenienza As Int32, ByVal filtroIDFMDImmobile As String)

        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        ' colonneElenco must name columns of the joined tables below, since it is pasted into the
        ' SELECT unchanged.
        Qry = "  SELECT " & colonneElenco
        ' Each property is matched to its census data on section, sheet, number and subunit, then
        ' to its cards, then to its import header. The parentheses group the joins from left to
        ' right. Every join is LEFT, so properties without census data are still listed.
        Qry &= " FROM ((FMDImmobili "
        Qry &= "        LEFT JOIN FMDDatiCensuari ON (FMDImmobili.FSez = FMDDatiCensuari.SezioneUrbana) "
        Qry &= "                                 AND (FMDImmobili.FFoglio = FMDDatiCensuari.Foglio) "
        Qry &= "                                 AND (FMDImmobili.FPart = FMDDatiCensuari.Numero) "
        Qry &= "                                 AND (FMDImmobili.FSub = FMDDatiCensuari.Subalterno))"
        Qry &= "        LEFT JOIN FMDSchede       ON (FMDDatiCensuari.fIDImportIDDocfa = FMDSchede.fIDImportIDDocfa) "
        Qry &= "                                 AND (FMDDatiCensuari.IdentificativoImmobile = FMDSchede.IdentificativoImmobile)) "
        Qry &= "        LEFT JOIN ImportDocfa ON FMDImmobili.fIDImport=ImportDocfa.IDImport "
        Qry &= " WHERE 1=1 "
        If filtroFMDPeriodo.Trim <> "" Then
            Qry &= " AND ImportDocfa.PeriodoRiferimento=" & Dichiarazioni.DBDocfa.fStr(filtroFMDPeriodo)
        End If
        ' Keeps only properties whose IncrociaDocfa is empty or NULL; both tests are needed
        ' because either can mean no cross-reference.
        If escludiIncrocianoDocfa Then
            Qry &= " AND (FMDImmobili.IncrociaDocfa='' OR FMDImmobili.IncrociaDocfa IS NULL)  "
        End If
        If filtroIndirizzo.Trim <> "" Then
            ' Matches against toponym and address joined by one space, and the space is added only
            ' when a toponym exists. Example: Toponimo 'VIA' and Indirizzo 'ROMA' give 'VIA ROMA',
            ' so the filter 'A ROM' matches.
            Qry &= " AND IIF(FMDDatiCensuari.Toponimo IS NULL OR FMDDatiCensuari.Toponimo='','',FMDDatiCensuari.Toponimo & ' ') & FMDDatiCensuari.Indirizzo LIKE " & Dichiarazioni.DBDocfa.fStr("%" & filtroIndirizzo & "%")
        End If
        If filtroCategoria.Trim <> "" Then
            ' A prefix match, so a one-letter group code from OttieniCategorie selects every
            ' category that starts with that letter.
            Qry &= " AND FMDDatiCensuari.Categoria LIKE " & Dichiarazioni.DBDocfa.fStr(filtroCategoria & "%")
        End If
        If filtroSezione.Trim <> "" Then
            Qry &= " AND FMDImmobili.FSez = " & Dichiarazioni.DBDocfa.fStr(filtroSezione)
        End If
        If filtroFoglio.Trim <> "" Then
            Qry &= " AND FMDImmobili.FFoglio = " & Dichiarazioni.DBDocfa.fStr(filtroFoglio)
        End If
        If filtroNumero.Trim <> "" Then
            Qry &= " AND FMDImmobili.FPart = " & Dichiarazioni.DBDocfa.fStr(filtroNumero)
        End If
        If filtroDenominatore.Trim <> "" Then
            ' Any non-blank denominator adds a condition that is never true, so the search returns
            ' no rows.
            Qry &= " AND 1=0 "
        End If
        If filtroSubalterno.Trim <> "" Then
            Qry &= " AND FMDImmobili.FSub = " & Dichiarazioni.DBDocfa.fStr(filtroSubalterno)
        End If
        If filtroFMDSez.Trim <> "" Then
            Qry &= " AND FMDImmobili.TSez = " & Dichiarazioni.DBDocfa.fStr(filtroFMDSez)
        End If
        If filtroFMDFoglio.Trim <> "" Then
            Qry &= " AND FMDImmobili.TFoglio = " & Dichiarazioni.DBDocfa.fStr(filtroFMDFoglio)
        End If
        If filtroFMDNumero.Trim <> "" Then
            Qry &= " AND FMDImmobili.TPart = " & Dichiarazioni.DBDocfa.fStr(filtroFMDNumero)
        End If
        If filtroProtocolloDocfa.Trim <> "" Then
            Qry &= " AND FMDDatiCensuari.fIDDocfa=" & Dichiarazioni.DBDocfa.fStr(filtroProtocolloDocfa)
        End If
        ' Value 1 adds a condition that is always true and value 2 one that is never true. Any
        ' other value adds nothing, which leaves the same rows as 1.
        Select Case filtroFMDInclusione
            Case 1  'Tutte le schede
                Qry &= " AND 1=1 "
            Case 2  'Inclusi in FOrnitura
                Qry &= " AND 1=0 "
        End Select

        ' Value 1 empties the result, and value 2 or any other value leaves it unrestricted.
        Select Case filtroProvenienza
            Case 1
                Qry &= " AND 1=0 "
            Case 2
                Qry &= " AND 1=1 "
        End Select

        ' This filter goes through fNum and is not qualified with a table name, unlike the text
        ' filters above, which use fStr.
        If filtroIDFMDImmobile.Trim <> "" Then
            Qry &= " AND IDFMDImmobile=" & Dichiarazioni.DBDocfa.fNum(filtroIDFMDImmobile)
        End If

        ' Without an ordering argument, no ORDER BY is added, so the row order is whatever the
        ' database returns.
        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function

    ''' <summary>
    ''' Searches the index table DocfaIndicizzazione, joined with the variation-type descriptions.
    ''' Filters are added the same way as in FMDRicerca.
    ''' </summary>
    Public Function Ricerca(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, _
                            ByVal FiltroIntestatarioCodiceFiscale As String, ByVal FiltroIntestatarioPartitaIVA As String, _
                            ByVal FiltroSezione As String, ByVal FiltroFoglio As String, _
                            ByVal FiltroNumero As String, ByVal FiltroDenominatore As String, _
                            ByVal FiltroSubalterno As String) As DataTable
        Dim tbDati As DataTable = Nothing
        Dim Qry As String

        Qry = "  SELECT " & colonneElenco
        Qry &= " FROM DocfaIndicizzazione "
        Qry &= "        LEFT JOIN TipoVariazione  ON DocfaIndicizzazione.TipoOperazione = TipoVariazione.CodiceVariazione "
        Qry &= " WHERE 1=1 "
        If FiltroIntestatarioCodiceFiscale.Trim <> "" Then
            ' Both the fiscal-code filter and the VAT-number filter search IntestatariCF by
            ' substring. When both are given, a row must contain both strings.
            Qry &= " AND DocfaIndicizzazione.IntestatariCF LIKE " & Dichiarazioni.DBDocfa.fStr("%" & FiltroIntestatarioCodiceFiscale & "%")
        End If
        If FiltroIntestatarioPartitaIVA.Trim <> "" Then
            Qry &= " AND DocfaIndicizzazione.IntestatariCF LIKE " & Dichiarazioni.DBDocfa.fStr("%" & FiltroIntestatarioPartitaIVA & "%")
        End If
        If FiltroSezione.Trim <> "" Then
            Qry &= " AND DocfaIndicizzazione.Sezione = " & Dichiarazioni.DBDocfa.fStr(FiltroSezione)
        End If
        If FiltroFoglio.Trim <> "" Then
            Qry &= " AND DocfaIndicizzazione.Foglio = " & Dichiarazioni.DBDocfa.fStr(FiltroFoglio)
        End If
        If FiltroNumero.Trim <> "" Then
            Qry &= " AND DocfaIndicizzazione.Numero = " & Dichiarazioni.DBDocfa.fStr(FiltroNumero)
        End If
        If FiltroDenominatore.Trim <> "" Then
            ' The denominator goes through fNum, while the other parcel fields are compared as
            ' text through fStr.
            Qry &= " AND DocfaIndicizzazione.Denominatore = " & Dichiarazioni.DBDocfa.fNum(FiltroDenominatore)
        End If
        If FiltroSubalterno.Trim <> "" Then
            Qry &= " AND DocfaIndicizzazione.Subalterno = " & Dichiarazioni.DBDocfa.fStr(FiltroSubalterno)
        End If
        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function

    'Mostra un Pdf da un elemento selezionato dalla tabella FMDImmobili
    Public Sub MostraPDFDocfaFMD(ByVal IDFMDImmobile As String)
        Dim NomeFile As String
        Dim Qry As String
        Dim tbDati As DataTable = Nothing

        '==============================================================================================================================================
        'Controllo dati cercati
        '==============================================================================================================================================
        Qry = "SELECT DISTINCT fIDImport,fIDDocfa FROM FMDImmobili WHERE IDFMDImmobile=" & Dichiarazioni.DBDocfa.fNum(IDFMDImmobile)

        ' IDFMDImmobile identifies a single property, and the DISTINCT pair gives its import and
        ' Docfa protocol. The PDF file name is built from these two values.
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        ' Uses only the first row, and throws if the id matches nothing. Example: import 12 with
        ' protocol P1 gives <PathFile>\Archivio\12\P1.PDF.
        NomeFile = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & tbDati.Rows(0)("fIDImport").ToString & "\" & tbDati.Rows(0)("fIDDocfa").ToString & ".PDF"

        '==============================================================================================================================================
        'Esecuzione comando di apertura file (SE ESISTE LO MOSTRO ALTRIMENTI MESSAGGIO DI ERRORE)
        '==============================================================================================================================================
        If System.IO.File.Exists(NomeFile) Then
            ' Only the file path is set, so the file is opened by the program associated with PDF
            ' files through the shell.
            Dim proc As System.Diagnostics.Process = New System.Diagnostics.Process()
            proc.StartInfo.FileName = NomeFile
            proc.Start()
        Else
            Dim strmsg As String = ""

            ' The string is built from the first query's row before ExecQry reuses tbDati for the
            ' messages, so the values are read before the table is replaced.
            Qry = " SELECT * FROM DocfaMessaggi WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(tbDati.Rows(0)("fIDImport").ToString) & " AND fIDDocfa=" & Dichiarazioni.DBDocfa.fStr(tbDati.Rows(0)("fIDDocfa").ToString)
            Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

            For Each row As DataRow In tbDati.Rows
                strmsg &= vbCrLf & "- " & row("Messaggio").ToString
            Next row

            ' Each stored message for that import and protocol is added on its own '- ' line after
            ' the main text. The caller gets a single exception that explains why the PDF is
            ' missing.
            Throw New Exception("File DOCFA non presente nella fornitura" & strmsg)
        End If
    End Sub
    ''' <summary>
    ''' Produces a PDF from the archived DAT file. It copies the DAT into a Temp folder next to the
    ''' executable and writes a batch file that runs the converter and then opens the result. It
    ''' returns as soon as the batch has started, without waiting for the conversion.
    ''' </summary>
    Public Sub MostraPDFDocfa(ByVal IDImport As String, ByVal ProtocolloDocfa As String)
        Dim NomeFile As String
        Dim FileBat As String
        Dim FileTemp As String
        Dim FilePdfTemp As String
        Dim fs As System.IO.StreamWriter


        ''==============================================================================================================================================
        'Controllo dati cercati
        '==============================================================================================================================================

        NomeFile = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\" & ProtocolloDocfa & ".DAT"
        ' The working copy, the expected PDF and the batch file all sit in <exe folder>\Temp. The
        ' DAT and PDF are named after the protocol, so the converter writes next to its input.
        FileTemp = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Temp\" & ProtocolloDocfa & ".DAT"
        FilePdfTemp = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Temp\" & ProtocolloDocfa & ".PDF"
        ' The batch name comes from the current date and time formatted as digits.
        FileBat = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Temp\" & String.Format("{0:ddMMyyyyhhmmss}", System.DateTime.Now) & ".bat"

        ' A missing source file stops the method before the Temp folder or any file is touched.
        If Not System.IO.File.Exists(NomeFile) Then
            Throw New System.Exception("Impossibile trovare il file " & NomeFile & " per cui generare il DOCFA")
        End If

        If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Temp") Then
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Temp")
        End If

        ' Overwrites any earlier copy with the same protocol, so the converter always reads the
        ' current archive contents.
        System.IO.File.Copy(NomeFile, FileTemp, True)

        fs = New System.IO.StreamWriter(FileBat)
        ' The batch runs its lines in order. It changes to the converter folder, runs DocfaPDF.exe
        ' on the copied DAT, and then gives the quoted PDF path as a command, which makes cmd open
        ' the file with its associated program.
        fs.WriteLine("CD " & PathConverterPdf)
        fs.WriteLine("DocfaPDF.exe """ & FileTemp & """")
        fs.WriteLine("""" & FilePdfTemp & """")
        fs.Close()
        Try
            ' A PDF left from an earlier run is removed first, so the batch's last line opens only
            ' fresh output. If the old file is still open in a viewer, the delete fails and is
            ' reported as 'File PDF in uso'.
            If System.IO.File.Exists(FilePdfTemp) Then System.IO.File.Delete(FilePdfTemp)
        Catch gen_ex As Exception
            Throw New System.Exception("File PDF in uso")
        End Try

        Dim proc As System.Diagnostics.Process = New System.Diagnostics.Process()
        proc.StartInfo.FileName = FileBat
        ' Hides the batch console, while the converter and the PDF viewer it starts still show
        ' normally.
        proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        proc.Start()
    End Sub
    ''' <summary>
    ''' The card number is padded to three digits in the file name. Example: IDImport 12, file 'PLN'
    ''' and card '7' give &lt;PathFile&gt;\Archivio\12\Planimetrie\PLN.007.tif.
    ''' </summary>
    Public Sub MostraPlanimetria(ByVal IDImport As String, ByVal nomeFilePlanimetrico As String, ByVal numScheda As String)
        Dim PercorsoPlanimetria As String

        PercorsoPlanimetria = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\Planimetrie\" & nomeFilePlanimetrico & "." & numScheda.PadLeft(3, CChar("0")) & ".tif"

        If Not IO.File.Exists(PercorsoPlanimetria) Then
            Throw New System.Exception("File planimetrico " & PercorsoPlanimetria & " non trovato")
        End If

        ' The check keeps OS versions up to 5.0 on the plain shell open. Later versions pass the
        ' path to the shimgvw.dll full-screen viewer through rundll32.
        Dim os As OperatingSystem = Environment.OSVersion

        ' Open image file in native viewer

        If os.Version.Major < 5 Or (os.Version.Major = 5 And os.Version.Minor = 0) Then
            Process.Start(PercorsoPlanimetria)
        Else
            Dim viewer As New Process
            viewer.StartInfo.FileName = "rundll32.exe"
            viewer.StartInfo.Arguments = _
                IO.Path.Combine(Environment.SystemDirectory, "shimgvw.dll")
            viewer.StartInfo.Arguments &= ",ImageView_Fullscreen"
            viewer.StartInfo.Arguments &= " " & PercorsoPlanimetria
            ' rundll32.exe is started directly with arguments, not by file association, so the
            ' shell is turned off here; Verb only takes effect when the shell is used.
            viewer.StartInfo.UseShellExecute = False
            viewer.StartInfo.Verb = "open"
            viewer.Start()
        End If
    End Sub
    ''' <summary>
    ''' Qry starts empty because the loop appends to it. The loop runs once, with i = 1, so RecordH
    ''' is joined on its columns ending in '1', and the i &lt;&gt; 1 branch adds no UNION. Units are
    ''' matched to census data on the four parcel fields plus the same import-and-protocol key.
    ''' </summary>
    Public Function RicercaUnitaImmobiliari(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, ByVal filtroIDImportIDDocfa As String) As DataTable
        Dim Qry As String = ""
        Dim tbDati As DataTable = Nothing

        For i As Integer = 1 To 1
            Qry &= " SELECT " & colonneElenco
            Qry &= " FROM ((UnitaImmobiliari"
            Qry &= "        LEFT JOIN DatiCensuari ON (UnitaImmobiliari.Subalterno = DatiCensuari.Subalterno) "
            Qry &= "                                    AND (UnitaImmobiliari.Numero = DatiCensuari.Numero) "
            Qry &= "                                    AND (UnitaImmobiliari.Foglio = DatiCensuari.Foglio) "
            Qry &= "                                    AND (UnitaImmobiliari.Sezione = DatiCensuari.SezioneUrbana) "
            Qry &= "                                    AND (UnitaImmobiliari.fIDImportIDDocfa = DatiCensuari.fIDImportIDDocfa))"
            ' Turns the unit's TipoOperazione code into its variation description; the LEFT JOIN
            ' keeps units whose code has no match.
            Qry &= "        LEFT JOIN TipoVariazione ON TipoVariazione.CodiceVariazione = UnitaImmobiliari.TipoOperazione) "
            Qry &= "        LEFT JOIN RecordH ON (UnitaImmobiliari.Subalterno = RecordH.UIUSubalterno" & i.ToString & ") "
            Qry &= "                                    AND (UnitaImmobiliari.Numero = RecordH.UIUNumero" & i.ToString & ") "
            Qry &= "                                    AND (UnitaImmobiliari.Foglio = RecordH.UIUFoglio" & i.ToString & ") "
            Qry &= "                                    AND (UnitaImmobiliari.Sezione = RecordH.UIUSezione" & i.ToString & ")"
            Qry &= "                                    AND (UnitaImmobiliari.fIDImportIDDocfa = RecordH.fIDImportIDDocfa)"
            Qry &= " WHERE 1=1 "

            If filtroIDImportIDDocfa.Trim <> "" Then
                Qry &= " AND UnitaImmobiliari.fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(filtroIDImportIDDocfa)
            End If

            If i <> 1 Then
                Qry &= " UNION  "
            End If
        Next

        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Lists the metric data of one import-and-protocol key. Each polygon is paired with its room
    ''' description and with the census data of the same property within the same key.
    ''' </summary>
    Public Function RicercaAmbienti(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, ByVal filtroIDImportIDDocfa As String) As DataTable
        Dim Qry As String
        Dim tbDati As DataTable = Nothing

        Qry = "  SELECT " & colonneElenco
        Qry &= " FROM (DatiMetrici "
        Qry &= "        LEFT JOIN Ambienti ON DatiMetrici.PoligonoAmbiente = Ambienti.ValoriAmbienti) "
        Qry &= "        LEFT JOIN DatiCensuari ON DatiMetrici.IdentificativoImmobile = DatiCensuari.IdentificativoImmobile AND  DatiMetrici.fIDImportIDDocfa = DatiCensuari.fIDImportIDDocfa"
        Qry &= " WHERE 1=1 "
        If filtroIDImportIDDocfa.Trim <> "" Then
            Qry &= " AND DatiMetrici.fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(filtroIDImportIDDocfa)
        End If
        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' The seed condition replaces the usual always-true test. Annotations that are empty or only
    ''' spaces never show, and NULL values fail the &lt;&gt; test as well.
    ''' </summary>
    Public Function RicercaAnnotazioni(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, ByVal filtroIDImportIDDocfa As String) As DataTable
        Dim Qry As String
        Dim tbDati As DataTable = Nothing

        Qry = "  SELECT " & colonneElenco
        Qry &= " FROM Annotazioni "
        Qry &= " WHERE Trim(Annotazioni)<>'' "
        If filtroIDImportIDDocfa.Trim <> "" Then
            Qry &= " AND fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(filtroIDImportIDDocfa)
        End If
        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Lists the cards of a declaration with their census data, matched on the property identifier
    ''' within the same import-and-protocol key; cards without census data are kept.
    ''' </summary>
    Public Function RicercaPlanimetrie(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, ByVal filtroIDImportIDDocfa As String) As DataTable
        Dim Qry As String
        Dim tbDati As DataTable = Nothing

        Qry = "  SELECT " & colonneElenco
        Qry &= " FROM Schede "
        Qry &= "            LEFT JOIN DatiCensuari ON (Schede.IdentificativoImmobile = DatiCensuari.IdentificativoImmobile) "
        Qry &= "                                        AND (Schede.fIDImportIDDocfa = DatiCensuari.fIDImportIDDocfa) "
        Qry &= " WHERE 1=1 "
        If filtroIDImportIDDocfa.Trim <> "" Then
            Qry &= " AND Schede.fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(filtroIDImportIDDocfa)
        End If
        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    Public Function FMDRicercaPlanimetrie(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, ByVal filtroIDFMDImmobile As String) As DataTable
        Dim Qry As String
        Dim tbDati As DataTable = Nothing

        ''Per mostrare le planimetrie di fornitura filtro su FMD, perchè quelle della proposta non hanno senso, in quanto verrebbero anche planimetrie di stati legittimi.
        Qry = "  SELECT " & colonneElenco
        ' The INNER JOIN keeps only properties that have cards, and it pairs a property with every
        ' card of the same import-and-protocol key. The cards are then matched to census data on
        ' the property identifier.
        Qry &= " FROM  (FMDImmobili"
        Qry &= "            INNER JOIN FMDSchede ON FMDImmobili.fIDImportIDDocfa=FMDSchede.fIDImportIDDocfa )"
        Qry &= "            LEFT JOIN FMDDatiCensuari ON (FMDSchede.IdentificativoImmobile = FMDDatiCensuari.IdentificativoImmobile) "
        Qry &= "                                        AND (FMDSchede.fIDImportIDDocfa = FMDDatiCensuari.fIDImportIDDocfa) "
        Qry &= " WHERE 1=1 "
        If filtroIDFMDImmobile.Trim <> "" Then
            Qry &= " AND FMDImmobili.IDFMDImmobile=" & Dichiarazioni.DBDocfa.fNum(filtroIDFMDImmobile)
        End If
        If colonneOrdinamento.Trim <> "" Then
            Qry &= " ORDER BY " & colonneOrdinamento
        End If

        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function
    ''' <summary>
    ''' Returns the general data of a declaration with the declarant and the presentation-cause
    ''' description. It takes no ordering argument, so rows come back in database order.
    ''' </summary>
    Public Function RicercaDatiGenerali(ByVal colonneElenco As String, ByVal filtroIDImportIDDocfa As String) As DataTable
        Dim Qry As String
        Dim tbDati As DataTable = Nothing

        Qry = "  SELECT " & colonneElenco
        Qry &= " FROM (DatiGenerali "
        Qry &= "      LEFT JOIN DatiDichiarante ON DatiGenerali.fIDImportIDDocfa=DatiDichiarante.fIDImportIDDocfa) "
        Qry &= "      LEFT JOIN CausaliPresentazione ON DatiGenerali.CausalePresentazione=CausaliPresentazione.CodiceCausalePresentazione "
        Qry &= " WHERE 1=1 "
        If filtroIDImportIDDocfa.Trim <> "" Then
            Qry &= " AND DatiGenerali.fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(filtroIDImportIDDocfa)
        End If
        Dichiarazioni.DBDocfa.ExecQry(Qry, tbDati)

        Return tbDati
    End Function

    ''' <summary>
    ''' Reads the first column of the first Sincronizzazione row and returns True only if its text
    ''' is exactly "1". If the table has no rows, Rows(0) throws. EliminaFlusso sets Stato to 0 on
    ''' every row, so if Stato is that first column, this returns False after any flow is deleted.
    ''' </summary>
    Public Shared Function DatiSincronizzati() As Boolean
        Dim Qry As String
        Dim rawDati As New DataTable

        Qry = "SELECT * FROM sincronizzazione"

        Dichiarazioni.DBDocfa.ExecQry(Qry, rawDati)
        Return rawDati.Rows(0)(0).ToString = "1"

    End Function
End Class
