Imports Orm
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports System.ComponentModel


Partial Public Class DocfaImport

#Region "Costanti"
    ''' <summary>
    ''' Root folder under the configured PathFile where each import gets its own subfolder named
    ''' after its IDImport, for example PathFile\Archivio\42.
    ''' </summary>
    Public Const NOME_CARTELLA_ARCHIVIO = "Archivio"
    ''' <summary>
    ''' Subfolder of an import's archive folder that receives the floor-plan image files extracted
    ''' or moved by EseguiImportFile.
    ''' </summary>
    Public Const NOME_CARTELLA_IMMAGINI_PLANIMETRIE = "Planimetrie"
    ''' <summary>
    ''' Appended to each image file name rather than replacing its extension, so a file "PL.001"
    ''' becomes "PL.001.tif".
    ''' </summary>
    Public Const ESTENSIONE_IMMAGINI_PLANIMETRICHE = ".tif"
    Public Const INDICE_CARETTERE_ID_TRACCIATO_DOC_DAT = 16
    ''' <summary>
    ''' Pipe-separated field count that routes a .DAT line to ImportCartellePlanimetrie in
    ''' EseguiImportCartella: a line with 15 "|" separators splits into 16 parts and matches.
    ''' </summary>
    Public Const TRACCIATO_IMPORT_CARTELLE_PLANIMETRIE = 16
#End Region

#Region "Tracciati"

    'Tracciato DOC
    Private Tracciato_DOC_LIS As New List(Of DocfaInfoField)

    'Generali _ tracciati
    Private Tracciato_DOC_DAT_DatiGenerali As New List(Of DocfaInfoField)
    ''' <summary>
    ''' These DAT layouts are not read directly by the import methods; SettaTracciatoDocfa hands one
    ''' of them out according to a record-type character.
    ''' </summary>
    Private Tracciato_DOC_DAT_Intestati As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_UnitaImmobiliari As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_UnitaImmobiliariIdentificativi As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_UtilitaComuni As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_UlterioriIndirizzi As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_BeniComuniNonCensibili As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_Annotazioni As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_DatiDichiarante As New List(Of DocfaInfoField)

    'Record _ tracciati
    Private Tracciato_DOC_DAT_RecordB As New List(Of DocfaInfoField)
    ''' <summary>
    ''' The RecordB to RecordR layouts are also chosen only through SettaTracciatoDocfa, by the
    ''' letters B, C, H, I, L, M, N, O, P, Q and R.
    ''' </summary>
    Private Tracciato_DOC_DAT_RecordC As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordH As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordI As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordL As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordM As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordN As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordO As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordP As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordQ As New List(Of DocfaInfoField)
    Private Tracciato_DOC_DAT_RecordR As New List(Of DocfaInfoField)

    ' Tracciato DC
    Private Tracciato_DC_LIS As New List(Of DocfaInfoField)
    ''' <summary>
    ''' The DC and DM_PL .LIS layouts are the ones ControllaFileNonImportato uses to build its
    ''' duplicate query.
    ''' </summary>
    Private Tracciato_DC_DAT As New List(Of DocfaInfoField)

    ' Tracciato DM_PL
    Private Tracciato_DM_PL_LIS As New List(Of DocfaInfoField)
    Private Tracciato_DM_DAT As New List(Of DocfaInfoField)

    ' Tracciato SC
    Private Tracciato_SC_DAT As New List(Of DocfaInfoField)

    ''' <summary>
    ''' Layouts for folder imports. EseguiImportCartella picks one by the number of "|"-separated
    ''' parts on each .DAT line, not by a record-type character.
    ''' </summary>
    Private Tracciato_ImportCartelleImmobili As New List(Of DocfaInfoField)
    Private Tracciato_ImportCartellePlanimetrie As New List(Of DocfaInfoField)
    Private Tracciato_ImportCartelleIdentificativi As New List(Of DocfaInfoField)
#End Region

#Region "Costruttori"
    ''' <summary>
    ''' The layouts must be filled before any check or import runs, because
    ''' ControllaFileNonImportato and EseguiImportCartella iterate them to build SQL; with empty
    ''' lists the queries would carry no field conditions or columns.
    ''' </summary>
    Public Sub New()
        InizializzaTracciati()
    End Sub
#End Region

#Region "Eventi"
    ''' <summary>
    ''' Raised with three strings as progress notices: the folder import passes the folder path as
    ''' the third, and the file import passes the file prefix as the second.
    ''' </summary>
    Public Event MessaggioImport As MessaggioImportDelegato
#End Region

#Region "Funzioni"
    ''' <summary>
    ''' Reduces a list of paths to distinct name prefixes: each path is stripped to its file name
    ''' and cut to its first TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI characters. A prefix is added
    ''' only when Fn.ListaRicerca returns False for it, so first-seen order is kept. A file name
    ''' shorter than that length makes Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function NomiFileImportDistinti(ByVal elencoFileNameParteIniziale() As String) As String()
        Dim nomiFileDistinto As New List(Of String)
        Dim nomeFile As String
        Dim nomeFileName As String
        For Each nomeFile In elencoFileNameParteIniziale
            nomeFileName = System.IO.Path.GetFileName(nomeFile)
            If Not Fn.ListaRicerca(nomiFileDistinto, nomeFileName.Substring(0, TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI)) Then
                nomiFileDistinto.Add(nomeFileName.Substring(0, TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI))
            End If
        Next
        Return nomiFileDistinto.ToArray

    End Function

#End Region

#Region "Metodi di controllo"
    ''' <summary>
    ''' Returns True only when at least three zips start with the prefix and, across all of them
    ''' together, entries named prefix_DOC, prefix_DC and prefix_DM are each found. The three flags
    ''' are never reset between zips, so each part may sit in a different archive.
    ''' </summary>
    Public Function ControllaFileCompleto(ByVal fileNameParteIniziale As String, ByVal path As String) As Boolean
        Dim IdentificativiTrovato As Boolean
        Dim PlanimetriaTrovato As Boolean
        Dim vFileInfo As New DirectoryInfo(path)

        ' The pattern is the prefix followed by anything, so prefix "ABC" matches "ABC_DOC.zip"
        ' and also "ABCD.zip".
        Dim vArrFiles() As System.IO.FileInfo = vFileInfo.GetFiles(fileNameParteIniziale & "*.zip")

        ' With fewer than three matching zips, for example two, False is returned without opening
        ' any archive.
        If vArrFiles.Length < 3 Then
            Return False
        End If
        Dim Ris As Boolean = False
        Dim vFile As IO.FileInfo
        IdentificativiTrovato = False
        PlanimetriaTrovato = False
        For Each vFile In vArrFiles
            Dim zip As New ZipFile(vFile.FullName)
            Dim entry As ZipEntry
            For Each entry In zip
                ' "_DOC" does not contain "_DC", so the DOC and DC checks cannot be satisfied by
                ' the same entry name.
                If entry.Name.Contains(fileNameParteIniziale & "_DOC") Then
                    Ris = True
                End If
                If entry.Name.Contains(fileNameParteIniziale & "_DC") Then
                    IdentificativiTrovato = True
                End If
                If entry.Name.Contains(fileNameParteIniziale & "_DM") Then
                    PlanimetriaTrovato = True
                End If
            Next
            zip.Close()
        Next
        If Ris And IdentificativiTrovato And PlanimetriaTrovato Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Unpacks the zips into a scratch folder and reads only the first line of the DOC, DC and
    ''' DM_PL .LIS files. Each layout field becomes an equality condition on ImportDocfa. Returns
    ''' False and sets IDImport when a File-type import with the same values exists; otherwise
    ''' returns True and leaves IDImport untouched.
    ''' </summary>
    Public Function ControllaFileNonImportato(ByVal fileNameParteIniziale As String, ByVal path As String, ByRef IDImport As String) As Boolean
        Dim folderDati As String = LicenseManager.ProductConfiguration.Current.PathFile & "\Controllo"
        Dim Qry As String = "SELECT IDImport FROM ImportDocfa WHERE 1=1 "
        Dim dt As DataTable = Nothing
        ' The scratch folder is wiped first because the delete at the end is skipped when an
        ' exception is thrown, so files from a failed earlier check could otherwise be matched.
        If Directory.Exists(folderDati) Then Directory.Delete(folderDati, True)
        Directory.CreateDirectory(folderDati)
        Dim vFileInfo As New DirectoryInfo(path)
        Dim vArrFiles() As System.IO.FileInfo = vFileInfo.GetFiles(fileNameParteIniziale & "*.zip")

        For Each vFile As System.IO.FileInfo In vArrFiles
            Dim unzip As New FastZip
            unzip.ExtractZip(vFile.FullName, folderDati, "")
        Next

        vFileInfo = New DirectoryInfo(folderDati)
        vArrFiles = vFileInfo.GetFiles(fileNameParteIniziale & "*.LIS")
        For Each vFile As System.IO.FileInfo In vArrFiles
            If vFile.Name.Contains("_DOC") Then
                ' The reader opens the fixed name prefix_DOC.LIS, not vFile itself; the Exit While
                ' below limits reading to the first line.
                Using Sr As New StreamReader(folderDati & "\" & fileNameParteIniziale & "_DOC.LIS")
                While Not Sr.EndOfStream
                    Dim stringaTemp As String = Sr.ReadLine
                    For Each field As DocfaInfoField In Tracciato_DOC_LIS
                        ' DOC values come from OttieniValoreDB, while DC and DM_PL values below
                        ' are split on "|" by OttieniValorePosizionaleDB; both pass True as the
                        ' second argument.
                        Qry &= " AND " & field.Nome & " = " & field.OttieniValoreDB(stringaTemp, True)
                    Next
                    Exit While
                End While
                End Using
            ElseIf vFile.Name.Contains("_DC") Then
                Using Sr As New StreamReader(folderDati & "\" & fileNameParteIniziale & "_DC.LIS")
                While Not Sr.EndOfStream
                    Dim stringaTemp As String = Sr.ReadLine
                    For Each field As DocfaInfoField In Tracciato_DC_LIS
                        Qry &= " AND " & field.Nome & " = " & field.OttieniValorePosizionaleDB(stringaTemp, True, "|")
                    Next
                    Exit While
                End While
                End Using
            ElseIf vFile.Name.Contains("_DM_PL") Then
                Using Sr As New StreamReader(folderDati & "\" & fileNameParteIniziale & "_DM_PL.LIS")
                While Not Sr.EndOfStream
                    Dim stringaTemp As String = Sr.ReadLine
                    For Each field As DocfaInfoField In Tracciato_DM_PL_LIS
                        Qry &= " AND " & field.Nome & " = " & field.OttieniValorePosizionaleDB(stringaTemp, True, "|")
                    Next
                    Exit While
                End While
                End Using
            End If
        Next

        ' Restricts matches to File-type imports; rows inserted by EseguiImportCartella carry the
        ' Cartella type and never count as duplicates here.
        Qry &= " AND fIDTipoImport=" & DBDocfa.fNum(CInt(DocfaImport.TipoImport.File).ToString)
        'Eseguo 
        DBDocfa.ExecQry(Qry, dt)

        Directory.Delete(folderDati, True)
        If dt.Rows.Count > 0 Then
            ' Only the first matching IDImport is returned when several imports share the same
            ' values.
            IDImport = dt.Rows(0)(0).ToString
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs the completeness check before the duplicate check, so an incomplete set is reported as
    ''' FileMancanti without anything being extracted. Any exception from either step becomes
    ''' FileNonImportabile. IDImport is filled only on the Importato path.
    ''' </summary>
    Public Function ControllaFile(ByRef IDImport As String, ByVal fileNameIniziale As String, ByVal path As String) As StatoControllo
        Dim ris As StatoControllo
        Try
            If Not ControllaFileCompleto(fileNameIniziale, path) Then
                Return DocfaImport.StatoControllo.FileMancanti
            End If
            If Not ControllaFileNonImportato(fileNameIniziale, path, IDImport) Then
                Return DocfaImport.StatoControllo.Importato
            End If
            ris = StatoControllo.Ok
        Catch ex As Exception
            ris = StatoControllo.FileNonImportabile
        End Try

        Return ris
    End Function

#End Region

#Region "Metodi di importazione"
    ''' <summary>
    ''' TipoImport values other than File and Cartella fall through the Select and do nothing.
    ''' </summary>
    Public Sub EseguiImport(ByVal path As String, ByVal nomeFileIniziale As String, tipImp As TipoImport)
        Select Case tipImp
            Case DocfaImport.TipoImport.File
                EseguiImportFile(path, nomeFileIniziale)
            Case DocfaImport.TipoImport.Cartella
                EseguiImportCartella(path)
        End Select
    End Sub

    ''' <summary>
    ''' Esegue l'import dei file docfa presenti nel percorso indicato
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="nomeFileIniziale"></param>
    ''' <remarks></remarks>
    Public Sub EseguiImportFile(ByVal path As String, ByVal nomeFileIniziale As String)
        ' The whole DB import shares one connection and transaction. Files extracted on disk are
        ' not removed when the transaction rolls back.
        Dim Dbc As Common.DbConnection = DBDocfa.OttieniConnesione
        Dim Dbt As Common.DbTransaction = Dbc.BeginTransaction
        Dim lngIDFile As String
        Dim Qry As String
        Try

            RaiseEvent MessaggioImport("Estrazione archivio in corso", nomeFileIniziale, "")
            ' The ID is fetched without the transaction and names both the archive folder and the
            ' rows written by the three import steps.
            lngIDFile = DBDocfa.ProssimoID("IDImport", "ImportDocfa")
            Dim folderDest As String = LicenseManager.ProductConfiguration.Current.PathFile & "\" & NOME_CARTELLA_ARCHIVIO & "\" & lngIDFile
            ' Wiping an existing folder with this ID keeps files from an earlier failed run with
            ' the same ID out of the image and DAT processing.
            If Directory.Exists(folderDest) Then Directory.Delete(folderDest, True)
            Directory.CreateDirectory(folderDest)

            'Estrazione archivio
            Dim folderZip As New DirectoryInfo(path)
            Dim vArrFiles() As System.IO.FileInfo = folderZip.GetFiles(nomeFileIniziale & "*.zip")
            For Each vFile As System.IO.FileInfo In vArrFiles
                Dim unzip As New FastZip
                unzip.ExtractZip(vFile.FullName, folderDest, "")
            Next

            'Preparo cartella per file planimetrici
            Directory.CreateDirectory(LicenseManager.ProductConfiguration.Current.PathFile & "\" & NOME_CARTELLA_ARCHIVIO & "\" & lngIDFile & "\" & NOME_CARTELLA_IMMAGINI_PLANIMETRIE)

            'Dezipport immagini planimetriche
            folderZip = New DirectoryInfo(folderDest)
            ' Nested zips left by the first extraction are unpacked into the image folder and
            ' deleted. Zero-length ones are skipped and stay in the archive folder.
            vArrFiles = folderZip.GetFiles(nomeFileIniziale & "*.zip")
            For Each vFile As FileInfo In vArrFiles
                If vFile.Length = 0 Then Continue For
                Dim unzip As New FastZip
                unzip.ExtractZip(vFile.FullName, folderDest & "\" & NOME_CARTELLA_IMMAGINI_PLANIMETRIE, "")
                File.Delete(vFile.FullName)
            Next

            'Aggiungo estensione immagini planimetriche
            folderZip = New DirectoryInfo(folderDest & "\" & NOME_CARTELLA_IMMAGINI_PLANIMETRIE)
            vArrFiles = folderZip.GetFiles()
            For Each vFile As FileInfo In vArrFiles
                ' This rename must run before the "*.0**" files are moved in below; otherwise
                ' those would get ".tif" twice, e.g. "PL.001.tif.tif".
                vFile.MoveTo(vFile.FullName & ESTENSIONE_IMMAGINI_PLANIMETRICHE)
            Next

            folderZip = New DirectoryInfo(folderDest)
            ' Files whose extension starts with 0, such as "PL.001", are moved loose into the
            ' image folder with ".tif" appended.
            vArrFiles = folderZip.GetFiles("*.0**")
            For Each vFile As FileInfo In vArrFiles
                vFile.MoveTo(folderDest & "\" & NOME_CARTELLA_IMMAGINI_PLANIMETRIE & "\" & vFile.Name & DocfaImport.ESTENSIONE_IMMAGINI_PLANIMETRICHE)
            Next

            'Elaborazione file archivio DOC
            ImportDocfa(nomeFileIniziale, lngIDFile, Dbc, Dbt)
            ' The three import steps run in sequence on the same transaction, so a failure in any
            ' of them undoes all rows they wrote.
            ImportDaticensuari(nomeFileIniziale, lngIDFile, Dbc, Dbt)
            'Elaborazione file archivio DM_PL

            ImportPlanimetrie(nomeFileIniziale, lngIDFile, Dbc, Dbt)
            'Apply changes
            Qry = "UPDATE Sincronizzazione SET Stato=0"
            ' Resets Stato on every Sincronizzazione row inside the import transaction, so the
            ' reset is undone together with the import if the commit is not reached.
            DBDocfa.ExecQry(Qry, Dbc, Dbt)
            'Commit se è andato tutto bene
            Dbt.Commit()

            Dbt.Dispose()
            Dbc.Dispose()

        Catch ex As Exception
            ' Rollback, disposal and rethrow let the caller's exception handling see the failure
            ' while no rows from this import stay in the database.
            Dbt.Rollback()
            Dbt.Dispose()
            Dbc.Dispose()
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Imports loose .DAT files from a folder into the ImportCartelle tables under one new
    ''' ImportDocfa row of type Cartella. Every line is routed by its field count. The "*.0**" files
    ''' are copied afterwards, all in one transaction.
    ''' </summary>
    Public Sub EseguiImportCartella(ByVal path As String)
        Dim Dbc As Common.DbConnection = DBDocfa.OttieniConnesione
        Dim s, Cmd, CmdV As String
        Dim Dbt As Common.DbTransaction = Dbc.BeginTransaction
        Dim lngIDFile As String
        s = ""
        CmdV = ""
        Try
            RaiseEvent MessaggioImport("Inizio import", "", path)

            lngIDFile = DBDocfa.ProssimoID("IDImport", "ImportDocfa")

            Dim folderDest As String = LicenseManager.ProductConfiguration.Current.PathFile & "\" & NOME_CARTELLA_ARCHIVIO & "\" & lngIDFile
            If Directory.Exists(folderDest) Then Directory.Delete(folderDest, True)
            Directory.CreateDirectory(folderDest)

            ' The parent row is inserted first so every child row below can reference lngIDFile
            ' through fIDImport.
            Cmd = "  INSERT INTO ImportDocfa(IDImport,fIDTipoImport)"
            Cmd &= " VALUES (" & DBDocfa.fNum(lngIDFile) & "," & DBDocfa.fNum(CInt(DocfaImport.TipoImport.Cartella).ToString) & ")"
            DBDocfa.ExecQry(Cmd, Dbc, Dbt)

            'Importo dati
            Dim cartellaFile As New DirectoryInfo(path)

            Dim datFiles() As IO.FileInfo = cartellaFile.GetFiles("*.DAT")
            ' With no .DAT files, the rollback removes the parent row, but the archive folder
            ' already created stays on disk.
            If datFiles.Length = 0 Then
                Throw New Exception("La cartella non contiene file importabili")
            End If

            For Each datFile As FileInfo In datFiles
                Dim pathDest As String = folderDest & "\" & datFile.Name
                ' The destination folder was just recreated and names within one source folder are
                ' unique, so File.Copy does not hit an existing file here.
                File.Copy(datFile.FullName, pathDest)
                Dim Sr As New StreamReader(pathDest)
                Dim contatore As Integer
                Dim fields As List(Of DocfaInfoField) = Nothing
                Try
                While Not Sr.EndOfStream
                    Dim stringaTemp As String = Sr.ReadLine
                    ' The number of "|"-separated parts decides the table: "a|b|c" gives 3. If two
                    ' TRACCIATO constants were equal, Select Case would always take the first
                    ' matching Case.
                    contatore = stringaTemp.Split(CChar("|")).Length
                    Select Case contatore
                        Case DocfaImport.TRACCIATO_IMPORT_CARTELLE_IMMOBILI
                            s = "  INSERT INTO ImportCartelleImmobili (IDImportCartelleImmobili,fIDImport"
                            ' Dbc and Dbt are passed so the ID lookup runs within the import's
                            ' transaction, where rows inserted for earlier lines are visible.
                            CmdV = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDImportCartelleImmobili", "ImportCartelleImmobili", Dbc, Dbt)) & "," & DBDocfa.fNum(lngIDFile)
                            fields = Tracciato_ImportCartelleImmobili
                        Case DocfaImport.TRACCIATO_IMPORT_CARTELLE_PLANIMETRIE
                            s = "  INSERT INTO ImportCartellePlanimetrie (IDImportCartellePlanimetrie,fIDImport"
                            CmdV = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDImportCartellePlanimetrie", "ImportCartellePlanimetrie", Dbc, Dbt)) & "," & DBDocfa.fNum(lngIDFile)
                            fields = Tracciato_ImportCartellePlanimetrie
                        Case DocfaImport.TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI
                            s = "  INSERT INTO ImportCartelleIdentificativi (IDImportCartelleIdentificativi,fIDImport"
                            CmdV = " VALUES (" & DBDocfa.fNum(DBDocfa.ProssimoID("IDImportCartelleIdentificativi", "ImportCartelleIdentificativi", Dbc, Dbt)) & "," & DBDocfa.fNum(lngIDFile)
                            fields = Tracciato_ImportCartelleIdentificativi
                        Case Else
                            ' Lines whose part count matches no layout are skipped; a blank line
                            ' splits into one part and is skipped unless a constant equals 1.
                            Continue While
                    End Select
                    ' Column names and values come from the same layout list in the same order, so
                    ' the INSERT stays aligned. Values use False as the second argument, unlike
                    ' the duplicate check.
                    For Each field As DocfaInfoField In fields
                        s &= "," & field.Nome
                        CmdV &= "," & field.OttieniValorePosizionaleDB(stringaTemp, False, "|")
                    Next
                    ' Produces, for one field, "INSERT INTO ImportCartelleImmobili
                    ' (IDImportCartelleImmobili,fIDImport,Campo) VALUES (n,id,v)".
                    Cmd = s & ")" & CmdV & ")"
                    DBDocfa.ExecQry(Cmd, Dbc, Dbt)
                End While

                Finally
                ' Closing in Finally releases the copied file even when an insert throws and the
                ' outer handler rolls back.
                Sr.Close()
                End Try
            Next

            'Referenziazione immagini planimetriche
            cartellaFile = New DirectoryInfo(path)
            ' Unlike the file import, these images are copied rather than moved, keep their names
            ' without ".tif" and go to the archive root, not the Planimetrie subfolder.
            datFiles = cartellaFile.GetFiles("*.0**")

            For Each datFile As FileInfo In datFiles
                datFile.CopyTo(folderDest & "\" & datFile.Name)
            Next

            ' The commit comes after the image copies, so a copy failure also rolls back every
            ' inserted row.
            Dbt.Commit()
        Catch ex As Exception
            Dbt.Rollback()
            Throw ex
        Finally
            Dbt.Dispose()
            Dbc.Dispose()
        End Try
    End Sub
#End Region

#Region "funzioni di controllo"
    ''' <summary>
    ''' Maps one record-type character to a target table, its ID column and a field layout through
    ''' the ByRef arguments. Returns True when the character is known. For unknown characters, such
    ''' as "7", which has no Case, it returns False and leaves the ByRef arguments as they were.
    ''' </summary>
    Public Function SettaTracciatoDocfa(ByVal carIDTracciato As String, ByRef tracciatoUtilizzare As List(Of DocfaInfoField), ByRef nomeTabellaUtilizzare As String, ByRef nomeIDTabella As String) As Boolean

        Select Case carIDTracciato
            Case "1"
                nomeTabellaUtilizzare = "DatiGenerali"
                nomeIDTabella = "IDDatiGenerali"
                tracciatoUtilizzare = Tracciato_DOC_DAT_DatiGenerali
            Case "2"
                nomeTabellaUtilizzare = "Intestati"
                nomeIDTabella = "IDIntestati"
                tracciatoUtilizzare = Tracciato_DOC_DAT_Intestati
            Case "3"
                nomeTabellaUtilizzare = "UnitaImmobiliari"
                nomeIDTabella = "IDUnitaImmobiliari"
                tracciatoUtilizzare = Tracciato_DOC_DAT_UnitaImmobiliari
            Case "4"
                ' The ID column here is the abbreviated IDUnitaImmobiliariIC rather than "ID" plus
                ' the table name, unlike every other case.
                nomeTabellaUtilizzare = "UnitaImmobiliariIdentificativiCatastali"
                nomeIDTabella = "IDUnitaImmobiliariIC"
                tracciatoUtilizzare = Tracciato_DOC_DAT_UnitaImmobiliariIdentificativi
            Case "5"
                nomeTabellaUtilizzare = "UtilitaComuni"
                nomeIDTabella = "IDUtilitaComuni"
                tracciatoUtilizzare = Tracciato_DOC_DAT_UtilitaComuni
            Case "6"
                nomeTabellaUtilizzare = "UlterioriIndirizzi"
                nomeIDTabella = "IDUlterioriIndirizzi"
                tracciatoUtilizzare = Tracciato_DOC_DAT_UlterioriIndirizzi
            Case "8"
                nomeTabellaUtilizzare = "BeniComuniNonCensibili"
                nomeIDTabella = "IDBeniComuniNonCensibili"
                tracciatoUtilizzare = Tracciato_DOC_DAT_BeniComuniNonCensibili
            Case "9"
                nomeTabellaUtilizzare = "Annotazioni"
                nomeIDTabella = "IDAnnotazioni"
                tracciatoUtilizzare = Tracciato_DOC_DAT_Annotazioni
            Case "A"
                nomeTabellaUtilizzare = "DatiDichiarante"
                nomeIDTabella = "IDDatiDichiarante"
                tracciatoUtilizzare = Tracciato_DOC_DAT_DatiDichiarante
            Case "B"
                nomeTabellaUtilizzare = "RecordB"
                nomeIDTabella = "IDRecordB"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordB
            Case "C"
                nomeTabellaUtilizzare = "RecordC"
                nomeIDTabella = "IDRecordC"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordC
            Case "H"
                nomeTabellaUtilizzare = "RecordH"
                nomeIDTabella = "IDRecordH"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordH
            Case "I"
                nomeTabellaUtilizzare = "RecordI"
                nomeIDTabella = "IDRecordI"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordI
            Case "L"
                nomeTabellaUtilizzare = "RecordL"
                nomeIDTabella = "IDRecordL"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordL
            Case "M"
                nomeTabellaUtilizzare = "RecordM"
                nomeIDTabella = "IDRecordM"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordM
            Case "N"
                nomeTabellaUtilizzare = "RecordN"
                nomeIDTabella = "IDRecordN"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordN
            Case "O"
                nomeTabellaUtilizzare = "RecordO"
                nomeIDTabella = "IDRecordO"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordO
            Case "P"
                nomeTabellaUtilizzare = "RecordP"
                nomeIDTabella = "IDRecordP"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordP
            Case "Q"
                nomeTabellaUtilizzare = "RecordQ"
                nomeIDTabella = "IDRecordQ"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordQ
            Case "R"
                nomeTabellaUtilizzare = "RecordR"
                nomeIDTabella = "IDRecordR"
                tracciatoUtilizzare = Tracciato_DOC_DAT_RecordR
            Case Else
                Return False
        End Select
        Return True
    End Function
#End Region

End Class
