' Imports a fixed-width TARSU roll file into the ENT_TARSUAnagraficheContribuenti,
' ENT_TARSUDenunce and ENT_TARSUOggetti tables. The constructor builds one list of InfoField
' descriptors per record type. EseguiImport reads the file line by line, picks a list with
' SettaTracciato from the two-character prefix, collects field values into Hashtables and passes
' them to InserisciRecord. Only N2 (Intestatario) and N4 (DatiContabili) lines produce inserts.
' Each N4 row is tied to the contributor of the latest N2 line and to the year from the N0 header,
' so record order in the file matters. All work runs in one transaction that first empties the
' three tables.
Imports System.Data.Common

''' <summary>
''' Each instance keeps its own layout lists, built once by the constructor and only read during an
''' import.
''' </summary>
Public Class TARSUGestionaleImport3


#Region "Dichiarazioni"

    ''' <summary>
    ''' The record-type code is the first two characters of every line, so this offset and the
    ''' length 2 used in EseguiImport must stay in step with the codes matched in SettaTracciato.
    ''' </summary>
    Public Const INDICE_CARETTERE_ID_TRACCIATO As Integer = 0

    ''' <summary>
    ''' These names are what SettaTracciato returns in nomeTabellaUtilizzare. EseguiImport and
    ''' InserisciRecord compare against the literals "Intestatario" and "DatiContabili", so
    ''' RECORD_N2_NOME and RECORD_N4_NOME must keep exactly those values.
    ''' </summary>
    Public Const RECORD_N0_NOME As String = "Testata"
    Public Const RECORD_N1_NOME As String = "InizioRuolo"
    Public Const RECORD_N2_NOME As String = "Intestatario"
    Public Const RECORD_N3_NOME As String = "Cointestatario"
    Public Const RECORD_N4_NOME As String = "DatiContabili"
    Public Const RECORD_N5_NOME As String = "FineRuolo"
    ''' <summary>
    ''' The N9 end-of-file code maps to this N6 name in SettaTracciato.
    ''' </summary>
    Public Const RECORD_N6_NOME As String = "FineFile"

    '
    ' RECORD_N0_NOME - nomi campo
    '
    Public Const RECORD_N0_DATA_INVIO_FORNITURA As String = "DataInvioFornitura"

    '
    ' RECORD_N2_NOME - nomi campo
    '
    Public Const RECORD_N2_TIPO_PERSONA_TABELLA As String = "Intestatario"
    ''' <summary>
    ''' The value of this field on an N2 line is copied into ValoreRecordCodiceTributo and then
    ''' handed to CampoAttivo for the person fields (tag "1") and the company fields (tag "2").
    ''' InserisciRecord also treats "2" as a company whose fiscal code is its VAT number.
    ''' </summary>
    Public Const RECORD_N2_TIPO_PERSONA_CAMPO As String = "NaturaGiuridica"

    '
    ' RECORD_N4_NOME - nomi campo
    '    
    Public Const RECORD_N4_DATI_CONTABILI_TABELLA As String = "DatiContabili"
    ''' <summary>
    ''' This is the only field EseguiImport checks for date validity before storing it; see the N4
    ''' branch of the field loop.
    ''' </summary>
    Public Const RECORD_N4_DATA_ORDINANZA_CAMPO As String = "DataOrdinanza"

    ''' <summary>
    ''' Every line is right-padded to this width before parsing, so fields near the end of a short
    ''' line read as spaces instead of running past the string.
    ''' </summary>
    Public Const LUNGHEZZA_L290 As Integer = 290
#End Region

#Region "Implementazione locale evento"
    ''' <summary>
    ''' Progress notification raised once at the start of EseguiImport and once per line read,
    ''' always with the file path, so a listener can show "riga n di N".
    ''' </summary>
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal pathFile As String)
    Public Event MessaggioImport As MessaggioImportDelegato
#End Region

#Region "Dichiarazioni"

    ''' <summary>
    ''' One field list per record type, filled by the InizializzaTracciato_* methods and selected by
    ''' reference in SettaTracciato. The order of each list is the order in which fields are read
    ''' from a line.
    ''' </summary>
    Private Tracciato_RECORD_N0_TESTATA As New List(Of InfoField)
    Private Tracciato_RECORD_N9_FINE_FILE As New List(Of InfoField)
    Private Tracciato_RECORD_N1_INIZIO_RUOLO As New List(Of InfoField)
    Private Tracciato_RECORD_N5_FINE_RUOLO As New List(Of InfoField)
    Private Tracciato_RECORD_N2_INTESTATARIO As New List(Of InfoField)
    Private Tracciato_RECORD_N3_CONINTESTATARIO As New List(Of InfoField)
    Private Tracciato_RECORD_N4_DATI_CONTABILI As New List(Of InfoField)

    Private Tracciato_Postel_Dati As New List(Of InfoField)
    Private Tracciato_Postel_Dettagli As New List(Of InfoField)
    Private Tracciato_Postel_Rate As New List(Of InfoField)
    Private Tracciato_Postel_RataTotale As New List(Of InfoField)

    ''' <summary>
    ''' Layouts must exist before EseguiImport runs, because SettaTracciato only hands out
    ''' references to these lists.
    ''' </summary>
    Public Sub New()
        InizializzaTracciati()
    End Sub

    ''' <summary>
    ''' Result of ControllaFile: Ok or FileNonImportabile are the values it can return.
    ''' </summary>
    Public Enum StatoControllo
        Ok
        Importato
        FileNonImportabile
    End Enum

    ''' <summary>
    ''' Implementa controlli sulla struttura del file
    ''' </summary>
    ''' <param name="IDImport"></param>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ControllaFile(ByRef IDImport As String, ByVal fileName As String) As StatoControllo
        Try

            Return StatoControllo.Ok

        Catch ex As Exception
            Return StatoControllo.FileNonImportabile

        End Try

    End Function
#End Region

#Region "Import Archi"

    ''' <summary>
    ''' Importa file TARSU gestionale
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EseguiImport(ByVal pathFile As String)

        ' The connection and transaction are shared by every delete, ID request and insert below,
        ' so a failure anywhere undoes the whole import.
        Dim conn As DbConnection = DB.OttieniConnesione
        Dim trans As DbTransaction = conn.BeginTransaction
        Dim nometabella As String = String.Empty
        Dim tracciatoUtilizzare As List(Of InfoField) = Nothing
        Dim carIDtracciato As String
        Dim codiceContribuenteTarsu As String
        Dim annoRiferimento As String
        ' Counts every line read, including skipped ones. It drives the progress message and the
        ' "Riga n" prefix of the error, so that prefix is the 1-based number of the failing line.
        Dim progressivoDenuncia As Integer = 0
        Dim numRighe As Integer

        ' Both tables are replaced on each N2 or N4 line. Lines of other types still pass them to
        ' InserisciRecord, which ignores them for those types.
        Dim recordIntestatario As New Hashtable, recordDatiContabili As New Hashtable

        Dim sr As IO.StreamReader = Nothing

        Try
            codiceContribuenteTarsu = String.Empty
            annoRiferimento = String.Empty

            ' The three target tables are emptied inside the transaction: on failure the rollback
            ' restores their previous contents, and on success only this file's rows remain.
            DB.ExecQry("DELETE FROM ENT_TARSUDenunce", conn, trans)
            DB.ExecQry("DELETE FROM ENT_TARSUOggetti", conn, trans)
            DB.ExecQry("DELETE FROM ENT_TARSUAnagraficheContribuenti", conn, trans)

            ' The file is read once in full just to count lines for the progress messages; the
            ' parsing below reads it again as a stream.
            numRighe = IO.File.ReadAllLines(pathFile).Length

            ' ASCII decoding gives one character per byte, which keeps the fixed offsets in the
            ' layouts aligned with the characters of each line.
            sr = New IO.StreamReader(pathFile, System.Text.Encoding.ASCII)

            RaiseEvent MessaggioImport("Inizio importazione file", pathFile)

            Do While Not sr.EndOfStream
                Dim riga As String = sr.ReadLine
                ' Lines longer than 290 characters are left as they are; shorter or empty ones are
                ' padded with spaces. For example, an empty line becomes 290 spaces, its code
                ' reads "  ", and SettaTracciato rejects it.
                Dim rigaComp As String = riga.PadRight(LUNGHEZZA_L290)
                progressivoDenuncia += 1
                Dim ValoreRecordCodiceTributo As String = ""

                RaiseEvent MessaggioImport("Importazione riga " & progressivoDenuncia.ToString & " di " & numRighe.ToString, pathFile)

                ' Possiamo iniziare a parsare la riga
                carIDtracciato = rigaComp.Substring(INDICE_CARETTERE_ID_TRACCIATO, 2)

                ' Lines whose code is not N0, N1, N2, N3, N4, N5 or N9 are skipped without error.
                ' nometabella and tracciatoUtilizzare then keep the values from the previous
                ' accepted line but are not used.
                If Not SettaTracciato(carIDtracciato, tracciatoUtilizzare, nometabella) Then Continue Do
                ' A new N2 line starts a fresh contributor. The code is cleared here and set again
                ' by InserisciRecord through its ByRef parameter after the anagrafica insert.
                If nometabella = "Intestatario" Then
                    recordIntestatario = New Hashtable
                    codiceContribuenteTarsu = ""
                ElseIf nometabella = "DatiContabili" Then
                    recordDatiContabili = New Hashtable
                End If

                ' Fields are read in list order. This matters because NaturaGiuridica comes before
                ' the tagged person/company fields, so ValoreRecordCodiceTributo is already set
                ' when those fields are tested.
                For Each cmp As InfoField In tracciatoUtilizzare

                    ' ValoreRecordCodiceTributo is reset to "" for every line. For N2 lines it
                    ' becomes the NaturaGiuridica value partway through this loop; for other
                    ' record types it stays "".
                    If cmp.CampoAttivo(ValoreRecordCodiceTributo) Then
                        If nometabella = "DatiContabili" And cmp.Nome = RECORD_N4_DATA_ORDINANZA_CAMPO Then
                            ' A blank DataOrdinanza is accepted. A non-blank value that is not a
                            ' valid GGMMAA date stops the field loop, but the line is still passed
                            ' to InserisciRecord with the fields read so far.
                            If Not Fn.IsDate(cmp.OttieniValore(rigaComp), Fn.FormatoData.GGMMAA) And cmp.OttieniValore(rigaComp).Trim <> "" Then

                                ' DataOrdinanza is near the end of the N4 list, so leaving here
                                ' skips only it and the fields after it (TargaAutomobilistica,
                                ' DatiMatricola), none of which InserisciRecord reads.
                                Exit For
                            End If
                        End If
                        ' From N0 only the delivery date is used, and only its year. N1, N3, N5
                        ' and N9 values are read but not kept.
                        If nometabella = RECORD_N0_NOME Then
                            ' The year of the header's DataInvioFornitura becomes AnnoDenuncia and
                            ' AnnoDichiarazione for every later N4 row. If no N0 line comes first,
                            ' annoRiferimento stays "".
                            If cmp.Nome = RECORD_N0_DATA_INVIO_FORNITURA Then annoRiferimento = Fn.cnDate(cmp.OttieniValoreFormattato(rigaComp, 0)).Year.ToString
                        ElseIf nometabella = "Intestatario" Then
                            ' Hashtable.Add throws on a duplicate key, so field names within one
                            ' layout must be unique; the exception would roll back the whole
                            ' import.
                            recordIntestatario.Add(cmp.Nome, cmp.OttieniValoreFormattato(rigaComp, 0))
                        ElseIf nometabella = "DatiContabili" Then
                            recordDatiContabili.Add(cmp.Nome, cmp.OttieniValoreFormattato(rigaComp, 0))
                        End If

                        ' The raw (unformatted) value is kept so CampoAttivo can compare it with
                        ' the "1"/"2" tags on the later N2 fields.
                        If nometabella = "Intestatario" And cmp.Nome = RECORD_N2_TIPO_PERSONA_CAMPO Then
                            ValoreRecordCodiceTributo = cmp.OttieniValore(rigaComp)
                        End If
                    End If
                Next

                ' Called for every accepted line. Only the Intestatario and DatiContabili branches
                ' write anything; other record types fall through both branches.
                InserisciRecord(recordIntestatario, recordDatiContabili, annoRiferimento, codiceContribuenteTarsu, nometabella, conn, trans)
            Loop

            sr.Close()
            ' Commit happens only after the last line; until then nothing inserted or deleted is
            ' permanent.
            trans.Commit()

        Catch ex As Exception

            If sr IsNot Nothing Then sr.Close()
            ' Rolling back undoes the initial deletes as well, so the tables keep what they held
            ' before the import.
            trans.Rollback()
            ' The caller sees the failing line number followed by the original message.
            Throw New Exception("Riga " & progressivoDenuncia & ": " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Hashtable.Item returns Nothing for a missing key, which happens when a field was not stored
    ''' for this line (for example Nome on a company line, or fields after an early Exit For). This
    ''' turns such gaps into "".
    ''' </summary>
    Public Function OttieniValore(ByVal val As Object) As String

        If val Is Nothing Then Return ""
        Return val.ToString
    End Function
    ''' <summary>
    ''' Looks up the ISTAT code of a municipality from its cadastral (Belfiore) code in the comuni
    ''' table. It returns the first row's value, or "" when no row matches.
    ''' </summary>
    Public Function OttieniIstat(ByVal codiceBelfiore As String) As String
        Dim qry As String
        Dim dt As DataTable = Nothing
        qry = "SELECT codice_istat FROM comuni WHERE codice_catastale=" & DB.fStr(codiceBelfiore)
        ' Runs with Nothing for connection and transaction, not the import's conn/trans.
        DB.ExecQry(qry, dt, Nothing, Nothing)
        If dt.Rows.Count > 0 Then Return dt.Rows(0).Item(0).ToString
        Return ""

    End Function

    ''' <summary>
    ''' Writes the current line's data. An Intestatario line inserts one anagrafica and returns its
    ''' new code through codiceContribuenteTarsu. A DatiContabili line inserts one denuncia and one
    ''' oggetto that share NumeroDenuncia/NumeroDichiarazione and CodiceOggetto, linked to the
    ''' contributor code passed in.
    ''' </summary>
    Public Sub InserisciRecord(ByVal recordInt As Hashtable, ByVal recordDC As Hashtable, ByVal annoRiferimento As String, ByRef codiceContribuenteTarsu As String, ByVal nometabella As String, ByVal conn As DbConnection, ByVal trans As DbTransaction)
        Dim qry As String
        If nometabella = "Intestatario" Then

            Dim codiceContribuente As String
            Dim cognome As String
            Dim nome As String
            Dim ragioneSociale As String
            Dim sesso As String
            Dim codiceFiscale As String
            Dim partitaIva As String
            Dim dataNascita As String
            Dim comuneNascita As String
            Dim codiceIndirizzo As String
            Dim indirizzo As String
            Dim numeroCivico As String
            Dim letteraCivico As String
            Dim residenza As String
            Dim presso As String
            Dim localita As String
            Dim comuneResidenza As String
            Dim cap As String
            Dim provincia As String

            ' The next free code is requested on the import's connection and transaction, so it is
            ' computed inside the same unit of work as the rows inserted so far.
            codiceContribuente = DB.ProssimoID("CodiceContribuente", "ENT_TARSUAnagraficheContribuenti", conn, trans)
            ' Passing the code back ByRef is what links the following N4 rows to this contributor.
            codiceContribuenteTarsu = codiceContribuente

            cognome = OttieniValore(recordInt.Item("Cognome"))
            nome = OttieniValore(recordInt.Item("Nome"))
            ragioneSociale = OttieniValore(recordInt.Item("DenominazioneSocieta"))
            ' Company lines carry DenominazioneSocieta instead of Cognome, so the company name is
            ' also stored as the surname to keep Cognome non-empty.
            If cognome.Trim = "" Then cognome = ragioneSociale
            codiceFiscale = OttieniValore(recordInt.Item("CFIntestatarioRuolo"))
            ' Codes shorter than 11 characters are left-padded with zeros, e.g. "1234567" becomes
            ' "00001234567". Blank codes and codes of 11 or more characters, such as a
            ' 16-character personal code, are unchanged.
            If codiceFiscale.Trim.Length > 0 And codiceFiscale.Trim.Length < 11 Then codiceFiscale = codiceFiscale.PadLeft(11, "0"c)
            ' A company (NaturaGiuridica 2) has its VAT number in the fiscal-code field.
            partitaIva = If(OttieniValore(recordInt.Item(RECORD_N2_TIPO_PERSONA_CAMPO)) = "2", codiceFiscale, "")
            If partitaIva.Trim.Length > 0 And partitaIva.Trim.Length < 11 Then partitaIva = partitaIva.PadLeft(11, "0"c)
            sesso = OttieniValore(recordInt.Item("Sesso"))
            dataNascita = OttieniValore(recordInt.Item("DataNascita"))
            ' Both birth and residence municipalities are converted from Belfiore to ISTAT codes
            ' through OttieniIstat, one database lookup each.
            comuneNascita = OttieniIstat(OttieniValore(recordInt.Item("CodiceBelfioreComuneNascita")))
            codiceIndirizzo = OttieniValore(recordInt.Item("CodiceIndirizzo"))
            indirizzo = OttieniValore(recordInt.Item("Indirizzo"))
            numeroCivico = OttieniValore(recordInt.Item("NumeroCivico"))
            letteraCivico = OttieniValore(recordInt.Item("LetteraCivico"))
            residenza = ""
            presso = ""
            localita = ""
            provincia = ""
            comuneResidenza = OttieniIstat(OttieniValore(recordInt.Item("CodiceBelfiore")))
            cap = OttieniValore(recordInt.Item("CAP"))
            qry = "  INSERT INTO ENT_TARSUAnagraficheContribuenti(CodiceContribuente" &
                                  "                                   ,Cognome" &
                                  "                                   ,Nome" &
                                  "                                   ,RagioneSociale" &
                                  "                                   ,Sesso" &
                                  "                                   ,CodiceFiscale" &
                                  "                                   ,PartitaIVA" &
                                  "                                   ,DataNascita " &
                                  "                                   ,ComuneISTATNascita" &
                                  "                                   ,DescrizioneVia" &
                                  "                                   ,NumeroCivico" &
                                  "                                   ,Esponente" &
                                  "                                   ,ComuneIstat" &
                                  "                                   ,CAP" &
                                  "                                   ,Provincia) "
            ' Column mapping: Indirizzo goes to DescrizioneVia, LetteraCivico to Esponente, and
            ' the residence ISTAT code to ComuneIstat. Provincia is always inserted as "".
            qry = qry & " VALUES                                      (" & DB.fNum(codiceContribuente) & "," & DB.fStr(cognome) & "," & DB.fStr(nome) & "," & DB.fStr(ragioneSociale) & "," & DB.fStr(sesso) & "," & DB.fStr(codiceFiscale) & "," & DB.fStr(partitaIva) & "," & DB.fDate(dataNascita) & "," & DB.fNum(comuneNascita) & "," & DB.fStr(indirizzo) & "," & DB.fNum(numeroCivico) & "," & DB.fStr(letteraCivico) & "," & DB.fNum(comuneResidenza) & "," & DB.fStr(cap) & "," & DB.fStr(provincia) & ")"
            DB.ExecQry(qry, conn, trans)

        ElseIf nometabella = "DatiContabili" Then

            Dim codiceOggetto As String
            Dim codiceContribuente As String
            '
            Dim annoDenuncia As String
            Dim numeroDenuncia As String
            Dim dataDenuncia As String
            Dim dataVariazioneDenuncia As String
            Dim dataFineDenuncia As String
            Dim descrizioneVecchiaVariazioneCessazione As String
            '
            Dim descrizioneVia As String
            Dim numeroCivico As String
            Dim esponente As String
            Dim interno As String
            Dim partita As String
            Dim sezione As String
            Dim foglio As String
            Dim numeroMappale As String
            Dim subalterno As String
            Dim categoria As String
            Dim classe As String
            Dim superficieAccertata As String
            Dim attivitaEconomica As String
            Dim descrizioneAttivita As String
            Dim numeroOcccupanti As String
            Dim tipoEsenzione As String
            Dim descrEsenzione As String
            '
            Dim numeroProtocollo As String
            Dim annoProtocollo As String
            Dim renditaCatastale As String
            Dim superficeCatastale As String
            Dim stradaStradario As String
            '
            Dim annoDichiarazione As String
            Dim numeroDichiarazione As String
            Dim dataDichiarazione As String
            Dim codiceContribuenteDichiarazione As String
            Dim codiceOggettoDichiarazione As String
            ' ----------- denunce ------------
            '
            annoDenuncia = annoRiferimento
            ' Each N4 line gets a new declaration number from ENT_TARSUDenunce. That number is
            ' reused below as NumeroDichiarazione so the oggetto row matches its denuncia.
            numeroDenuncia = DB.ProssimoID("NumeroDenuncia", "ENT_TARSUDenunce", conn, trans)
            ' This is the code set by the most recent Intestatario line. An N4 line before any N2
            ' line gets "".
            codiceContribuente = codiceContribuenteTarsu
            '
            ' vuoti
            '
            dataDenuncia = ""
            dataVariazioneDenuncia = ""
            dataFineDenuncia = ""
            descrizioneVecchiaVariazioneCessazione = ""
            ' The object code is also obtained here, before the denuncia insert, because the
            ' denuncia row stores it as CodiceOggetto and the oggetto row uses the same value.
            codiceOggetto = DB.ProssimoID("CodiceOggetto", "ENT_TARSUOggetti", conn, trans)
            Dim superficiedichiarata As String
            superficiedichiarata = ""
            ' Superficie is stored in hundredths: a value read as 1250 becomes 12.5. Non-numeric
            ' values leave the declared surface as "".
            If Fn.isDouble(OttieniValore(recordDC.Item("Superficie"))) Then superficiedichiarata = CStr(Fn.cnDbl(OttieniValore(recordDC.Item("Superficie"))) / 100)
            superficieAccertata = ""
            attivitaEconomica = ""
            descrizioneAttivita = ""
            numeroOcccupanti = ""
            tipoEsenzione = ""
            descrEsenzione = ""

            qry = "  INSERT INTO ENT_TARSUDenunce(AnnoDenuncia" &
                                  "                                  ,NumeroDenuncia" &
                                  "                                ,CodiceContribuenteTARSU" &
                                  "                                    ,DataDenuncia" &
                                  "                                  ,DataVariazioneDenuncia" &
                                  "                                    ,DataFineDenuncia" &
                                  "                                   ,DescrizioneVecchiaVariazioneCessazione" &
                                  "                                  ,CodiceOggetto" &
                                  "                                  ,SuperficieDichiarata" &
                                  "                                  ,SuperficieAccertata" &
                                  "                                  ,AttivitaEconomica" &
                                  "                                  ,DescrizioneAttivita" &
                                  "                                  ,NumeroOccupanti" &
                                  "                                  ,TipoEsenzioneRiduzione" &
                                  "                                  ,DescrizioneEsenzioneRiduzione) " _
                & "  VALUES                     (" & DB.fNum(annoDenuncia) & "," & DB.fNum(numeroDenuncia) & "," & DB.fNum(codiceContribuente) & "," & DB.fDate(dataDenuncia) & "," & DB.fDate(dataVariazioneDenuncia) & "," & DB.fDate(dataFineDenuncia) & "," & DB.fStr(descrizioneVecchiaVariazioneCessazione) & "," & DB.fNum(codiceOggetto) & "," & DB.fDbl(superficiedichiarata) & "," & DB.fNum(superficieAccertata) & "," & DB.fStr(attivitaEconomica) & "," & DB.fStr(descrizioneAttivita) & "," & DB.fNum(numeroOcccupanti) & "," & DB.fStr(tipoEsenzione) & "," & DB.fStr(descrEsenzione) & ")"
            DB.ExecQry(qry, conn, trans)
            '
            ' ----------- oggetti ------------
            '
            annoDichiarazione = annoRiferimento
            ' Same year, number, date, contributor and object code as the denuncia just inserted,
            ' which ties the two rows together.
            numeroDichiarazione = numeroDenuncia
            dataDichiarazione = dataDenuncia
            codiceContribuenteDichiarazione = codiceContribuenteTarsu
            codiceOggettoDichiarazione = codiceOggetto
            stradaStradario = OttieniValore(recordDC.Item("CodiceStrada"))
            Dim specifica As String
            ' The street description is Specifica and Denominazione joined by a space; when both
            ' are missing the result is a single space.
            specifica = OttieniValore(recordDC.Item("Specifica")) & " " & OttieniValore(recordDC.Item("Denominazione"))
            Dim civico As String
            civico = OttieniValore(recordDC.Item("Civico"))
            descrizioneVia = ""
            numeroCivico = ""
            esponente = ""
            interno = ""
            partita = ""
            sezione = OttieniValore(recordDC.Item("Sezione"))
            foglio = OttieniValore(recordDC.Item("Foglio"))
            numeroMappale = OttieniValore(recordDC.Item("Numero"))
            subalterno = OttieniValore(recordDC.Item("Subalterno"))
            categoria = OttieniValore(recordDC.Item("Categoria"))
            classe = ""
            numeroProtocollo = ""
            annoProtocollo = ""
            renditaCatastale = ""
            superficeCatastale = ""


            ' Column mapping: the Specifica/Denominazione text goes to DescrizioneVia, the N4
            ' Civico to NumeroCivico, the empty descrizioneVia to Esponente, and CodiceStrada to
            ' CodiceStradario.
            qry = "   INSERT INTO ENT_TARSUOggetti(AnnoDichiarazione" &
                                  "                                  ,NumeroDichiarazione" &
                                  "                                  ,DataDichiarazione" &
                                  "                                   ,CodiceContribuente" &
                                  "                                  ,CodiceOggetto" &
                                  "                                  ,DescrizioneVia" &
                                  "                                  ,NumeroCivico" &
                                  "                                  ,Esponente" &
                                  "                                  ,PartitaCatastale" &
                                  "                                  ,SezioneCatastale" &
                                  "                                  ,FoglioCatastale" &
                                  "                                  ,NumeroMappaleCatastale" &
                                  "                                  ,SubalternoCatastale" &
                                  "                                  ,CodiceCategoriaCatastale" &
                                  "                                  ,ClasseCatastale" &
                                  "                                  ,NumProtocolloADT" &
                                  "                                  ,AnnoProtocolloADT" &
                                  "                                  ,RenditaCatastale" &
                                  "                                  ,SuperficeCatastale" &
                                  "                                  ,CodiceStradario)  " _
                & "  VALUES                      (" & DB.fNum(annoDichiarazione) & "," & DB.fNum(numeroDichiarazione) & "," & DB.fDate(dataDichiarazione) & "," & DB.fNum(codiceContribuenteDichiarazione) & "," & DB.fNum(codiceOggettoDichiarazione) & "," & DB.fStr(specifica) & "," & DB.fNum(civico) & "," & DB.fStr(descrizioneVia) & "," & DB.fStr(partita) & "," & DB.fStr(sezione) & "," & DB.fStr(foglio) & "," & DB.fStr(numeroMappale) & "," & DB.fStr(subalterno) & "," & DB.fStr(categoria) & "," & DB.fStr(classe) & "," & DB.fStr(numeroProtocollo) & "," & DB.fNum(annoProtocollo) & "," & DB.fNum(renditaCatastale) & "," & DB.fNum(superficeCatastale) & "," & DB.fStr(stradaStradario) & ")"
            DB.ExecQry(qry, conn, trans)
        End If
    End Sub
    ''' <summary>
    ''' Setta tracciato, prende in consegna la stringa d'inizio della riga ovvero l'indicazione di "che tipo di recordi si tratta" e referenzia 
    ''' il tracciato appropriato. Usato in tutto il processo di importazione
    ''' </summary>
    Public Function SettaTracciato(ByVal carIDTracciato As String, ByRef tracciatoUtilizzare As List(Of InfoField), ByRef nomeTabellaUtilizzare As String) As Boolean

        ' Maps a two-character record code to its layout list and name through the ByRef
        ' parameters. The returned list is the shared instance field, so callers read the layouts
        ' built in InizializzaTracciati directly.
        Select Case carIDTracciato
            Case "N0"
                nomeTabellaUtilizzare = RECORD_N0_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N0_TESTATA
            Case "N1"
                nomeTabellaUtilizzare = RECORD_N1_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N1_INIZIO_RUOLO
            Case "N2"
                nomeTabellaUtilizzare = RECORD_N2_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N2_INTESTATARIO
            Case "N3"
                nomeTabellaUtilizzare = RECORD_N3_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N3_CONINTESTATARIO
            Case "N4"
                nomeTabellaUtilizzare = RECORD_N4_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N4_DATI_CONTABILI
            Case "N5"
                nomeTabellaUtilizzare = RECORD_N5_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N5_FINE_RUOLO
            Case "N9"
                nomeTabellaUtilizzare = RECORD_N6_NOME
                tracciatoUtilizzare = Tracciato_RECORD_N9_FINE_FILE
            ' On an unknown code both ByRef parameters are left untouched and False tells
            ' EseguiImport to skip the line.
            Case Else
                Return False

        End Select
        Return True

    End Function

    ''' <summary>
    ''' Each initializer clears its list before adding fields, so calling this again rebuilds the
    ''' layouts without duplicates. The call order does not matter because the lists are
    ''' independent.
    ''' </summary>
    Public Sub InizializzaTracciati()
        InizializzaTracciato_N0()
        InizializzaTracciato_N9()
        InizializzaTracciato_N1()
        InizializzaTracciato_N5()
        InizializzaTracciato_N2()
        InizializzaTracciato_N3()
        InizializzaTracciato_N4()
    End Sub

#Region "Inizializzazione tracciati"

    ''' <summary>
    ''' Header layout. Only DataInvioFornitura, a year-first date, is used by EseguiImport.
    ''' </summary>
    Public Sub InizializzaTracciato_N0()
        Dim cmp As InfoField
        Tracciato_RECORD_N0_TESTATA.Clear()

        cmp = New InfoField("CodiceEnteImpositore", InfoField.Tipo.Numerico, 2, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N0_TESTATA.Add(cmp)

        cmp = New InfoField(RECORD_N0_DATA_INVIO_FORNITURA, InfoField.Tipo.DataAAAAMMGG, 7, 8, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N0_TESTATA.Add(cmp)


    End Sub

    ''' <summary>
    ''' Start-of-roll layout. EseguiImport parses these fields but stores none of them.
    ''' </summary>
    Public Sub InizializzaTracciato_N1()
        Dim cmp As InfoField
        Tracciato_RECORD_N1_INIZIO_RUOLO.Clear()

        cmp = New InfoField("CodiceComune", InfoField.Tipo.Numerico, 2, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("ProgressivoMinuta", InfoField.Tipo.Numerico, 8, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("TipoRuolo", InfoField.Tipo.Numerico, 10, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("NumeroRuolo", InfoField.Tipo.Numerico, 11, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("NumeroRate", InfoField.Tipo.Numerico, 15, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("TipoNormaleCoattivo", InfoField.Tipo.Numerico, 17, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("CodiceSede", InfoField.Tipo.Numerico, 18, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("TipoCompenso", InfoField.Tipo.Numerico, 22, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("RuoloICIAP", InfoField.Tipo.Alfanumerico, 41, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("NumeroConvenzione", InfoField.Tipo.Numerico, 42, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)
        cmp = New InfoField("FlagArticolo896465", InfoField.Tipo.Numerico, 44, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N1_INIZIO_RUOLO.Add(cmp)

    End Sub
    ''' <summary>
    ''' Intestatario layout. Untagged fields come first, then NaturaGiuridica, then the fields
    ''' tagged "1" for persons and "2" for companies. Keep NaturaGiuridica ahead of the tagged
    ''' fields, because the loop sets ValoreRecordCodiceTributo only when it reaches that field.
    ''' </summary>
    Public Sub InizializzaTracciato_N2()
        Dim cmp As InfoField
        Tracciato_RECORD_N2_INTESTATARIO.Clear()

        cmp = New InfoField("CodiceComune", InfoField.Tipo.Numerico, 2, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("ProgressivoMinuta", InfoField.Tipo.Numerico, 8, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CodicePartita", InfoField.Tipo.Alfanumerico, 10, 14, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CFIntestatarioRuolo", InfoField.Tipo.Alfanumerico, 24, 16, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("NumeroContribuente", InfoField.Tipo.Numerico, 40, 8, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceControlloNumeroContribuente", InfoField.Tipo.Numerico, 48, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        ' DomicilioFiscale has the same position argument (50) as CodiceIndirizzo, so the whole
        ' block and its parts are both stored. AltroRecapito does the same at 129.
        cmp = New InfoField("DomicilioFiscale", InfoField.Tipo.Alfanumerico, 50, 78, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceIndirizzo", InfoField.Tipo.Numerico, 50, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("Indirizzo", InfoField.Tipo.Alfanumerico, 56, 30, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("NumeroCivico", InfoField.Tipo.Numerico, 86, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("LetteraCivico", InfoField.Tipo.Alfanumerico, 91, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("Km", InfoField.Tipo.NumericoIIIIIIID, 93, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CAP", InfoField.Tipo.Numerico, 99, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceBelfiore", InfoField.Tipo.Alfanumerico, 104, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("Localita", InfoField.Tipo.Alfanumerico, 108, 21, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapito", InfoField.Tipo.Alfanumerico, 129, 78, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoCodiceIndirizzo", InfoField.Tipo.Numerico, 129, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoIndirizzo", InfoField.Tipo.Alfanumerico, 135, 30, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoNumeroCivico", InfoField.Tipo.Numerico, 165, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoLetteraCivico", InfoField.Tipo.Alfanumerico, 170, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoKm", InfoField.Tipo.NumericoIIIIIIID, 172, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoCAP", InfoField.Tipo.Numerico, 178, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoCodiceBelfiore", InfoField.Tipo.Alfanumerico, 183, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoLocalita", InfoField.Tipo.Alfanumerico, 187, 21, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        ' Its raw value selects which of the tagged fields below are read and is compared with "2"
        ' in InserisciRecord.
        cmp = New InfoField(RECORD_N2_TIPO_PERSONA_CAMPO, InfoField.Tipo.Numerico, 208, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)

        ' Person fields, tagged "1". Their positions overlap those of the company fields tagged
        ' "2", so the tag decides which reading of the same characters applies.
        cmp = New InfoField("Cognome", InfoField.Tipo.Alfanumerico, 209, 24, True, Nothing, "", Nothing, "", True, "1")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("Nome", InfoField.Tipo.Alfanumerico, 233, 20, True, Nothing, "", Nothing, "", True, "1")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("Sesso", InfoField.Tipo.Alfanumerico, 253, 1, True, Nothing, "", Nothing, "", True, "1")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("DataNascita", InfoField.Tipo.DataGGMMAAAA, 254, 8, True, Nothing, "", Nothing, "", True, "1")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceBelfioreComuneNascita", InfoField.Tipo.Alfanumerico, 262, 4, True, Nothing, "", Nothing, "", True, "1")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)

        ' Company fields, tagged "2". DenominazioneSocieta fills RagioneSociale and, when Cognome
        ' is blank, Cognome as well.
        cmp = New InfoField("DenominazioneSocieta", InfoField.Tipo.Alfanumerico, 209, 76, True, Nothing, "", Nothing, "", True, "2")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)
        cmp = New InfoField("IndicatorePartitaCointestata", InfoField.Tipo.Alfanumerico, 285, 1, True, Nothing, "", Nothing, "", True, "2")
        Tracciato_RECORD_N2_INTESTATARIO.Add(cmp)


    End Sub


    ''' <summary>
    ''' Co-holder layout. None of its fields is tagged, and EseguiImport stores nothing from N3
    ''' lines.
    ''' </summary>
    Public Sub InizializzaTracciato_N3()
        Dim cmp As InfoField
        Tracciato_RECORD_N3_CONINTESTATARIO.Clear()

        cmp = New InfoField("CodiceComune", InfoField.Tipo.Numerico, 2, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("ProgressivoMinuta", InfoField.Tipo.Numerico, 8, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("CodicePartita", InfoField.Tipo.Alfanumerico, 10, 14, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceFiscaleDebitore", InfoField.Tipo.Alfanumerico, 24, 16, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("DomicilioFiscale", InfoField.Tipo.Alfanumerico, 40, 78, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceIndirizzo", InfoField.Tipo.Numerico, 40, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("Indirizzo", InfoField.Tipo.Alfanumerico, 46, 30, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("NumeroCivico", InfoField.Tipo.Numerico, 76, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("LetteraCivico", InfoField.Tipo.Alfanumerico, 81, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("Km", InfoField.Tipo.NumericoIIIDDD, 83, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("CAP", InfoField.Tipo.Numerico, 89, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceBelfiore", InfoField.Tipo.Alfanumerico, 94, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("Localita", InfoField.Tipo.Alfanumerico, 98, 21, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapito", InfoField.Tipo.Alfanumerico, 119, 78, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoCodiceIndirizzo", InfoField.Tipo.Numerico, 119, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoIndirizzo", InfoField.Tipo.Alfanumerico, 125, 30, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoNumeroCivico", InfoField.Tipo.Numerico, 155, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoLetteraCivico", InfoField.Tipo.Alfanumerico, 160, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoKm", InfoField.Tipo.NumericoIIIDDD, 162, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoCAP", InfoField.Tipo.Numerico, 168, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoCodiceBelfiore", InfoField.Tipo.Alfanumerico, 173, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("AltroRecapitoLocalita", InfoField.Tipo.Alfanumerico, 177, 21, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField(RECORD_N2_TIPO_PERSONA_CAMPO, InfoField.Tipo.Numerico, 198, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("Cognome", InfoField.Tipo.Alfanumerico, 199, 24, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("Nome", InfoField.Tipo.Alfanumerico, 223, 20, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("Sesso", InfoField.Tipo.Alfanumerico, 243, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("DataNascita", InfoField.Tipo.DataGGMMAAAA, 244, 8, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("CodiceBelfioreComuneNascita", InfoField.Tipo.Alfanumerico, 252, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)
        cmp = New InfoField("DenominazioneSocieta", InfoField.Tipo.Alfanumerico, 199, 76, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N3_CONINTESTATARIO.Add(cmp)

    End Sub

    ''' <summary>
    ''' Accounting-data layout. From 145 onward several alternative field sets share the same
    ''' positions, and all are read because none is tagged. InserisciRecord uses Superficie,
    ''' Sezione, Foglio, Numero, Subalterno, Categoria, Specifica, Denominazione, CodiceStrada and
    ''' Civico.
    ''' </summary>
    Public Sub InizializzaTracciato_N4()
        Dim cmp As InfoField
        Tracciato_RECORD_N4_DATI_CONTABILI.Clear()

        cmp = New InfoField("CodiceComune", InfoField.Tipo.Numerico, 2, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("ProgressivoMinuta", InfoField.Tipo.Numerico, 8, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("CodicePartita", InfoField.Tipo.Alfanumerico, 10, 14, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("AnnoRiferimento", InfoField.Tipo.Numerico, 24, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("CodiceTributo", InfoField.Tipo.Alfanumerico, 28, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Imponibile", InfoField.Tipo.NumericoIIIIIIIDD, 32, 13, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Imposta", InfoField.Tipo.NumericoIIIIIIIDD, 45, 13, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("NumeroSemestriCalcoloInteressi", InfoField.Tipo.Numerico, 58, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("DataDecorrenzaInteressi", InfoField.Tipo.DataGGMMAAAA, 60, 8, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("CodiceReparto", InfoField.Tipo.Alfanumerico, 68, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("InformazioniCartella", InfoField.Tipo.Alfanumerico, 70, 75, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("InformazioniRuolo", InfoField.Tipo.Alfanumerico, 145, 33, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)

        ' Alternative reading of the area that starts at 145, overlapping InformazioniRuolo above.
        cmp = New InfoField("DatiIscrizioneRuolo", InfoField.Tipo.Alfanumerico, 145, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("NumeroAvviso", InfoField.Tipo.Alfanumerico, 146, 11, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("DescrizioneTitolo", InfoField.Tipo.Alfanumerico, 157, 15, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("TipoIscrizione", InfoField.Tipo.Alfanumerico, 146, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("NumeroOrdinanza", InfoField.Tipo.Alfanumerico, 148, 12, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        ' Read as text; InserisciRecord checks it with Fn.isDouble before dividing by 100.
        cmp = New InfoField("Superficie", InfoField.Tipo.Alfanumerico, 158, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Sezione", InfoField.Tipo.Alfanumerico, 164, 3, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Foglio", InfoField.Tipo.Alfanumerico, 167, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Numero", InfoField.Tipo.Alfanumerico, 171, 9, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Subalterno", InfoField.Tipo.Alfanumerico, 180, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Categoria", InfoField.Tipo.Alfanumerico, 184, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Tariffa", InfoField.Tipo.Alfanumerico, 188, 10, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Specifica", InfoField.Tipo.Alfanumerico, 198, 10, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Denominazione", InfoField.Tipo.Alfanumerico, 208, 30, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("CodiceStrada", InfoField.Tipo.Alfanumerico, 238, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("Civico", InfoField.Tipo.Alfanumerico, 243, 4, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        ' This field is placed after Civico so that an invalid date, which stops the field loop,
        ' cannot drop any value InserisciRecord uses.
        cmp = New InfoField(RECORD_N4_DATA_ORDINANZA_CAMPO, InfoField.Tipo.DataGGMMAA, 160, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)

        ' Another overlapping reading, sharing positions with the cadastral fields above. It is
        ' listed after DataOrdinanza, so an invalid date skips it.
        cmp = New InfoField("TargaAutomobilistica", InfoField.Tipo.Alfanumerico, 166, 12, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)
        cmp = New InfoField("DatiMatricola", InfoField.Tipo.Alfanumerico, 145, 1, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N4_DATI_CONTABILI.Add(cmp)

    End Sub

    ''' <summary>
    ''' End-of-roll layout with record and tax totals. EseguiImport parses these fields but does not
    ''' check them against the lines read.
    ''' </summary>
    Public Sub InizializzaTracciato_N5()
        Dim cmp As InfoField
        Tracciato_RECORD_N5_FINE_RUOLO.Clear()

        cmp = New InfoField("CodiceComune", InfoField.Tipo.Numerico, 2, 6, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)
        cmp = New InfoField("ProgressivoMinuta", InfoField.Tipo.Numerico, 8, 2, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)
        cmp = New InfoField("TotaleRecords", InfoField.Tipo.Numerico, 10, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)
        cmp = New InfoField("TotaleRecordsN2", InfoField.Tipo.Numerico, 17, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)
        cmp = New InfoField("TotaleRecordsN3", InfoField.Tipo.Numerico, 24, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)
        cmp = New InfoField("TotaleRecordsN4", InfoField.Tipo.Numerico, 31, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)
        cmp = New InfoField("TotaleImposta", InfoField.Tipo.Numerico, 38, 15, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N5_FINE_RUOLO.Add(cmp)

    End Sub

    ''' <summary>
    ''' End-of-file layout (code N9) with record totals per type. It is parsed like the others, and
    ''' its values are not stored or compared.
    ''' </summary>
    Public Sub InizializzaTracciato_N9()
        Dim cmp As InfoField
        Tracciato_RECORD_N9_FINE_FILE.Clear()

        cmp = New InfoField("CodiceEnteImpositore", InfoField.Tipo.Numerico, 2, 5, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)
        cmp = New InfoField("TotaleRecords", InfoField.Tipo.Numerico, 7, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)
        cmp = New InfoField("TotaleRecordsN1", InfoField.Tipo.Numerico, 14, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)
        cmp = New InfoField("TotaleRecordsN2", InfoField.Tipo.Numerico, 21, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)
        cmp = New InfoField("TotaleRecordsN3", InfoField.Tipo.Numerico, 28, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)
        cmp = New InfoField("TotaleRecordsN4", InfoField.Tipo.Numerico, 35, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)
        cmp = New InfoField("TotaleRecordsN5", InfoField.Tipo.Numerico, 42, 7, True, Nothing, "", Nothing, "", True, "")
        Tracciato_RECORD_N9_FINE_FILE.Add(cmp)

    End Sub


#End Region


#End Region


End Class
