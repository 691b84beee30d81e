' Loads a set of text files from the archive folder of one import into database tables, inside the
' caller's connection and transaction. Each file line becomes an INSERT, or an UPDATE of the
' ImportDocfa header row, built by walking a layout list of DocfaInfoField and appending each
' field's column name and the value it extracts from the line. ImportDocfa writes the header from
' _DOC.LIS, then imports every .DAT file without an underscore in its name, then runs
' AggregaIntestatari on those rows. ImportDaticensuari and ImportPlanimetrie fill the remaining
' header columns and the detail tables, linking rows through fIDImportIDDocfa in the form
' IDImport-identifier. The layout lists must be built by the InizializzaTracciato methods first,
' and each step raises MessaggioImport for progress.
Imports System.Data.OleDb
Imports System.Data.Common
Imports LicenseManager

Partial Public Class DocfaImport
#Region "Import file Docfa"

    Public Sub ImportDocfa(ByVal nomeFileIniziale As String, ByVal IDImport As String, ByVal conn As Data.Common.DbConnection, ByVal trans As Data.Common.DbTransaction)

        ' Every file of one import sits in its own folder. For example, a configured base "D" and
        ' IDImport "12" give "D\Archivio\12\", and nomeFileIniziale is put in front of each fixed
        ' suffix.
        Dim PathFile As String = ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\"
        Dim FileReader As IO.StreamReader = Nothing
        Dim ID As String
        Dim FieldsQry As String
        Dim ValuesQry As String
        Dim qryExists As String
        Dim Codice As String
        Dim fiInfo As IO.FileInfo
        Dim Riga As String
        Dim InfoField As DocfaInfoField

        RaiseEvent MessaggioImport("Passo 1 - Import file " & nomeFileIniziale & "_DOC.LIS", nomeFileIniziale, "")


        'import DOC.LIS
        Try
            ' The column list and the VALUES list grow in the same loop, one name and one value
            ' per field, so their positions stay aligned. The header row always starts with
            ' fIDTipoImport set to 0.
            FieldsQry = "  INSERT INTO ImportDocfa(IDImport,fIDTipoImport"
            ValuesQry = " VALUES (" & Dichiarazioni.DBDocfa.fNum(IDImport) & "," & Dichiarazioni.DBDocfa.fNum(0.ToString)

            FileReader = New IO.StreamReader(PathFile & nomeFileIniziale & "_DOC.LIS")
            ' Only the first line of _DOC.LIS is used, because Exit While leaves the loop after
            ' that line's single INSERT. An empty file inserts nothing.
            While Not FileReader.EndOfStream
                Riga = FileReader.ReadLine
                For Each InfoField In Tracciato_DOC_LIS
                    FieldsQry &= "," & InfoField.Nome
                    ValuesQry &= "," & InfoField.OttieniValoreDB(Riga, False)
                Next
                Dichiarazioni.DBDocfa.ExecQry(FieldsQry & ")" & ValuesQry & ")", conn, trans)
                Exit While
            End While
            FileReader.Close()

        Catch ex As Exception
            ' The reader is Nothing when opening the file itself failed, so it is closed only if
            ' it exists. The error is then rethrown with the file name in front of the message.
            If FileReader IsNot Nothing Then FileReader.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DOC.LIS: " & ex.Message)
        End Try

        Dim dir As New IO.DirectoryInfo(PathFile)
        Dim fileName As String = ""
        Dim Qry As String = String.Empty
        Dim ParteFisso As String = String.Empty
        Dim TracciatoDocfa As List(Of DocfaInfoField) = Nothing
        Dim CodiceFiscale As String = String.Empty
        Dim tot As Integer = 0
        Dim contFile As Integer = 0

        Try

            ' The files are counted in a first pass so that progress can be reported as "n di
            ' tot". Names with an underscore, such as the _DC.DAT, _DM.DAT and _SC.DAT files
            ' handled by the other import steps, are left out of both the count and the import.
            For Each fiInfo In dir.GetFiles("*.DAT")
                If Not IO.Path.GetFileNameWithoutExtension(fiInfo.FullName).Contains("_") Then
                    tot += 1
                End If
            Next
            For Each fiInfo In dir.GetFiles("*.DAT")
                fileName = IO.Path.GetFileNameWithoutExtension(fiInfo.FullName)
                If Not fileName.Contains("_") Then
                    contFile += 1
                    RaiseEvent MessaggioImport("Passo 1 - Import file " & IO.Path.GetFileName(fiInfo.FullName) & " (" & contFile & " di " & tot & ")", nomeFileIniziale, "")
                    ' This variable holds only the file name with its extension. It is used to
                    ' name the failing file in the error message.
                    CodiceFiscale = IO.Path.GetFileName(fiInfo.FullName)
                    ' The link key is the import id and the file name joined by a hyphen. For
                    ' example, import 12 and file ABC.DAT give "12-ABC". Rows loaded from the _DC,
                    ' _DM and _SC files build the same kind of key, and AggregaIntestatari matches
                    ' rows on it.
                    ID = IDImport & "-" & fileName


                    FileReader = New IO.StreamReader(fiInfo.FullName)
                    While Not FileReader.EndOfStream
                        Riga = FileReader.ReadLine
                        ' The 17th character of each line (index 16) is the record code that picks
                        ' the target table. A line shorter than 17 characters throws here, and
                        ' that aborts the import through the Catch below.
                        Codice = Riga.Substring(16, 1)
                        'ritorna true se il codice è stato settato, e quindi anche tabella, tracciato e parte fissa della query
                        If SettaTracciatoDocfa(Codice, TracciatoDocfa, Qry, ParteFisso) = False Then Continue While

                        FieldsQry = "  INSERT INTO " & Qry & "(" & ParteFisso & ",fIDImport,fIDDocfa,fIDImportIDDocfa"
                        ' A new key is asked from ProssimoID for every line, within the same
                        ' transaction, so the rows inserted earlier in this loop are part of the
                        ' same transaction as the next lookup.
                        ValuesQry = " VALUES (" & Dichiarazioni.DBDocfa.fNum(Dichiarazioni.DBDocfa.ProssimoID(ParteFisso, Qry, conn, trans)) & "," & Dichiarazioni.DBDocfa.fNum(IDImport) & "," & Dichiarazioni.DBDocfa.fStr(fileName) & "," & Dichiarazioni.DBDocfa.fStr(ID)

                        For Each InfoField In TracciatoDocfa
                            FieldsQry &= "," & InfoField.Nome
                            ValuesQry &= "," & InfoField.OttieniValoreDB(Riga, False)
                        Next
                        qryExists = FieldsQry & ")" & ValuesQry & ")"
                        Dichiarazioni.DBDocfa.ExecQry(qryExists, conn, trans)

                    End While
                    FileReader.Close()
                End If
            Next
            ' This runs only after every .DAT file has been inserted, so it can read both the
            ' DatiGenerali and the Intestati rows of this import.
            AggregaIntestatari(IDImport, conn, trans)

        Catch ex As Exception

            FileReader.Close()
            ' The error is rethrown with the name of the .DAT file that was being read.
            Throw New Exception("Errore nell'import del file " & CodiceFiscale & ": " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Stores on each DatiGenerali row of an import the comma-joined names and tax codes of its
    ''' matching Intestati rows. The two strings are built in the same row order, so the nth name
    ''' and the nth code come from the same holder.
    ''' </summary>
    Public Sub AggregaIntestatari(ByVal IDImport As String, ByVal conn As Data.Common.DbConnection, ByVal trans As Data.Common.DbTransaction)
        Dim dtDatiGenerali As DataTable = Nothing
        Dim dtIntestati As DataTable = Nothing
        Dim qry As String
        qry = "  SELECT fIDImportIDDocfa "
        qry &= " FROM DatiGenerali "
        qry &= " WHERE fIDImport=" & Dichiarazioni.DBDocfa.fNum(IDImport)

        ' This fills dtDatiGenerali with the link keys of the rows that belong to this import.
        Dichiarazioni.DBDocfa.ExecQry(qry, dtDatiGenerali, conn, trans)

        Dim cf, den As String
        For Each rec As DataRow In dtDatiGenerali.Rows
            qry = "SELECT * FROM Intestati WHERE fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(rec("fIDImportIDDocfa").ToString)
            Dichiarazioni.DBDocfa.ExecQry(qry, dtIntestati, conn, trans)

            ' A row with no matching holders is left unchanged, which also keeps the Substring
            ' below away from an empty string.
            If dtIntestati.Rows.Count > 0 Then
                den = ""
                cf = ""
                For Each rec2 As DataRow In dtIntestati.Rows
                    den &= rec2("Denominazione").ToString & ","
                    cf &= rec2("CodiceFiscale").ToString & ","

                Next
                ' Each value gets a trailing comma in the loop, and it is cut off here. For
                ' example, holders "A" and "B" give "A,B," and then "A,B".
                den = den.Substring(0, den.Length - 1)
                cf = cf.Substring(0, cf.Length - 1)
                qry = "UPDATE DatiGenerali SET CFIntestatariAggregati=" & Dichiarazioni.DBDocfa.fStr(cf) & ",DenominazioneIntestatariAggregati=" & Dichiarazioni.DBDocfa.fStr(den) & " WHERE fIDImportIDDocfa=" & Dichiarazioni.DBDocfa.fStr(rec("fIDImportIDDocfa").ToString)
                Dichiarazioni.DBDocfa.ExecQry(qry, conn, trans)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Step 2 of the import. It copies the first line of _DC.LIS into the existing ImportDocfa
    ''' header row, then inserts every line of _DC.DAT into DatiCensuari.
    ''' </summary>
    Public Sub ImportDaticensuari(ByVal nomeFileIniziale As String, ByVal IDImport As String, ByVal conn As Data.Common.DbConnection, ByVal trans As Data.Common.DbTransaction)

        Dim PathFile As String = ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\"
        Dim qry As String
        Dim FieldsQry As String
        Dim ValuesQry As String
        Dim FileReader As IO.StreamReader = Nothing
        Dim Riga As String
        Dim InfoField As DocfaInfoField
        Dim FieldValue As String
        Dim idDocfa As String
        Dim prefIDDocfa As String

        'import DC.LIS
        Try
            RaiseEvent MessaggioImport("Passo 2 - Import file " & nomeFileIniziale & "_DC.LIS", nomeFileIniziale, "")

            FileReader = New IO.StreamReader(PathFile & nomeFileIniziale & "_DC.LIS")
            While Not FileReader.EndOfStream
                Riga = FileReader.ReadLine
                ' This is an UPDATE rather than an INSERT, so it relies on ImportDocfa having
                ' already inserted the header row with this IDImport.
                qry = "UPDATE ImportDocfa SET "
                For Each InfoField In Tracciato_DC_LIS
                    qry &= InfoField.Nome
                    ' Values are read by position between "|" separators, not by fixed columns as
                    ' in _DOC.LIS. Each pair ends with a comma.
                    qry &= "=" & InfoField.OttieniValorePosizionaleDB(Riga, False, "|") & ","
                Next
                ' The last trailing comma is dropped. For example, "SET A=1,B=2," becomes "SET
                ' A=1,B=2".
                qry = qry.Substring(0, qry.Length - 1)
                qry &= " WHERE IDImport=" & Dichiarazioni.DBDocfa.fNum(IDImport)
                Dichiarazioni.DBDocfa.ExecQry(qry, conn, trans)
                ' As with _DOC.LIS, only the first line of the file is applied.
                Exit While
            End While
            FileReader.Close()

        Catch ex As Exception
            If FileReader IsNot Nothing Then FileReader.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DC.LIS: " & ex.Message)
        End Try

        'import DC.DAT
        Try
            RaiseEvent MessaggioImport("Passo 2 - Import file " & nomeFileIniziale & "_DC.DAT", nomeFileIniziale, "")

            FileReader = New IO.StreamReader(PathFile & nomeFileIniziale & "_DC.DAT")
            While Not FileReader.EndOfStream
                Riga = FileReader.ReadLine
                'idImportDocfa
                prefIDDocfa = IDImport & "-"
                FieldsQry = "  INSERT INTO DatiCensuari (IDDatiCensuari,fIDImport"
                ' Every line of _DC.DAT becomes one DatiCensuari row, with a fresh IDDatiCensuari
                ' taken from ProssimoID.
                ValuesQry = " VALUES (" & Dichiarazioni.DBDocfa.fNum(Dichiarazioni.DBDocfa.ProssimoID("IDDatiCensuari", "DatiCensuari", conn, trans)) & "," & Dichiarazioni.DBDocfa.fNum(IDImport)
                For Each InfoField In Tracciato_DC_DAT

                    ' “Identificativo Domanda” che viene assunto in Tares come IDImportIDDocfa della tabella DatiCensuari
                    If InfoField.Nome = "fIDDocfa" Then
                        FieldValue = InfoField.OttieniValorePosizionaleDB(Riga, False, "|")
                        ' The DB-formatted value loses its first and last character, for example a
                        ' quoted '123' becomes 123. Joined to the prefix, this gives a key such as
                        ' "12-123".
                        idDocfa = FieldValue.Substring(1, FieldValue.Length - 2)
                        prefIDDocfa &= idDocfa
                        ' fIDImportIDDocfa is added just before fIDDocfa, so both columns are
                        ' inserted. The fIDDocfa value itself is written unchanged just below.
                        FieldsQry &= ",fIDImportIDDocfa"
                        ValuesQry &= "," & Dichiarazioni.DBDocfa.fStr(prefIDDocfa)
                    End If

                    FieldsQry &= "," & InfoField.Nome
                    ValuesQry &= "," & InfoField.OttieniValorePosizionaleDB(Riga, False, "|")
                Next
                qry = FieldsQry & ")" & ValuesQry & ")"
                Dichiarazioni.DBDocfa.ExecQry(qry, conn, trans)
            End While
            FileReader.Close()

        Catch ex As Exception
            FileReader.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DC.DAT: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Steps 3 and 4 of the import. The first line of _DM_PL.LIS updates the header row, then every
    ''' line of _DM.DAT goes into DatiMetrici and every line of _SC.DAT goes into Schede.
    ''' </summary>
    Public Sub ImportPlanimetrie(ByVal nomeFileIniziale As String, ByVal IDImport As String, ByVal conn As Data.Common.DbConnection, ByVal trans As Data.Common.DbTransaction)

        Dim PathFile As String = ProductConfiguration.Current.PathFile & "\Archivio\" & IDImport & "\"
        Dim qry As String
        Dim FieldsQry As String
        Dim ValuesQry As String
        Dim FileReader As IO.StreamReader = Nothing
        Dim Riga As String
        Dim InfoField As DocfaInfoField
        Dim FieldValue As String
        Dim idDocfa As String
        Dim prefIDDocfa As String


        'import DM_PL.LIS
        Try
            RaiseEvent MessaggioImport("Passo 3 - Import file " & nomeFileIniziale & "_DM_PL.LIS", nomeFileIniziale, "")

            FileReader = New IO.StreamReader(PathFile & nomeFileIniziale & "_DM_PL.LIS")
            While Not FileReader.EndOfStream
                Riga = FileReader.ReadLine
                ' As in ImportDaticensuari, this updates the header row that ImportDocfa created,
                ' and it uses only the first line of the file.
                qry = "UPDATE ImportDocfa SET "
                For Each InfoField In Tracciato_DM_PL_LIS
                    qry &= InfoField.Nome
                    qry &= "=" & InfoField.OttieniValorePosizionaleDB(Riga, False, "|") & ","
                Next
                qry = qry.Substring(0, qry.Length - 1)
                qry &= " WHERE IDImport=" & Dichiarazioni.DBDocfa.fNum(IDImport)
                Dichiarazioni.DBDocfa.ExecQry(qry, conn, trans)


                Exit While
            End While
            FileReader.Close()

        Catch ex As Exception
            If FileReader IsNot Nothing Then FileReader.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DM_PL.LIS: " & ex.Message)
        End Try

        'import DM.DAT
        Try
            RaiseEvent MessaggioImport("Passo 3 - Import file " & nomeFileIniziale & "_DM.DAT", nomeFileIniziale, "")

            FileReader = New IO.StreamReader(PathFile & nomeFileIniziale & "_DM.DAT")
            While Not FileReader.EndOfStream
                Riga = FileReader.ReadLine
                'idImportDocfa
                prefIDDocfa = IDImport & "-"
                FieldsQry = "  INSERT INTO DatiMetrici (IDDatiMetrici,fIDImport"
                ValuesQry = " VALUES (" & Dichiarazioni.DBDocfa.fNum(Dichiarazioni.DBDocfa.ProssimoID("IDDatiMetrici", "DatiMetrici", conn, trans)) & "," & Dichiarazioni.DBDocfa.fNum(IDImport)
                ' The key is built as in DC.DAT: the fIDDocfa value without its outer characters
                ' is added to "IDImport-" and stored as fIDImportIDDocfa.
                For Each InfoField In Tracciato_DM_DAT

                    ' “Identificativo Domanda” che viene assunto in Tares come IDImportIDDocfa della tabella DatiMetrici
                    If InfoField.Nome = "fIDDocfa" Then
                        FieldValue = InfoField.OttieniValorePosizionaleDB(Riga, False, "|")
                        idDocfa = FieldValue.Substring(1, FieldValue.Length - 2)
                        prefIDDocfa &= idDocfa
                        FieldsQry &= ",fIDImportIDDocfa"
                        ValuesQry &= "," & Dichiarazioni.DBDocfa.fStr(prefIDDocfa)
                    End If

                    FieldsQry &= "," & InfoField.Nome
                    ValuesQry &= "," & InfoField.OttieniValorePosizionaleDB(Riga, False, "|")
                Next
                qry = FieldsQry & ")" & ValuesQry & ")"
                Dichiarazioni.DBDocfa.ExecQry(qry, conn, trans)
            End While
            FileReader.Close()
        Catch ex As Exception
            FileReader.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_DM.DAT: " & ex.Message)
        End Try

        'import SC.DAT
        Try
            RaiseEvent MessaggioImport("Passo 4 - Import file " & nomeFileIniziale & "_SC.DAT", nomeFileIniziale, "")

            FileReader = New IO.StreamReader(PathFile & nomeFileIniziale & "_SC.DAT")
            While Not FileReader.EndOfStream
                Riga = FileReader.ReadLine
                'idImportDocfa
                prefIDDocfa = IDImport & "-"
                FieldsQry = "  INSERT INTO Schede (IDScheda,fIDImport"
                ValuesQry = " VALUES (" & Dichiarazioni.DBDocfa.fNum(Dichiarazioni.DBDocfa.ProssimoID("IDScheda", "Schede", conn, trans)) & "," & Dichiarazioni.DBDocfa.fNum(IDImport)
                ' Schede rows are linked to the header the same way, through the
                ' IDImport-identifier key built from the fIDDocfa field.
                For Each InfoField In Tracciato_SC_DAT

                    ' “Identificativo Domanda” che viene assunto in Tares come IDImportIDDocfa della tabella Schede
                    If InfoField.Nome = "fIDDocfa" Then
                        FieldValue = InfoField.OttieniValorePosizionaleDB(Riga, False, "|")
                        idDocfa = FieldValue.Substring(1, FieldValue.Length - 2)
                        prefIDDocfa &= idDocfa
                        FieldsQry &= ",fIDImportIDDocfa"
                        ValuesQry &= "," & Dichiarazioni.DBDocfa.fStr(prefIDDocfa)
                    End If

                    FieldsQry &= "," & InfoField.Nome
                    ValuesQry &= "," & InfoField.OttieniValorePosizionaleDB(Riga, False, "|")
                Next
                qry = FieldsQry & ")" & ValuesQry & ")"
                Dichiarazioni.DBDocfa.ExecQry(qry, conn, trans)
            End While
            FileReader.Close()
        Catch ex As Exception
            FileReader.Close()
            Throw New Exception("Errore nell'import del file " & nomeFileIniziale & "_SC.DAT: " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Tracciati docfa"
    ''' <summary>
    ''' This builds every layout list that the import methods loop over. It has to run before any
    ''' import, otherwise those loops have no fields to read.
    ''' </summary>
    Public Sub InizializzaTracciati()

        InizializzaTracciato_DOC_LIS()
        InizializzaTracciato_DOC_DAT()
        InizializzaTracciato_DC_LIS()
        InizializzaTracciato_DC_DAT()
        InizializzaTracciato_DM_PL_LIS()
        InizializzaTracciato_DM_DAT()
        InizializzaTracciato_SC_DAT()
        InizializzaTracciato_ImportCartelleImmobili()
        InizializzaTracciato_ImportCartellePlanimetrie()
        InizializzaTracciato_ImportCartelleIdentificativi()

    End Sub
    Public Sub InizializzaTracciato_DOC_LIS()
        ' A new list is created on every call, so calling the initializer again rebuilds the
        ' layout instead of adding duplicate fields.
        Tracciato_DOC_LIS = New List(Of DocfaInfoField)
        ' Each DocfaInfoField holds the column name and the type and position settings that
        ' OttieniValoreDB uses to take the value out of a _DOC.LIS line.
        Tracciato_DOC_LIS.Add(New DocfaInfoField("PeriodoRiferimento", DocfaInfoField.Tipo.Alfanumerico, 24, 7, True, -1))
        Tracciato_DOC_LIS.Add(New DocfaInfoField("CodiceCatastale", DocfaInfoField.Tipo.Alfanumerico, 39, 4, True, -1))
    End Sub

#End Region


End Class
