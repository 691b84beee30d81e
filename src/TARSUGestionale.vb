''' <summary>
''' Loads three delimited text files (the denunce, oggetti and anagrafiche files) into the ENT_TARSU
''' tables, and runs search queries over those tables. Each instance builds the three field layouts
''' when it is constructed. ImportaDati opens one connection and a log file, then calls
''' ImportaTracciato once per file; ImportaTracciato empties the target table, inserts one row per
''' input line, logs lines that fail and raises MessaggioImport for progress. AnnullaImport sets a
''' flag that is checked after each line. The shared methods build SQL text with the DB formatting
''' helpers and record or compare row counts of other product databases in the Sincronizzazione
''' table.
''' </summary>
Public Class TARSUGestionale
#Region "Tracciato Formato TARSU per import"

    ''' <summary>
    ''' Splits every input line in ImportaTracciato. It is Shared, so changing it affects imports on
    ''' all instances.
    ''' </summary>
    Public Shared TracciatoSeparatore As String = ";"


    'TRACCIATO TARSU FILE OGGETTI
    Private Tracciato_TARSU_OGGETTI As List(Of TARSUInfoField) = New List(Of TARSUInfoField)
    ''' <summary>
    ''' ImportaTracciato issues DELETE and INSERT against this name. The search queries spell the
    ''' same table name literally, so renaming it means changing both places.
    ''' </summary>
    Private Const Tracciato_TARSU_OGGETTI_NOME_TABELLA As String = "ENT_TARSUOggetti"
    'TRACCIATO TARSU FILE DENUNCIE
    Private Tracciato_TARSU_DENUNCE As List(Of TARSUInfoField) = New List(Of TARSUInfoField)
    Private Const Tracciato_TARSU_DENUNCE_NOME_TABELLA As String = "ENT_TARSUDenunce"
    'TRACCIATO TARSU FILE ANAGRAFICHE_CONTRIBUENTI
    Private Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI As List(Of TARSUInfoField) = New List(Of TARSUInfoField)
    Private Const Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI_NOME_TABELLA As String = "ENT_TARSUAnagraficheContribuenti"

#End Region

    ''' <summary>
    ''' Rebuilds all three layouts from scratch on each call. List order sets the column order of
    ''' each INSERT, and the third constructor argument counts up from 0 along each list. Each Nome
    ''' is written verbatim as an INSERT column name, so it must match a column of the target table.
    ''' Only CodiceFiscale and PartitaIVA pass False as the last argument.
    ''' </summary>
    Public Sub InizializzaTracciato()
        Tracciato_TARSU_OGGETTI = New List(Of TARSUInfoField)
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("AnnoDichiarazione", TARSUInfoField.Tipo.Numerico, 0, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("NumeroDichiarazione", TARSUInfoField.Tipo.Numerico, 1, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("DataDichiarazione", TARSUInfoField.Tipo.Data, 2, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("CodiceContribuente", TARSUInfoField.Tipo.Numerico, 3, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("CodiceOggetto", TARSUInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("DescrizioneVia", TARSUInfoField.Tipo.Alfanumerico, 5, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("NumeroCivico", TARSUInfoField.Tipo.Numerico, 6, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("Esponente", TARSUInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("PartitaCatastale", TARSUInfoField.Tipo.Alfanumerico, 8, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("SezioneCatastale", TARSUInfoField.Tipo.Alfanumerico, 9, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("FoglioCatastale", TARSUInfoField.Tipo.Alfanumerico, 10, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("NumeroMappaleCatastale", TARSUInfoField.Tipo.Alfanumerico, 11, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("SubalternoCatastale", TARSUInfoField.Tipo.Alfanumerico, 12, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("CodiceCategoriaCatastale", TARSUInfoField.Tipo.Alfanumerico, 13, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("ClasseCatastale", TARSUInfoField.Tipo.Alfanumerico, 14, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("NumProtocolloADT", TARSUInfoField.Tipo.Alfanumerico, 15, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("AnnoProtocolloADT", TARSUInfoField.Tipo.Numerico, 16, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("RenditaCatastale", TARSUInfoField.Tipo.Numerico, 17, 0, True))
        Tracciato_TARSU_OGGETTI.Add(New TARSUInfoField("SuperficeCatastale", TARSUInfoField.Tipo.Numerico, 18, 0, True))

        Tracciato_TARSU_DENUNCE = New List(Of TARSUInfoField)
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("AnnoDenuncia", TARSUInfoField.Tipo.Numerico, 0, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("NumeroDenuncia", TARSUInfoField.Tipo.Numerico, 1, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("CodiceContribuenteTARSU", TARSUInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("DataDenuncia", TARSUInfoField.Tipo.Data, 3, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("DataVariazioneDenuncia", TARSUInfoField.Tipo.Data, 4, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("DataFineDenuncia", TARSUInfoField.Tipo.Data, 5, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("DescrizioneVecchiaVariazioneCessazione", TARSUInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("CodiceOggetto", TARSUInfoField.Tipo.Numerico, 7, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("SuperficieDichiarata", TARSUInfoField.Tipo.NumericoIIIIIIIDD, 8, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("SuperficieAccertata", TARSUInfoField.Tipo.NumericoIIIIIIIDD, 9, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("AttivitaEconomica", TARSUInfoField.Tipo.Alfanumerico, 10, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("DescrizioneAttivita", TARSUInfoField.Tipo.Alfanumerico, 11, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("NumeroOccupanti", TARSUInfoField.Tipo.Numerico, 12, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("TipoEsenzioneRiduzione", TARSUInfoField.Tipo.Alfanumerico, 13, 0, True))
        Tracciato_TARSU_DENUNCE.Add(New TARSUInfoField("DescrizioneEsenzioneRiduzione", TARSUInfoField.Tipo.Alfanumerico, 14, 0, True))

        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI = New List(Of TARSUInfoField)
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("CodiceContribuente", TARSUInfoField.Tipo.Numerico, 0, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("Cognome", TARSUInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("Nome", TARSUInfoField.Tipo.Alfanumerico, 2, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("RagioneSociale", TARSUInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("Sesso", TARSUInfoField.Tipo.Alfanumerico, 4, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("CodiceFiscale", TARSUInfoField.Tipo.Alfanumerico, 5, 0, False))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("PartitaIVA", TARSUInfoField.Tipo.Alfanumerico, 6, 0, False))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("DataNascita", TARSUInfoField.Tipo.Data, 7, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("ComuneISTATNascita", TARSUInfoField.Tipo.Numerico, 8, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("DescrizioneVia", TARSUInfoField.Tipo.Alfanumerico, 9, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("NumeroCivico", TARSUInfoField.Tipo.Numerico, 10, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("Esponente", TARSUInfoField.Tipo.Alfanumerico, 11, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("ComuneIstat", TARSUInfoField.Tipo.Numerico, 12, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("CAP", TARSUInfoField.Tipo.Alfanumerico, 13, 0, True))
        Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI.Add(New TARSUInfoField("Provincia", TARSUInfoField.Tipo.Alfanumerico, 14, 0, True))

    End Sub

    ''' <summary>
    ''' Builds the layouts here so ImportaDati can be called straight after construction.
    ''' </summary>
    Sub New()
        InizializzaTracciato()
    End Sub

    ''' <summary>
    ''' Cancellation flag. AnnullaImport sets it to True, ImportaDati resets it to False, and
    ''' ImportaTracciato checks it after every line.
    ''' </summary>
    Dim mImportAnnullato

    Public ReadOnly Property ImportAnnullato() As Boolean
        Get
            Return mImportAnnullato
        End Get
    End Property

    ''' <summary>
    ''' Counts failed lines across all three files of one ImportaDati run, and is passed in every
    ''' progress event.
    ''' </summary>
    Dim mImportNumeroErrori As Integer

    Public Property ImportNumeroErrori() As Integer
        Get
            Return mImportNumeroErrori
        End Get
        Set(ByVal value As Integer)
            mImportNumeroErrori = value
        End Set
    End Property

    ''' <summary>
    ''' Only sets the flag. The running import sees it after finishing the current line, so that
    ''' line is still inserted or logged first.
    ''' </summary>
    Public Sub AnnullaImport()
        mImportAnnullato = True
    End Sub


    ''' <summary>
    ''' Runs the whole import. Each of the three files replaces the full content of its table, and
    ''' failed lines are written to fileLog.
    ''' </summary>
    Public Sub ImportaDati(ByVal fileLog As String, ByVal pathTabDenunce As String, ByVal pathTabOggetti As String, ByVal pathTabellaContribuenti As String)

        ' Resets the state here so a new run does not inherit a cancellation or an error count
        ' from the previous one.
        mImportAnnullato = False
        mImportNumeroErrori = 0

        ' One connection is shared by all three files and is closed on every exit path below.
        Dim dbTarsu As Data.Common.DbConnection = Dichiarazioni.DB.OttieniConnesione
        Dim lw As System.IO.StreamWriter = Nothing
        ' The log is opened after the connection, so if the writer cannot be created, the
        ' connection is closed before the original exception is rethrown.
        Try
            lw = New System.IO.StreamWriter(fileLog)
        Catch
            dbTarsu.Close()
            Throw
        End Try
        ' Files run in the order denunce, oggetti, anagrafiche. An exception from one of them,
        ' including a cancellation, skips the remaining files, and tables already processed keep
        ' their new content.
        Try
            'Importo il file denunce
            Call ImportaTracciato(pathTabDenunce, Tracciato_TARSU_DENUNCE, Tracciato_TARSU_DENUNCE_NOME_TABELLA, dbTarsu, lw)

            'Importo il file oggetti
            Call ImportaTracciato(pathTabOggetti, Tracciato_TARSU_OGGETTI, Tracciato_TARSU_OGGETTI_NOME_TABELLA, dbTarsu, lw)

            'Importo il file anagrafiche
            Call ImportaTracciato(pathTabellaContribuenti, Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI, Tracciato_TARSU_ANAGRAFICHE_CONTRIBUENTI_NOME_TABELLA, dbTarsu, lw)

            dbTarsu.Close()
            lw.Close()

        Catch ex As Exception
            ' On failure both resources are closed before the exception reaches the caller.
            dbTarsu.Close()
            lw.Close()
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Replaces the content of nomeTabella with one row per line of path, using tracciato to pick
    ''' and format each value. A line that fails is logged to logErrore and counted, and the loop
    ''' moves on to the next line.
    ''' </summary>
    Public Sub ImportaTracciato(ByVal path As String, ByVal tracciato As List(Of TARSUInfoField), ByVal nomeTabella As String, ByVal conn As Data.Common.DbConnection, ByVal logErrore As System.IO.StreamWriter)
        ' The first message reports 0 of 100 because the real line count is not known yet.
        RaiseEvent MessaggioImport("Inizializzazione import in corso", 0, 100, ImportNumeroErrori)

        Dim qry As String = String.Empty

        ' The line count only serves as the total in progress messages. The table is emptied
        ' before the file is opened, so if the reader cannot be created, the table is left empty
        ' and that exception is not wrapped by the handler below.
        Dim numeroRighe As Integer = Fn.FileOttieniNumeroRighe(path)

        'B) ELIMINAZIONE DI TUTTI I DATI 
        Dichiarazioni.DB.ExecQry("DELETE FROM " & nomeTabella, conn, Nothing)

        'C)IMPORT DATI

        Dim sr As New System.IO.StreamReader(path)
        Try
            Dim numeroRiga As Integer = 0
            While Not sr.EndOfStream

                ' Line numbers are 1-based and are counted before the read, so the number in the
                ' log matches the line in the file.
                numeroRiga = numeroRiga + 1
                ' The per-line handler keeps one bad line from stopping the file. Only the
                ' cancellation check below can end the loop early.
                Try
                    Dim riga As String = sr.ReadLine()
                    Dim strCampi As String = ""
                    Dim strValori As String = ""
                    ' Example: for the denunce layout, strCampi grows as
                    ' ",AnnoDenuncia,NumeroDenuncia,..." and strValori collects each value as
                    ' formatted by OttieniValorePosizionaleDB, so any quoting comes from that
                    ' method.
                    For Each campoInfo As TARSUInfoField In tracciato
                        strCampi = strCampi & "," & campoInfo.Nome
                        strValori = strValori & "," & campoInfo.OttieniValorePosizionaleDB(riga, False, TracciatoSeparatore)
                    Next

                    ' Drops the leading comma left by the loop. With an empty layout, Substring(1)
                    ' on "" throws, and every line would be logged as an error.
                    strCampi = strCampi.Substring(1)
                    strValori = strValori.Substring(1)
                    ' Gives, for example, "INSERT INTO ENT_TARSUDenunce
                    ' (AnnoDenuncia,NumeroDenuncia,...) VALUES (...)", one statement per line.
                    qry = "INSERT INTO " & nomeTabella & " (" & strCampi & ") VALUES (" & strValori & ")"
                    Call Dichiarazioni.DB.ExecQry(qry, conn, Nothing)

                    ' Progress is raised only for lines that were inserted.
                    RaiseEvent MessaggioImport("Import in corso riga " & numeroRiga.ToString & " di " & numeroRighe, numeroRiga, numeroRighe, ImportNumeroErrori)

                Catch ex As Exception
                    ' Log format is path|line|message|query, with CRLF replaced by spaces so each
                    ' failure takes one log line. qry keeps its value across lines: if a line
                    ' fails before its query is built, the previous line's query is logged, or an
                    ' empty string for the first line.
                    logErrore.WriteLine(path & "|" & numeroRiga & "|" & ex.Message.Replace(vbCrLf, " ") & "|" & qry.Replace(vbCrLf, " "))
                    mImportNumeroErrori += 1
                End Try


                ' Checked outside the per-line handler so the cancellation is not logged as a line
                ' error. The outer handler wraps it, and the caller sees "Errore nell'import del
                ' file:Procedura d'import annullata".
                If Me.ImportAnnullato Then Throw New Exception("Procedura d'import annullata")

            End While

            sr.Close()

        Catch ex As Exception
            sr.Close()
            ' Only the message text of the inner exception is kept in the new exception.
            Throw New Exception("Errore nell'import del file:" & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Raised from ImportaTracciato with a message, the current and maximum progress values, and
    ''' the running error count.
    ''' </summary>
    Public Event MessaggioImport As MessaggioImportDelegato


#Region "Scansione Dati Tarsu"

    ''' <summary>
    ''' Returns, as a DataTable, the denunce of one contribuente together with the data of their
    ''' oggetti. Because of the inner join, a denuncia appears only if an oggetti row matches it on
    ''' all four keys: object code, contribuente code, number and year.
    ''' </summary>
    Public Shared Function IntestatarioRicercaDenunceImmobili(ByVal codContribuente As String)

        Dim dt As New DataTable

        Dim qry As String
        qry = "  SELECT ENT_TARSUDenunce.AnnoDenuncia, ENT_TARSUDenunce.NumeroDenuncia, ENT_TARSUDenunce.DataDenuncia, ENT_TARSUDenunce.DataFineDenuncia, ENT_TARSUDenunce.SuperficieDichiarata, ENT_TARSUOggetti.DescrizioneVia, ENT_TARSUOggetti.NumeroCivico, ENT_TARSUOggetti.Esponente, ENT_TARSUOggetti.SezioneCatastale, ENT_TARSUOggetti.FoglioCatastale, ENT_TARSUOggetti.NumeroMappaleCatastale, ENT_TARSUOggetti.SubalternoCatastale, ENT_TARSUOggetti.SuperficeCatastale "
        qry = qry & " FROM              ENT_TARSUDenunce "
        qry = qry & "        INNER JOIN ENT_TARSUOggetti ON (ENT_TARSUDenunce.CodiceOggetto = ENT_TARSUOggetti.CodiceOggetto) "
        qry = qry & "                                   AND (ENT_TARSUDenunce.CodiceContribuenteTARSU = ENT_TARSUOggetti.CodiceContribuente) "
        qry = qry & "                                   AND (ENT_TARSUDenunce.NumeroDenuncia = ENT_TARSUOggetti.NumeroDichiarazione) "
        qry = qry & "                                   AND (ENT_TARSUDenunce.AnnoDenuncia = ENT_TARSUOggetti.AnnoDichiarazione) "

        ' The code goes through DB.fNum before being appended to the SQL text.
        qry = qry & " WHERE ENT_TARSUDenunce.CodiceContribuenteTARSU=" & Dichiarazioni.DB.fNum(codContribuente)

        Dichiarazioni.DB.ExecQry(qry, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Searches contribuenti with optional filters and returns a DataTable. A filter that is blank
    ''' after Trim adds no condition, but a non-blank filter is used untrimmed.
    ''' </summary>
    Public Shared Function IntestarioRicerca(ByVal filtroCodFiscale As String, ByVal filtroPIVA As String, ByVal filtroDenominazione As String, ByVal filtroNome As String, ByVal filtroTipoPersona As Integer, ByVal filtroDataNascita As String, ByVal filtroComuneNascitaSede As String, ByVal filtroIndirizzoResidenza As String, ByVal filtroComuneResidenza As String, ByVal filtroIncrociaCatasto As String, ByVal filtroIncrociaDocfa As String, ByVal filtroIncrociaDatiMetrici As String)

        Dim dt As New DataTable

        Dim qry As String
        ' RagioneSocialeCognome is built by DB.IIf from the condition that RagioneSociale is
        ' neither empty nor null, with RagioneSociale and Cognome as the two branches.
        ' FDataNascita is DataNascita passed through DB.fDateR.
        qry = "  SELECT CodiceContribuente,CodiceFiscale,PartitaIVA," & Dichiarazioni.DB.IIf("RagioneSociale<>'' AND RagioneSociale IS NOT NULL", "RagioneSociale", "Cognome") & " AS RagioneSocialeCognome,Nome," & Dichiarazioni.DB.fDateR("DataNascita") & " AS FDataNascita,DescrizioneVia,NumeroCivico,Esponente,cresid.comune AS ComuneResidenza,ENT_TARSUAnagraficheContribuenti.Provincia AS ProvinciaResidenza "
        qry = qry & " FROM (ENT_TARSUAnagraficheContribuenti "
        ' comuni is joined twice, as cnasc for the birth municipality and cresid for the residence
        ' municipality. The ISTAT code columns go through DB.fPad with "0" and width 6 before
        ' being compared with codice_istat. LEFT JOIN keeps contribuenti that have no match, with
        ' a null comune.
        qry = qry & "    LEFT JOIN comuni cnasc ON " & Dichiarazioni.DB.fPad("ENT_TARSUAnagraficheContribuenti.ComuneISTATNascita", "0", True, 6) & "=cnasc.codice_istat)"
        qry = qry & "    LEFT JOIN comuni cresid ON " & Dichiarazioni.DB.fPad("ENT_TARSUAnagraficheContribuenti.ComuneIstat", "0", True, 6) & "=cresid.codice_istat"

        ' WHERE 1=1 lets every optional filter below start with AND.
        qry = qry & " WHERE 1=1 "

        If filtroCodFiscale.Trim <> "" Then qry = qry & " AND CodiceFiscale=" & Dichiarazioni.DB.fStr(filtroCodFiscale)
        If filtroPIVA.Trim <> "" Then qry = qry & " AND PartitaIVA=" & Dichiarazioni.DB.fStr(filtroPIVA)

        ' Matches the text anywhere in either RagioneSociale or Cognome.
        If filtroDenominazione.Trim <> "" Then qry = qry & " AND (RagioneSociale LIKE " & Dichiarazioni.DB.fStr("%" & filtroDenominazione & "%") & " OR Cognome LIKE " & Dichiarazioni.DB.fStr("%" & filtroDenominazione & "%") & ")"

        If filtroNome.Trim <> "" Then qry = qry & " AND Nome LIKE " & Dichiarazioni.DB.fStr("%" & filtroNome & "%")

        ' 1 keeps codice fiscale values of length 16, and 2 keeps rows where codice fiscale or
        ' partita IVA has length 11. Any other value adds no condition.
        If filtroTipoPersona = 1 Then qry = qry & " AND LEN(CodiceFiscale)=16 "    'Persone fisiche
        If filtroTipoPersona = 2 Then qry = qry & " AND (LEN(CodiceFiscale)=11 OR LEN(PartitaIVA)=11) "    'Persone giuridiche

        If filtroDataNascita.Trim <> "" Then qry = qry & " AND DataNascita=" & Dichiarazioni.DB.fDateCmp(filtroDataNascita)

        ' With this filter set, rows with no matching comune are dropped, because LIKE on a null
        ' never succeeds.
        If filtroComuneNascitaSede.Trim <> "" Then qry = qry & " AND cnasc.comune LIKE " & Dichiarazioni.DB.fStr("%" & filtroComuneNascitaSede & "%")

        If filtroComuneResidenza.Trim <> "" Then qry = qry & " AND  cresid.comune LIKE " & Dichiarazioni.DB.fStr("%" & filtroComuneResidenza & "%")

        If filtroIndirizzoResidenza.Trim <> "" Then qry = qry & " AND DescrizioneVia LIKE " & Dichiarazioni.DB.fStr("%" & filtroIndirizzoResidenza & "%")

        ' Three-way flag: "SI" requires 'S', "NO" accepts anything other than 'S' including null,
        ' and any other value, for example empty, adds no condition. The same pattern is used for
        ' Docfa and DatiMetrici.
        If filtroIncrociaCatasto = "SI" Then
            qry = qry & " AND IncrociaCatasto='S' "
        ElseIf filtroIncrociaCatasto = "NO" Then
            qry = qry & " AND (IncrociaCatasto<>'S' OR IncrociaCatasto IS NULL)"
        End If

        If filtroIncrociaDocfa = "SI" Then
            qry = qry & " AND IncrociaDocfa='S' "
        ElseIf filtroIncrociaDocfa = "NO" Then
            qry = qry & " AND (IncrociaDocfa<>'S'  OR IncrociaDocfa IS NULL)"
        End If

        If filtroIncrociaDatiMetrici = "SI" Then
            qry = qry & " AND IncrociaDatiMetrici='S' "
        ElseIf filtroIncrociaDatiMetrici = "NO" Then
            qry = qry & " AND (IncrociaDatiMetrici<>'S'  OR IncrociaDatiMetrici IS NULL)"
        End If

        Dichiarazioni.DB.ExecQry(qry, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Searches denunce joined to oggetti on the same four keys as
    ''' IntestatarioRicercaDenunceImmobili, with optional filters, and returns a DataTable. Blank
    ''' filters are skipped.
    ''' </summary>
    Public Shared Function ImmobiliRicerca(ByVal filtroAnnoDichiarazione As String, ByVal filtroNumeroDichiarazione As String, ByVal filtroDataDenuncia As String, ByVal filtroDataFine As String, ByVal filtroIndirizzo As String, ByVal filtroCivico As String, ByVal filtroSez As String, ByVal filtroFog As String, ByVal filtroNum As String, ByVal filtroSUb As String, ByVal filtroSupDa As String, ByVal filtroSupA As String, ByVal filtroIncrociaCatasto As String, ByVal filtroIncrociaDocfa As String, ByVal filtroIncrociaDatiMetrici As String)

        Dim dt As New DataTable

        Dim qry As String
        qry = "  SELECT ENT_TARSUDenunce.AnnoDenuncia, ENT_TARSUDenunce.NumeroDenuncia,ENT_TARSUDenunce.CodiceContribuenteTARSU, ENT_TARSUDenunce.DataDenuncia, ENT_TARSUDenunce.DataFineDenuncia, ENT_TARSUDenunce.SuperficieDichiarata, ENT_TARSUOggetti.DescrizioneVia, ENT_TARSUOggetti.NumeroCivico, ENT_TARSUOggetti.Esponente, ENT_TARSUOggetti.SezioneCatastale, ENT_TARSUOggetti.FoglioCatastale, ENT_TARSUOggetti.NumeroMappaleCatastale, ENT_TARSUOggetti.SubalternoCatastale, ENT_TARSUOggetti.SuperficeCatastale "
        qry = qry & " FROM              ENT_TARSUDenunce "
        qry = qry & "        INNER JOIN ENT_TARSUOggetti ON (ENT_TARSUDenunce.CodiceOggetto = ENT_TARSUOggetti.CodiceOggetto) "
        qry = qry & "                                   AND (ENT_TARSUDenunce.CodiceContribuenteTARSU = ENT_TARSUOggetti.CodiceContribuente) "
        qry = qry & "                                   AND (ENT_TARSUDenunce.NumeroDenuncia = ENT_TARSUOggetti.NumeroDichiarazione) "
        qry = qry & "                                   AND (ENT_TARSUDenunce.AnnoDenuncia = ENT_TARSUOggetti.AnnoDichiarazione) "
        qry = qry & " WHERE 1=1 "

        If filtroAnnoDichiarazione.Trim <> "" Then qry = qry & " AND ENT_TARSUDenunce.AnnoDenuncia=" & Dichiarazioni.DB.fNum(filtroAnnoDichiarazione)
        If filtroNumeroDichiarazione.Trim <> "" Then qry = qry & " AND ENT_TARSUDenunce.NumeroDenuncia=" & Dichiarazioni.DB.fNum(filtroNumeroDichiarazione)
        ' Dates must match exactly, compared through DB.fDateCmp.
        If filtroDataDenuncia.Trim <> "" Then qry = qry & " AND ENT_TARSUDenunce.DataDenuncia=" & Dichiarazioni.DB.fDateCmp(filtroDataDenuncia)
        If filtroDataFine.Trim <> "" Then qry = qry & " AND ENT_TARSUDenunce.DataFineDenuncia=" & Dichiarazioni.DB.fDateCmp(filtroDataFine)


        If filtroIndirizzo.Trim <> "" Then qry = qry & " AND DescrizioneVia LIKE " & Dichiarazioni.DB.fStr("%" & filtroIndirizzo & "%")
        If filtroCivico.Trim <> "" Then qry = qry & " AND NumeroCivico=" & Dichiarazioni.DB.fNum(filtroCivico)

        If filtroSez.Trim <> "" Then qry = qry & " AND ENT_TARSUOggetti.SezioneCatastale=" & Dichiarazioni.DB.fStr(filtroSez)
        If filtroFog.Trim <> "" Then qry = qry & " AND ENT_TARSUOggetti.FoglioCatastale=" & Dichiarazioni.DB.fStr(filtroFog)
        If filtroNum.Trim <> "" Then qry = qry & " AND NumeroMappaleCatastale=" & Dichiarazioni.DB.fStr(filtroNum)
        If filtroSUb.Trim <> "" Then qry = qry & " AND SubalternoCatastale=" & Dichiarazioni.DB.fStr(filtroSUb)

        ' Both bounds are inclusive and each is optional. For example, SupDa 50 and SupA 100 keep
        ' SuperficeCatastale values from 50 to 100, while SupDa 50 alone keeps every value of 50
        ' or more. The comparison uses the oggetti surface, not SuperficieDichiarata.
        If filtroSupDa.Trim <> "" Then qry = qry & " AND SuperficeCatastale>=" & Dichiarazioni.DB.fNum(filtroSupDa)
        If filtroSupA.Trim <> "" Then qry = qry & " AND SuperficeCatastale<=" & Dichiarazioni.DB.fNum(filtroSupA)


        ' Same three-way SI/NO/other handling as in IntestarioRicerca.
        If filtroIncrociaCatasto = "SI" Then
            qry = qry & " AND IncrociaCatasto='S' "
        ElseIf filtroIncrociaCatasto = "NO" Then
            qry = qry & " AND (IncrociaCatasto<>'S' OR IncrociaCatasto IS NULL)"
        End If

        If filtroIncrociaDocfa = "SI" Then
            qry = qry & " AND IncrociaDocfa='S' "
        ElseIf filtroIncrociaDocfa = "NO" Then
            qry = qry & " AND (IncrociaDocfa<>'S'  OR IncrociaDocfa IS NULL)"
        End If

        If filtroIncrociaDatiMetrici = "SI" Then
            qry = qry & " AND IncrociaDatiMetrici='S' "
        ElseIf filtroIncrociaDatiMetrici = "NO" Then
            qry = qry & " AND (IncrociaDatiMetrici<>'S'  OR IncrociaDatiMetrici IS NULL)"
        End If

        Dichiarazioni.DB.ExecQry(qry, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Returns the same columns and comuni joins as IntestarioRicerca, but only for the
    ''' contribuente whose CodiceContribuente equals the given code.
    ''' </summary>
    Public Shared Function ImmobiliRicercaContribuente(ByVal filtroCodContribuente As String)

        Dim dt As New DataTable

        Dim qry As String
        qry = "  SELECT CodiceContribuente,CodiceFiscale,PartitaIVA," & Dichiarazioni.DB.IIf("RagioneSociale<>'' AND RagioneSociale IS NOT NULL", "RagioneSociale", "Cognome") & " AS RagioneSocialeCognome,Nome," & Dichiarazioni.DB.fDateR("DataNascita") & " AS FDataNascita,DescrizioneVia,NumeroCivico,Esponente,cresid.comune AS ComuneResidenza,ENT_TARSUAnagraficheContribuenti.Provincia AS ProvinciaResidenza "
        qry = qry & " FROM (ENT_TARSUAnagraficheContribuenti "
        qry = qry & "    LEFT JOIN comuni cnasc ON " & Dichiarazioni.DB.fPad("ENT_TARSUAnagraficheContribuenti.ComuneISTATNascita", "0", True, 6) & "=cnasc.codice_istat)"
        qry = qry & "    LEFT JOIN comuni cresid ON " & Dichiarazioni.DB.fPad("ENT_TARSUAnagraficheContribuenti.ComuneIstat", "0", True, 6) & "=cresid.codice_istat"

        qry = qry & " WHERE  ENT_TARSUAnagraficheContribuenti.CodiceContribuente=" & Dichiarazioni.DB.fNum(filtroCodContribuente)

        Dichiarazioni.DB.ExecQry(qry, dt)

        Return dt

    End Function


    ''' <summary>
    ''' Returns one row with the row counts of the three imported tables. TOP 1 over comuni only
    ''' supplies a single row for the scalar subqueries, so if comuni is empty, the result has no
    ''' rows.
    ''' </summary>
    Public Shared Function OttieniRiepilogoDati() As DataTable
        Dim dt As DataTable = Nothing

        Dim qry As String
        qry = "  SELECT TOP 1 " & _
              "(SELECT COUNT(*) FROM ENT_TARSUAnagraficheContribuenti) AS NContribuenti," & _
              "(SELECT COUNT(*) FROM ENT_TARSUDenunce) AS NDenunce," & _
              "(SELECT COUNT(*) FROM ENT_TARSUOggetti) AS NOggetti "
        qry = qry & " FROM comuni"
        Dichiarazioni.DB.ExecQry(qry, dt)

        Return dt
    End Function


    ''' <summary>
    ''' Empties the three imported tables and also ENT_TARSUTipiEsenzione, which ImportaDati does
    ''' not fill. Each DELETE is a separate statement with no shared connection.
    ''' </summary>
    Public Shared Sub EliminaDati()
        Dichiarazioni.DB.ExecQry("DELETE FROM ENT_TARSUAnagraficheContribuenti")
        Dichiarazioni.DB.ExecQry("DELETE FROM ENT_TARSUDenunce")
        Dichiarazioni.DB.ExecQry("DELETE FROM ENT_TARSUOggetti")
        Dichiarazioni.DB.ExecQry("DELETE FROM ENT_TARSUTipiEsenzione")
    End Sub

    ''' <summary>
    ''' For each product whose connection is valid, counts rows in that product's own database and
    ''' stores the count in Sincronizzazione. DatiSincronizzati later compares these stored counts
    ''' with the live counts.
    ''' </summary>
    Public Shared Sub AggiornaSincronizzazione()
        Dim qry As String
        Dim dt As DataTable = Nothing

        If LicenseManager.ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Tarsu) Then
            qry = " SELECT COUNT(*) FROM Uiu"
            Dichiarazioni.DBTarsu.ExecQry(qry, dt)
            ' The UPDATE has no WHERE clause, so every row of Sincronizzazione receives the count.
            qry = "UPDATE Sincronizzazione SET TarsuNumeroRecord=" & Dichiarazioni.DB.fNum(dt.Rows(0)(0).ToString)
            Dichiarazioni.DB.ExecQry(qry)
        End If

        If LicenseManager.ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Docfa) Then
            qry = " SELECT COUNT(*) FROM DatiGenerali"
            Dichiarazioni.DBDocfa.ExecQry(qry, dt)
            qry = "UPDATE Sincronizzazione SET DocfaNumeroRecord=" & Dichiarazioni.DB.fNum(dt.Rows(0)(0).ToString)
            Dichiarazioni.DB.ExecQry(qry)
        End If

        If LicenseManager.ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Catasto) Then
            qry = " SELECT COUNT(*) FROM CAT_Titolarita"
            Dichiarazioni.DBCatasto.ExecQry(qry, dt)
            qry = "UPDATE Sincronizzazione SET CatastoNumeroRecord=" & Dichiarazioni.DB.fNum(dt.Rows(0)(0).ToString)
            Dichiarazioni.DB.ExecQry(qry)
        End If
    End Sub

    ''' <summary>
    ''' Returns False at the first valid product whose live row count differs from the count stored
    ''' by AggiornaSincronizzazione. Products without a valid connection are skipped.
    ''' </summary>
    Public Shared Function DatiSincronizzati() As Boolean
        Dim qry As String
        Dim dtSincronizzazione As New DataTable
        Dim dt As DataTable = Nothing

        qry = "SELECT TarsuNumeroRecord,DocfaNumeroRecord,CatastoNumeroRecord FROM Sincronizzazione"
        ' The checks below read Rows(0), so Sincronizzazione needs at least one row.
        Dichiarazioni.DB.ExecQry(qry, dtSincronizzazione)

        If LicenseManager.ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Tarsu) Then
            qry = " SELECT COUNT(*) FROM Uiu"
            Dichiarazioni.DBTarsu.ExecQry(qry, dt)
            ' Both sides go through Fn.cnInt, so the stored value and the count are compared as
            ' integers rather than as text.
            If Fn.cnInt(dtSincronizzazione.Rows(0)("TarsuNumeroRecord").ToString) <> Fn.cnInt(dt.Rows(0)(0).ToString) Then Return False
        End If

        If LicenseManager.ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Docfa) Then
            qry = " SELECT COUNT(*) FROM DatiGenerali"
            Dichiarazioni.DBDocfa.ExecQry(qry, dt)
            If Fn.cnInt(dtSincronizzazione.Rows(0)("DocfaNumeroRecord").ToString) <> Fn.cnInt(dt.Rows(0)(0).ToString) Then Return False
        End If

        If LicenseManager.ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Catasto) Then
            qry = " SELECT COUNT(*) FROM CAT_Titolarita"
            Dichiarazioni.DBCatasto.ExecQry(qry, dt)
            If Fn.cnInt(dtSincronizzazione.Rows(0)("CatastoNumeroRecord").ToString) <> Fn.cnInt(dt.Rows(0)(0).ToString) Then Return False
        End If

        ' Also reached when no product connection is valid.
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Signature of MessaggioImport: the text, the current position, the maximum for the progress
    ''' value, and the errors counted so far.
    ''' </summary>
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal corrente As Integer, ByVal max As Integer, ByVal numErrori As Integer)
End Class
