' Imports a set of cadastral export files into the database in one transaction; the files arrive
' as zip archives that share a 15-character name prefix. A caller first reduces file names to
' prefixes with NomiFileImportDistinti, then checks each prefix with ControllaFile. ControllaFile
' requires the DOC, DC and DM parts to be present and rejects a prefix whose header values already
' appear in an ImportDocfa row of type 2. EseguiImport unpacks everything into an Archivio folder
' named after a new IDImport and lays out the floor-plan images under Planimetrie. It then runs
' ImportCSV, ImportDaticensuari and ImportPlanimetrie on one shared connection and transaction.
' Each step parses its file through a field layout list built by the constructor, turns lines into
' INSERT or UPDATE statements, and reports progress through the MessaggioImport event.
Imports Orm
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Public Class FMDImport
    ''' <summary>
    ''' Folder names for the per-import archive and its image subfolder; the paths built below spell
    ''' the same segments out as string literals, so changing these constants alone does not change
    ''' where files are written.
    ''' </summary>
    Public Const NOME_CARTELLA_ARCHIVIO As String = "Archivio"
    Public Const NOME_CARTELLA_IMMAGINI_PLANIMETRIE As String = "Planimetrie"
    ''' <summary>
    ''' Appended to every plan image file name in EseguiImport, so a file named es00234 becomes
    ''' es00234.tif and es00234.001 becomes es00234.001.tif.
    ''' </summary>
    Public Const ESTENSIONE_IMMAGINI_PLANIMETRICHE As String = ".tif"
    ''' <summary>
    ''' per avviso al form dell'avanzamento elaborazione
    ''' </summary>
    ''' <param name="messaggio"></param>
    ''' <param name="fileNameParteIniziale">nome file senza estensione (es: 09634G1609042015)</param>
    ''' <param name="path">percorso file visualizzato</param>
    ''' <remarks></remarks>
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal fileNameParteIniziale As String, ByVal path As String)

    ''' <summary>
    ''' Raised at the start of each extraction or import phase; every raise in this class passes an
    ''' empty path, so handlers cannot rely on that argument.
    ''' </summary>
    Public Event MessaggioImport As MessaggioImportDelegato

    ''' <summary>
    ''' Outcome of ControllaFile: Ok means the prefix can be imported, Importato that a matching
    ''' earlier import exists (IDImport is then filled), FileMancanti that zips or parts are
    ''' missing, FileNonImportabile that a check threw.
    ''' </summary>
    Public Enum StatoControllo
        Ok
        Importato
        FileNonImportabile
        FileMancanti
    End Enum

    ''' <summary>
    ''' Field layouts, one per input file: each DocfaInfoField gives a target column name, a value
    ''' type and a position used to read a line. The list order, not the file position, becomes the
    ''' column order in the generated SQL.
    ''' </summary>
    Dim Tracciato_CSV As New List(Of DocfaInfoField)
    Dim Tracciato_DOC_LIS As New List(Of DocfaInfoField)

    Dim Tracciato_DC_LIS As New List(Of DocfaInfoField)
    Dim Tracciato_DC_DAT As New List(Of DocfaInfoField)

    Dim Tracciato_DM_PL_LIS As New List(Of DocfaInfoField)
    Dim Tracciato_DM_DAT As New List(Of DocfaInfoField)
    Dim Tracciato_SC_DAT As New List(Of DocfaInfoField)

    'va a slide
    Dim Tracciato_ImportCartelleImmobili As New List(Of DocfaInfoField)
    Dim Tracciato_ImportCartellePlanimetrie As New List(Of DocfaInfoField)
    'va a slide
    Dim Tracciato_ImportCartelleIdentificativi As New List(Of DocfaInfoField)

    ''' <summary>
    ''' The layouts must exist before any check or import, because ControllaFileNonImportato and
    ''' every import step iterate them.
    ''' </summary>
    Sub New()

        InizializzaTracciati()

    End Sub

    ''' <summary>
    ''' Reduces file paths to prefixes: the directory part is dropped and the first 15 characters of
    ''' the file name are kept, so two zips of the same set yield one prefix. A name shorter than 15
    ''' characters makes Substring throw ArgumentOutOfRangeException; results keep the order of
    ''' first appearance.
    ''' </summary>
    Public Function NomiFileImportDistinti(ByVal elencoFileNameParteIniziale() As String) As String()
        Dim elencoNomi_dist As New List(Of String)
        For Each nfpi As String In elencoFileNameParteIniziale
            Dim nome As String = System.IO.Path.GetFileName(nfpi)
            ' The prefix is added unless ListaRicerca reports it already in the list.
            If Not ListaRicerca(elencoNomi_dist, nome.Substring(0, 15)) Then
                elencoNomi_dist.Add(nome.Substring(0, 15))
            End If
        Next

        Return elencoNomi_dist.ToArray
    End Function

    ''' <summary>
    ''' controlla se in cartella sono presenti i 3 file per un certo import
    ''' </summary>
    ''' <param name="fileNameParteIniziale"></param>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ControllaFileCompleto(ByVal fileNameParteIniziale As String, ByVal path As String) As Boolean

        Dim dir As New System.IO.DirectoryInfo(path)
        ' Only zips whose names start with the prefix are considered; fewer than three returns
        ' False without opening any archive.
        Dim files As System.IO.FileInfo() = dir.GetFiles(fileNameParteIniziale & "*.zip")

        If files.Length < 3 Then
            Return False
        End If

        Dim ok_DOC, ok_DC, ok_DM As Boolean

        ok_DOC = False
        ok_DC = False
        ok_DM = False

        ' Each zip is opened in turn and every entry name is tested, so a part counts as present
        ' if any entry in any of the zips contains it; the three parts may sit in one archive or
        ' in several. The DM test is also satisfied by a name containing prefix_DM_PL alone.
        For Each z As System.IO.FileInfo In files 'z: ogni file zip
            Using zipFile As ZipFile = New ZipFile(z.FullName)

            'ogni file in ogni zip
            For Each ze As ZipEntry In zipFile
                If ze.Name.Contains(fileNameParteIniziale & "_DOC") Then
                    ok_DOC = True
                End If
                If ze.Name.Contains(fileNameParteIniziale & "_DC") Then
                    ok_DC = True
                End If
                If ze.Name.Contains(fileNameParteIniziale & "_DM") Then
                    ok_DM = True
                End If


            Next
            End Using

        Next

        ' All three flags must be set; for example three zips holding only DOC entries still
        ' return False.
        If ok_DOC And ok_DC And ok_DM Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' controlla se in cartella i file non sono stati precedentemente importati
    ''' </summary>
    ''' <param name="fileNameParteIniziale"></param>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ControllaFileNonImportato(ByVal fileNameParteIniziale As String, ByVal path As String, ByRef IDImport As String) As Boolean

        ' A scratch Controllo folder under the configured file path is wiped and recreated, so
        ' leftovers from an earlier call that failed never mix with this prefix's files.
        Dim pathDest As String = LicenseManager.ProductConfiguration.Current.PathFile() & "\Controllo"

        If System.IO.Directory.Exists(pathDest) Then
            System.IO.Directory.Delete(pathDest, True)
        End If
        System.IO.Directory.CreateDirectory(pathDest)

        Dim dir As New System.IO.DirectoryInfo(path)
        Dim files As System.IO.FileInfo() = dir.GetFiles(fileNameParteIniziale & "*.zip")

        ' Every matching zip is unpacked flat into the scratch folder with an empty file filter,
        ' so the LIS files can then be opened by their fixed names.
        For Each z As System.IO.FileInfo In files
            Dim fz As New FastZip
            fz.ExtractZip(z.FullName, pathDest, "")
        Next

        ' The query starts with WHERE 1=1 so each condition below can be appended uniformly with
        ' AND.
        Dim sql As String = "SELECT IDImport FROM ImportDocfa WHERE 1=1 "
        dir = New System.IO.DirectoryInfo(pathDest)
        files = dir.GetFiles(fileNameParteIniziale & "*.LIS")
        For Each f As System.IO.FileInfo In files

            ' A LIS file whose name contains _DOC triggers reading prefix_DOC.LIS by its fixed
            ' name; only its first line is used (Exit While), and each DOC layout field adds a
            ' Nome = value condition formatted by OttieniValoreDB at fixed positions.
            If f.Name.Contains("_DOC") Then

                Using sr As New System.IO.StreamReader(pathDest & "\" & fileNameParteIniziale & "_DOC.LIS")
                While Not sr.EndOfStream
                    Dim linea As String = sr.ReadLine
                    For Each c As DocfaInfoField In Tracciato_DOC_LIS
                        sql &= " AND " & c.Nome & " = " & c.OttieniValoreDB(linea, True)
                    Next

                    Exit While

                End While
                End Using

            ElseIf f.Name.Contains("_DC") Then

                ' The DC summary is pipe-separated, so its fields are taken by position with
                ' OttieniValorePosizionaleDB; as with DOC, only the first line contributes
                ' conditions.
                Using sr As New System.IO.StreamReader(pathDest & "\" & fileNameParteIniziale & "_DC.LIS")
                While Not sr.EndOfStream
                    Dim linea As String = sr.ReadLine
                    For Each c As DocfaInfoField In Tracciato_DC_LIS
                        sql &= " AND " & c.Nome & " = " & c.OttieniValorePosizionaleDB(linea, True, "|")
                    Next
                    Exit While

                End While
                End Using

            ElseIf f.Name.Contains("_DM_PL") Then

                ' Names containing _DM_PL contain neither _DOC nor _DC, so they reach this branch;
                ' the first line of DM_PL.LIS adds its count fields as conditions.
                Using sr As New System.IO.StreamReader(pathDest & "\" & fileNameParteIniziale & "_DM_PL.LIS")
                While Not sr.EndOfStream
                    Dim linea As String = sr.ReadLine
                    For Each c As DocfaInfoField In Tracciato_DM_PL_LIS
                        sql &= " AND " & c.Nome & " = " & c.OttieniValorePosizionaleDB(linea, True, "|")
                    Next
                    Exit While

                End While
                End Using
            End If

        Next

        'la condizione cerca se non ci sono imports con i dati di questo file 
        'fatti con successo
        sql &= " AND fIDTipoImport=" & DBDocfa.fNum("2")

        ' Type 2 is the value ImportCSV writes into fIDTipoImport, so only rows created by that
        ' import are matched. If no LIS file was found, the query keeps just this condition and
        ' any type-2 row matches.
        Dim dt As DataTable = Nothing
        DBDocfa.ExecQry(sql, dt)

        ' The scratch folder is removed only after the query has run; if anything above throws, it
        ' stays on disk until the next call wipes it.
        System.IO.Directory.Delete(pathDest, True)

        ' A matching row means the same header values were already imported: its IDImport is
        ' returned through the ByRef argument together with False. When nothing matches, IDImport
        ' is left as the caller passed it.
        If dt.Rows.Count > 0 Then
            IDImport = dt.Rows(0).Item(0).ToString
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Runs the completeness check before the duplicate check, so unpacking and querying happen
    ''' only when all parts exist. Any exception from either, such as a corrupt zip or a failed
    ''' query, is reported as FileNonImportabile instead of reaching the caller.
    ''' </summary>
    Public Function ControllaFile(ByRef IDImport As String, ByVal fileNameIniziale As String, ByVal path As String) As StatoControllo

        Try

            If Not ControllaFileCompleto(fileNameIniziale, path) Then

                Return StatoControllo.FileMancanti
            End If

            If Not ControllaFileNonImportato(fileNameIniziale, path, IDImport) Then

                Return StatoControllo.Importato
            End If

            Return StatoControllo.Ok

        Catch ex As Exception
            Return StatoControllo.FileNonImportabile
        End Try
    End Function

    Public Sub EseguiImport(ByVal path As String, ByVal nomeFileIniziale As String)

        ' The connection and transaction are created here and passed to every import step, so all
        ' database writes of one import are committed or rolled back together.
        Dim conn As System.Data.Common.DbConnection = DBDocfa.OttieniConnesione
        Dim trans As System.Data.Common.DbTransaction = conn.BeginTransaction
        Try
            RaiseEvent MessaggioImport("Estrazione archivio in corso", nomeFileIniziale, "")

            ' The new IDImport is taken without conn and trans and before any row is written; it
            ' names both the archive folder and the ImportDocfa row that ImportCSV inserts.
            Dim IDImport As String = DBDocfa.ProssimoID("IDImport", "ImportDocfa")

            Dim dirArchivio As String = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport

            ' If a folder for this IDImport already exists, for instance after an attempt that
            ' failed, its contents are wiped first.
            If System.IO.Directory.Exists(dirArchivio) Then
                System.IO.Directory.Delete(dirArchivio, True)
            End If
            System.IO.Directory.CreateDirectory(dirArchivio)
            ' The RIEP csv is copied from the source folder rather than taken from a zip, so it
            ' must sit next to the zips; if it is missing, Copy throws and the transaction is
            ' rolled back.
            System.IO.File.Copy(path & "\" & nomeFileIniziale & "_RIEP.csv", dirArchivio & "\" & nomeFileIniziale & "_RIEP.csv", True)

            Dim dir As New System.IO.DirectoryInfo(path)
            Dim files As System.IO.FileInfo() = dir.GetFiles(nomeFileIniziale & "*.zip")

            ' First extraction: all prefix zips are unpacked flat into the archive folder.
            For Each z As System.IO.FileInfo In files
                Dim fz As New FastZip
                fz.ExtractZip(z.FullName, dirArchivio, "")
            Next

            'copio contenuto archivio in cartella planimetrie e rinomino i file con estensione corretta

            System.IO.Directory.CreateDirectory(LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\Planimetrie")

            ' The outer zips may contain further zips with the same prefix that hold the plan
            ' images; each one is unpacked into Planimetrie and then deleted, so only its contents
            ' remain.
            dir = New System.IO.DirectoryInfo(dirArchivio)
            files = dir.GetFiles(nomeFileIniziale & "*.zip")

            'caso di pianimetrie sul DVD in formato tif, ma in più pianimetrie vecchio formato edr
            'copio solo quelle tif
            For Each z As System.IO.FileInfo In files
                ' A zero-length inner zip ends the whole loop with Exit For, so inner zips listed
                ' after it are not extracted either.
                If z.Length = 0 Then
                    'esiste il file zip, ma non contiene file
                    'non copio nulla su cartella planimetrie, in questo caso visualizzo messaggio in cartella e uso visualizzazione immagini standard
                    Exit For
                Else
                    Dim fz As New FastZip
                    fz.ExtractZip(z.FullName, dirArchivio & "\Planimetrie", "")
                    System.IO.File.Delete(z.FullName)
                End If
            Next

            ' Every file now in Planimetrie came from the inner zips and gets .tif appended:
            ' es00234 becomes es00234.tif and es00234.ja0 becomes es00234.ja0.tif. This pass must
            ' run before the move below, or the moved files would receive the suffix twice.
            dir = New System.IO.DirectoryInfo(dirArchivio & "\Planimetrie")
            files = dir.GetFiles()
            'caso 1 (normale): nome file senza estensione ed estensione tif --> le immagini hanno estensione e2k e rinomino corretamente
            For Each s As System.IO.FileInfo In files
                s.MoveTo(s.FullName & ESTENSIONE_IMMAGINI_PLANIMETRICHE)
            Next
            'caso 2: nome file senza estemsione ed estensione ja0 (non più utilizzata): il nome del file diventa es00234.ja0.e2k 
            'caso 3: nome file senza estemsione ed estensione .0** -> diventano es00234.0**.tif
            dir = New System.IO.DirectoryInfo(dirArchivio)
            ' Files left in the archive root whose names match *.0** are moved into Planimetrie
            ' with .tif appended; for example es00234.001 becomes Planimetrie\es00234.001.tif.
            files = dir.GetFiles("*.0**")
            For Each s As System.IO.FileInfo In files
                s.MoveTo(dirArchivio & "\Planimetrie\" & s.Name & ESTENSIONE_IMMAGINI_PLANIMETRICHE)
            Next


            ' The order is required: ImportCSV inserts the ImportDocfa row that ImportDaticensuari
            ' and ImportPlanimetrie later update by IDImport.
            ImportCSV(nomeFileIniziale, IDImport, conn, trans)
            ImportDaticensuari(nomeFileIniziale, IDImport, conn, trans)
            ImportPlanimetrie(nomeFileIniziale, IDImport, conn, trans)

            'aggiorno la sincronizzazione a 0 su conn, trans in modo che venga scaricato l'aggiornamento
            DBDocfa.ExecQry("UPDATE Sincronizzazione SET Stato=0", conn, trans)

            ' Commit happens only after every step and the Sincronizzazione reset have succeeded;
            ' the connection is disposed on both paths.
            trans.Commit()
            trans.Dispose()
            conn.Dispose()
        Catch ex As Exception
            ' On any failure the transaction is rolled back and the exception is passed on to the
            ' caller; files already written under the archive folder stay on disk.
            trans.Rollback()
            trans.Dispose()
            conn.Dispose()
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works in two phases on the shared transaction: prefix_DOC.LIS creates the ImportDocfa header
    ''' row and its DocfaMessaggi rows, then prefix_RIEP.csv adds one FMDImmobili row per data line.
    ''' Each phase wraps any failure in a new Exception whose message names the file that broke.
    ''' </summary>
    Public Sub ImportCSV(ByVal nomeFileIniziale As String, ByVal IDImport As String, ByVal conn As System.Data.Common.DbConnection, ByVal trans As System.Data.Common.DbTransaction)

        Dim idImport_fIDDocfa As String

        Dim pathArchivio As String = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\"

        Dim sql, sql_values, el As String
        Dim sr As System.IO.StreamReader = Nothing

        RaiseEvent MessaggioImport("Passo 1 - Import file " & nomeFileIniziale & "_DOC.LIS", nomeFileIniziale, "")

        Try

            Dim i As Integer = 1
            sql = "  INSERT INTO ImportDocfa(IDImport,fIDTipoImport"
            ' fIDTipoImport is fixed at 2, the value ControllaFileNonImportato later looks for.
            sql_values = " VALUES (" & DBDocfa.fNum(IDImport) & "," & DBDocfa.fNum("2")

            ' Only this file is read with Encoding.Default; the other files in this class use
            ' StreamReader's default, UTF-8 with byte-order-mark detection.
            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_DOC.LIS", System.Text.Encoding.Default)
            While Not sr.EndOfStream

                Dim linea As String = sr.ReadLine

                ' The first line carries the header values, read at fixed positions by
                ' OttieniValoreDB. The second line matches neither branch and is skipped, and from
                ' the third line on only message lines are used.
                If i = 1 Then
                    'prima riga
                    For Each c As DocfaInfoField In Tracciato_DOC_LIS
                        sql &= "," & c.Nome
                        sql_values &= "," & c.OttieniValoreDB(linea, False)
                    Next

                    ' Columns and values are appended in the same loop, so their order always
                    ' matches.
                    DBDocfa.ExecQry(sql & ")" & sql_values & ")", conn, trans)

                ElseIf i > 2 Then ' schede successive

                    ' A message line must start with Nome documento and be longer than 29
                    ' characters. Substring(16, 9) gives the document id and everything from index
                    ' 29, trimmed, is the text; for a 40-character line the id is indices 16-24
                    ' and the text indices 29-39.
                    If linea.StartsWith("Nome documento") And linea.Length > 29 Then

                        sql = "IDMessaggio,fIDImport,fIDDocfa,Messaggio"
                        ' Each message ID comes from ProssimoID called with conn and trans, like
                        ' the other per-row IDs in this class.
                        sql_values = DBDocfa.ProssimoID("IDMessaggio", "DocfaMessaggi", conn, trans) & "," & DBDocfa.fNum(IDImport) & "," & DBDocfa.fStr(linea.Substring(16, 9)) & "," & DBDocfa.fStr(linea.Substring(29).Trim)

                        DBDocfa.ExecQry("INSERT INTO DocfaMessaggi(" & sql & ") VALUES (" & sql_values & ")", conn, trans)
                    End If


                End If

                i += 1
            End While
            sr.Close()

        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DOC.LIS: " & ex.Message)
        End Try

        'necessario per la visualizzazione materiale SIT in GISLoader
        'materiali_SIT_COD_COM_UIU
        'In visualizzazione in Input.vb,cerco i valori corrispondenti al codice comune della scheda nella tabella dei materiali
        'e mostro nella griglia del materiale SIT solo quelli corrispondenti a quel comune
        Try

            Dim prima_linea As Boolean = True
            RaiseEvent MessaggioImport("Passo 1 - Import file " & nomeFileIniziale & "_RIEP.csv", nomeFileIniziale, "")

            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_RIEP.csv")
            While Not sr.EndOfStream
                ' The first csv line is a header and is discarded.
                If prima_linea Then 'intestazione
                    prima_linea = False
                    sr.ReadLine()
                Else
                    Dim linea As String = sr.ReadLine

                    'costruzione chiave primaria
                    idImport_fIDDocfa = IDImport & "-"
                    ' The key prefix is reset for each row, so one row's fIDDocfa never carries
                    ' over into the next.
                    sql = "  INSERT INTO FMDImmobili(IDFMDImmobile                                                                          ,fIDImport"
                    sql_values = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDFMDImmobile", "FMDImmobili", conn, trans)) & "," & DBDocfa.fNum(IDImport)
                    'controllo colonna concatenazione fIDDocfa
                    For Each c As DocfaInfoField In Tracciato_CSV
                        If c.Nome = "fIDDocfa" Then
                            el = c.OttieniValorePosizionaleDB(linea, False, ";")
                            ' fIDImportIDDocfa is IDImport, a dash and the formatted fIDDocfa
                            ' value without its first and last character. For example, IDImport 12
                            ' and a formatted value of nine characters give 12- followed by the
                            ' seven inner ones. A formatted value shorter than two characters
                            ' makes Substring throw and fails the whole import.
                            el = el.Substring(1, el.Length - 2)

                            idImport_fIDDocfa &= el

                            ' The extra column and its value are added just before fIDDocfa's own
                            ' pair, keeping the column and value lists aligned.
                            sql &= ",fIDImportIDDocfa"
                            sql_values &= "," & DBDocfa.fStr(idImport_fIDDocfa)
                        End If

                        sql &= "," & c.Nome
                        ' Fields are split on ; and taken by their position in Tracciato_CSV.
                        sql_values &= "," & c.OttieniValorePosizionaleDB(linea, False, ";")
                    Next
                    DBDocfa.ExecQry(sql & ")" & sql_values & ")", conn, trans)

                End If
            End While

            sr.Close()
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_RIEP.csv: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Second step: the first line of prefix_DC.LIS updates the ImportDocfa header that ImportCSV
    ''' created, then each line of prefix_DC.DAT becomes an FMDDatiCensuari row. Both files are
    ''' pipe-separated and parsed by position.
    ''' </summary>
    Public Sub ImportDaticensuari(ByVal nomeFileIniziale As String, ByVal IDImport As String, ByVal conn As System.Data.Common.DbConnection, ByVal trans As System.Data.Common.DbTransaction)

        Dim idImport_fIDDocfa, pathArchivio As String

        pathArchivio = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\"

        Dim sql, sql_values, el As String
        Dim sr As System.IO.StreamReader = Nothing

        Try

            'DC LIS

            '01125B736072015
            '01125G371072015

            'codici immobile vuoti 
            '009565131072015

            RaiseEvent MessaggioImport("Passo 2 - Import file " & nomeFileIniziale & "_DC.LIS", nomeFileIniziale, "")

            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_DC.LIS")
            While Not sr.EndOfStream
                Dim linea As String = sr.ReadLine

                ' The SET list is built as Nome=value pairs each followed by a comma, and the
                ' trailing comma is cut before WHERE. An empty DC.LIS runs no update and raises no
                ' error.
                sql = "UPDATE ImportDocfa SET "

                For Each c As DocfaInfoField In Tracciato_DC_LIS
                    sql &= c.Nome
                    sql &= "=" & c.OttieniValorePosizionaleDB(linea, False, "|") & ","
                Next

                sql = sql.Substring(0, sql.Length - 1)

                sql &= " WHERE IDImport=" & DBDocfa.fNum(IDImport)

                DBDocfa.ExecQry(sql, conn, trans)

                ' Only the first line is applied.
                Exit While
            End While

            sr.Close()
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DC.LIS: " & ex.Message)
        End Try

        Try

            RaiseEvent MessaggioImport("Passo 2 - Import file " & nomeFileIniziale & "_DC.DAT", nomeFileIniziale, "")

            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_DC.DAT")
            While Not sr.EndOfStream
                Dim linea As String = sr.ReadLine

                'costruzione chiave primaria
                idImport_fIDDocfa = IDImport & "-"

                ' fIDDocfa is listed first in Tracciato_DC_DAT although it sits at position 3 in
                ' the file, so fIDImportIDDocfa and fIDDocfa come right after fIDImport in the
                ' column list.
                sql = "  INSERT INTO FMDDatiCensuari (IDFMDDatiCensuari,fIDImport"
                sql_values = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDFMDDatiCensuari", "FMDDatiCensuari", conn, trans)) & "," & DBDocfa.fNum(IDImport)
                'controllo colonna concatenazione fIDDocfa
                For Each c As DocfaInfoField In Tracciato_DC_DAT
                    If c.Nome = "fIDDocfa" Then
                        el = c.OttieniValorePosizionaleDB(linea, False, "|")
                        ' Same key derivation as in ImportCSV: the first and last characters of
                        ' the formatted value are dropped and the rest is appended to IDImport and
                        ' a dash.
                        el = el.Substring(1, el.Length - 2)

                        idImport_fIDDocfa &= el

                        sql &= ",fIDImportIDDocfa"
                        sql_values &= "," & DBDocfa.fStr(idImport_fIDDocfa)
                    End If

                    sql &= "," & c.Nome
                    sql_values &= "," & c.OttieniValorePosizionaleDB(linea, False, "|")
                Next
                sql = sql & ")" & sql_values & ")"

                DBDocfa.ExecQry(sql, conn, trans)

            End While

            sr.Close()
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DC.DAT: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Third and fourth steps, following the same pattern as ImportDaticensuari. The first line of
    ''' prefix_DM_PL.LIS updates the header counts, every line of prefix_DM.DAT becomes an
    ''' FMDDatiMetrici row, and every line of prefix_SC.DAT becomes an FMDSchede row. All three
    ''' files are pipe-separated, and a missing file throws and aborts the enclosing transaction.
    ''' </summary>
    Public Sub ImportPlanimetrie(ByVal nomeFileIniziale As String, ByVal IDImport As String, ByVal conn As System.Data.Common.DbConnection, ByVal trans As System.Data.Common.DbTransaction)


        Dim idImport_fIDDocfa, pathArchivio As String

        pathArchivio = LicenseManager.ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\"

        Dim sql, sql_values, el As String
        Dim sr As System.IO.StreamReader = Nothing

        Try

            RaiseEvent MessaggioImport("Passo 3 - Import file " & nomeFileIniziale & "_DM_PL.LIS", nomeFileIniziale, "")

            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_DM_PL.LIS")
            While Not sr.EndOfStream
                Dim linea As String = sr.ReadLine

                sql = "UPDATE ImportDocfa SET "

                For Each c As DocfaInfoField In Tracciato_DM_PL_LIS
                    sql &= c.Nome
                    sql &= "=" & c.OttieniValorePosizionaleDB(linea, False, "|") & ","
                Next

                ' Removes the comma left after the last Nome=value pair before WHERE is appended.
                sql = sql.Substring(0, sql.Length - 1)

                sql &= " WHERE IDImport=" & DBDocfa.fNum(IDImport)

                DBDocfa.ExecQry(sql, conn, trans)

                Exit While
            End While

            sr.Close()

        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DM_PL.LIS: " & ex.Message)
        End Try


        Try

            RaiseEvent MessaggioImport("Passo 3 - Import file " & nomeFileIniziale & "_DM.DAT", nomeFileIniziale, "")

            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_DM.DAT")
            While Not sr.EndOfStream
                Dim linea As String = sr.ReadLine

                ' The key prefix is reset for each line so one row's fIDDocfa never carries over
                ' into the next.
                idImport_fIDDocfa = IDImport & "-"

                'costruzione chiave primaria
                sql = "  INSERT INTO FMDDatiMetrici (IDFMDDatiMetrici,fIDImport"
                ' A fresh IDFMDDatiMetrici is requested on the shared transaction for every line.
                sql_values = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDFMDDatiMetrici", "FMDDatiMetrici", conn, trans)) & "," & DBDocfa.fNum(IDImport)
                'controllo colonna concatenazione fIDDocfa
                '009560* (DOCFA.VBDB) 68 campi
                '009565* 70 campi
                For Each c As DocfaInfoField In Tracciato_DM_DAT
                    If c.Nome = "fIDDocfa" Then
                        el = c.OttieniValorePosizionaleDB(linea, False, "|")
                        el = el.Substring(1, el.Length - 2)

                        idImport_fIDDocfa &= el

                        sql &= ",fIDImportIDDocfa"
                        sql_values &= "," & DBDocfa.fStr(idImport_fIDDocfa)
                    End If

                    sql &= "," & c.Nome
                    sql_values &= "," & c.OttieniValorePosizionaleDB(linea, False, "|")
                Next
                sql = sql & ")" & sql_values & ")"

                DBDocfa.ExecQry(sql, conn, trans)

            End While

            sr.Close()
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DM.DAT: " & ex.Message)
        End Try


        Try

            RaiseEvent MessaggioImport("Passo 4 - Import file " & nomeFileIniziale & "_SC.DAT", nomeFileIniziale, "")

            sr = New System.IO.StreamReader(pathArchivio & nomeFileIniziale & "_SC.DAT")
            While Not sr.EndOfStream
                Dim linea As String = sr.ReadLine

                idImport_fIDDocfa = IDImport & "-"

                'costruzione chiave primaria
                sql = "  INSERT INTO FMDSchede (IDFMDScheda,fIDImport"
                ' A fresh IDFMDScheda is requested on the shared transaction for every line;
                ' columns then follow Tracciato_SC_DAT with fIDDocfa first.
                sql_values = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDFMDScheda", "FMDSchede", conn, trans)) & "," & DBDocfa.fNum(IDImport)
                'controllo colonna concatenazione fIDDocfa
                For Each c As DocfaInfoField In Tracciato_SC_DAT
                    If c.Nome = "fIDDocfa" Then
                        el = c.OttieniValorePosizionaleDB(linea, False, "|")
                        el = el.Substring(1, el.Length - 2)

                        idImport_fIDDocfa &= el

                        sql &= ",fIDImportIDDocfa"
                        sql_values &= "," & DBDocfa.fStr(idImport_fIDDocfa)
                    End If

                    sql &= "," & c.Nome
                    sql_values &= "," & c.OttieniValorePosizionaleDB(linea, False, "|")
                Next
                sql = sql & ")" & sql_values & ")"

                DBDocfa.ExecQry(sql, conn, trans)

            End While

            sr.Close()

        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_SC.DAT: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Called by the constructor; it can be called again to rebuild every layout, because each
    ''' initializer either replaces or clears its list before adding fields.
    ''' </summary>
    Public Sub InizializzaTracciati()
        InizializzaTracciato_CSV()
        InizializzaTracciato_DOC_LIS()

        InizializzaTracciato_DC_LIS()
        InizializzaTracciato_DC_DAT()

        InizializzaTracciato_DM_PL_LIS()
        InizializzaTracciato_DM_DAT()
        InizializzaTracciato_SC_DAT()

        InizializzaTracciato_ImportCartelleImmobili()
        InizializzaTracciato_ImportCartellePlanimetrie()
        InizializzaTracciato_ImportCartelleIdentificativi()
    End Sub


    ''' <summary>
    ''' RIEP.csv layout: nine ;-separated columns read by position 0-8, all text except AnnoDocfa.
    ''' </summary>
    Public Sub InizializzaTracciato_CSV()
        Tracciato_CSV = New List(Of DocfaInfoField)

        'campi tipo 1
        Tracciato_CSV.Add(New DocfaInfoField("TSez", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_CSV.Add(New DocfaInfoField("TFoglio", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_CSV.Add(New DocfaInfoField("TPart", DocfaInfoField.Tipo.Alfanumerico, 2))
        Tracciato_CSV.Add(New DocfaInfoField("FSez", DocfaInfoField.Tipo.Alfanumerico, 3))
        Tracciato_CSV.Add(New DocfaInfoField("FFoglio", DocfaInfoField.Tipo.Alfanumerico, 4))
        Tracciato_CSV.Add(New DocfaInfoField("FPart", DocfaInfoField.Tipo.Alfanumerico, 5))
        Tracciato_CSV.Add(New DocfaInfoField("FSub", DocfaInfoField.Tipo.Alfanumerico, 6))
        Tracciato_CSV.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 7))
        'ripetuto sul file in quanto chiave primaria, e nella stringa principale
        'mantengo il nome per analogia con altro qry (?)
        Tracciato_CSV.Add(New DocfaInfoField("AnnoDocfa", DocfaInfoField.Tipo.Numerico, 8))
    End Sub

    ''' <summary>
    ''' DOC.LIS layout uses the four-argument constructor and is read by OttieniValoreDB from the
    ''' fixed-width first line rather than by a separator.
    ''' </summary>
    Public Sub InizializzaTracciato_DOC_LIS()
        Tracciato_DOC_LIS = New List(Of DocfaInfoField)

        'campi tipo 1
        Tracciato_DOC_LIS.Add(New DocfaInfoField("PeriodoRiferimento", DocfaInfoField.Tipo.Alfanumerico, 24, 7))
        Tracciato_DOC_LIS.Add(New DocfaInfoField("CodiceCatastale", DocfaInfoField.Tipo.Alfanumerico, 39, 4))
    End Sub

    ''' <summary>
    ''' First line of DC.LIS: three pipe-separated fields at positions 0-2, including a
    ''' day-month-year date.
    ''' </summary>
    Public Sub InizializzaTracciato_DC_LIS()
        Tracciato_DC_LIS.Clear()
        'campi tipo 1
        Tracciato_DC_LIS.Add(New DocfaInfoField("CodiceCatastale", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_DC_LIS.Add(New DocfaInfoField("DataEstrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 1))
        Tracciato_DC_LIS.Add(New DocfaInfoField("NumeroUiuEstratte", DocfaInfoField.Tipo.Numerico, 2))
    End Sub

    ''' <summary>
    ''' DC.DAT layout covering positions 0-33 with fIDDocfa first in the list; the import loops find
    ''' it by name to derive fIDImportIDDocfa.
    ''' </summary>
    Public Sub InizializzaTracciato_DC_DAT()
        Tracciato_DC_DAT.Clear()
        'campi tipo 1
        Tracciato_DC_DAT.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 3))
        Tracciato_DC_DAT.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Alfanumerico, 2))
        Tracciato_DC_DAT.Add(New DocfaInfoField("DataRegistrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 4))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Zona", DocfaInfoField.Tipo.Alfanumerico, 5))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Categoria", DocfaInfoField.Tipo.Alfanumerico, 6))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Classe", DocfaInfoField.Tipo.Alfanumerico, 7))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Consistenza", DocfaInfoField.Tipo.Numerico, 8))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Superficie", DocfaInfoField.Tipo.Numerico, 9))
        Tracciato_DC_DAT.Add(New DocfaInfoField("RenditaEuro", DocfaInfoField.Tipo.Numerico, 10))
        Tracciato_DC_DAT.Add(New DocfaInfoField("PartitaSpeciale", DocfaInfoField.Tipo.Alfanumerico, 11))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Lotto", DocfaInfoField.Tipo.Alfanumerico, 12))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Edificio", DocfaInfoField.Tipo.Alfanumerico, 13))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Scala", DocfaInfoField.Tipo.Alfanumerico, 14))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Interno1", DocfaInfoField.Tipo.Alfanumerico, 15))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Interno2", DocfaInfoField.Tipo.Alfanumerico, 16))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano1", DocfaInfoField.Tipo.Alfanumerico, 17))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano2", DocfaInfoField.Tipo.Alfanumerico, 18))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano3", DocfaInfoField.Tipo.Alfanumerico, 19))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano4", DocfaInfoField.Tipo.Alfanumerico, 20))
        Tracciato_DC_DAT.Add(New DocfaInfoField("SezioneUrbana", DocfaInfoField.Tipo.Alfanumerico, 21))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Foglio", DocfaInfoField.Tipo.Alfanumerico, 22))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Numero", DocfaInfoField.Tipo.Alfanumerico, 23))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Denominatore", DocfaInfoField.Tipo.Numerico, 24))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Subalterno", DocfaInfoField.Tipo.Alfanumerico, 25))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Edificialita", DocfaInfoField.Tipo.Alfanumerico, 26))
        Tracciato_DC_DAT.Add(New DocfaInfoField("PresenzaGraffati", DocfaInfoField.Tipo.Alfanumerico, 27))

        Tracciato_DC_DAT.Add(New DocfaInfoField("Toponimo", DocfaInfoField.Tipo.Alfanumerico, 28))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Indirizzo", DocfaInfoField.Tipo.Alfanumerico, 29))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Civico1", DocfaInfoField.Tipo.Alfanumerico, 30))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Civico2", DocfaInfoField.Tipo.Alfanumerico, 31))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Civico3", DocfaInfoField.Tipo.Alfanumerico, 32))
        Tracciato_DC_DAT.Add(New DocfaInfoField("PresenzaUlterioriIndirizzi", DocfaInfoField.Tipo.Alfanumerico, 33))
    End Sub

    ''' <summary>
    ''' DM_PL.LIS layout starts at position 2; positions 0 and 1 are never read.
    ''' </summary>
    Public Sub InizializzaTracciato_DM_PL_LIS()
        Tracciato_DM_PL_LIS.Clear()
        'campi tipo 1
        'campi posizionali con separatore "|"
        'campo 0 vuoto (mantengo la struttura delle altre tabelle)
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroUiuDatiMetrici", DocfaInfoField.Tipo.Numerico, 2))
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroUiuSchedePlanimetriche", DocfaInfoField.Tipo.Numerico, 3))

        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroRecordFileDM", DocfaInfoField.Tipo.Numerico, 4))
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroRecordFileSC", DocfaInfoField.Tipo.Numerico, 5))

        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroFileArchivioPL", DocfaInfoField.Tipo.Numerico, 6))
    End Sub

    ''' <summary>
    ''' DM.DAT layout covering positions 0-9, with fIDDocfa listed first as in DC.DAT.
    ''' </summary>
    Public Sub InizializzaTracciato_DM_DAT()
        Tracciato_DM_DAT.Clear()
        'campi tipo 1
        Tracciato_DM_DAT.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 3))

        Tracciato_DM_DAT.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_DM_DAT.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Alfanumerico, 2))
        Tracciato_DM_DAT.Add(New DocfaInfoField("DataRegistrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 4))
        Tracciato_DM_DAT.Add(New DocfaInfoField("ProgressivoPoligono", DocfaInfoField.Tipo.Numerico, 5))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoSuperficie", DocfaInfoField.Tipo.Numerico, 6))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoAmbiente", DocfaInfoField.Tipo.Alfanumerico, 7))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoAltezza", DocfaInfoField.Tipo.Numerico, 8))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoAltezzaMax", DocfaInfoField.Tipo.Numerico, 9))
    End Sub

    ''' <summary>
    ''' SC.DAT layout covering positions 0-8; NomeFilePlanimetrico is the only field built with the
    ''' five-argument constructor.
    ''' </summary>
    Public Sub InizializzaTracciato_SC_DAT()
        Tracciato_SC_DAT.Clear()
        'campi tipo 1
        Tracciato_SC_DAT.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 3))

        Tracciato_SC_DAT.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_SC_DAT.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Alfanumerico, 2))
        Tracciato_SC_DAT.Add(New DocfaInfoField("DataRegistrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 4))
        Tracciato_SC_DAT.Add(New DocfaInfoField("NomeFilePlanimetrico", DocfaInfoField.Tipo.Alfanumerico, 5, 0, False))
        Tracciato_SC_DAT.Add(New DocfaInfoField("NumeroScheda", DocfaInfoField.Tipo.Numerico, 6))
        Tracciato_SC_DAT.Add(New DocfaInfoField("Formato", DocfaInfoField.Tipo.Alfanumerico, 7))
        Tracciato_SC_DAT.Add(New DocfaInfoField("Scala", DocfaInfoField.Tipo.Numerico, 8))
    End Sub

    ''' <summary>
    ''' Property identifier layout at positions 0-7; here IdentificativoImmobile is numeric, unlike
    ''' the text field of the same name in the DAT layouts.
    ''' </summary>
    Public Sub InizializzaTracciato_ImportCartelleImmobili()
        Tracciato_ImportCartelleImmobili.Clear()
        'campi tipo 1
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Numerico, 2))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("SezioneUrbana", DocfaInfoField.Tipo.Alfanumerico, 3))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Foglio", DocfaInfoField.Tipo.Alfanumerico, 4))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Numero", DocfaInfoField.Tipo.Alfanumerico, 5))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Denominatore", DocfaInfoField.Tipo.Numerico, 6))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Subalterno", DocfaInfoField.Tipo.Alfanumerico, 7))
    End Sub

    ''' <summary>
    ''' Plan-sheet layout at positions 0-14, with DataPresentazione read as a day-month-year date.
    ''' </summary>
    Public Sub InizializzaTracciato_ImportCartellePlanimetrie()
        Tracciato_ImportCartellePlanimetrie.Clear()
        'campi tipo 1
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Numerico, 2))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("IdentificativoScheda", DocfaInfoField.Tipo.Numerico, 3))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("ProgressivoScheda", DocfaInfoField.Tipo.Numerico, 4))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("TipoRecord", DocfaInfoField.Tipo.Alfanumerico, 5))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("DataPresentazione", DocfaInfoField.Tipo.DataGGMMAAAA, 6))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("TipoNota", DocfaInfoField.Tipo.Alfanumerico, 7))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("NumeroNota", DocfaInfoField.Tipo.Alfanumerico, 8))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("AnnoNota", DocfaInfoField.Tipo.Numerico, 9))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("CategoriaImmobile", DocfaInfoField.Tipo.Alfanumerico, 10))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("NumeroSceda", DocfaInfoField.Tipo.Numerico, 11))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("PreScheda", DocfaInfoField.Tipo.Numerico, 12))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("FormatoAcquisizione", DocfaInfoField.Tipo.Alfanumerico, 13))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("Scala", DocfaInfoField.Tipo.Numerico, 14))
    End Sub

    ''' <summary>
    ''' Identifier and room layout at positions 0-9; TipoRecord is numeric here, while the
    ''' planimetrie layout reads it as text.
    ''' </summary>
    Public Sub InizializzaTracciato_ImportCartelleIdentificativi()
        Tracciato_ImportCartelleIdentificativi.Clear()
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Numerico, 2))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("IdentificativoScheda", DocfaInfoField.Tipo.Numerico, 3))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Progressivo", DocfaInfoField.Tipo.Numerico, 4))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("TipoRecord", DocfaInfoField.Tipo.Numerico, 5))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Superficie", DocfaInfoField.Tipo.Numerico, 6))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Ambiente", DocfaInfoField.Tipo.Alfanumerico, 7))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Altezza", DocfaInfoField.Tipo.Numerico, 8))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("AltezzaMAX", DocfaInfoField.Tipo.Numerico, 9))
    End Sub


End Class
