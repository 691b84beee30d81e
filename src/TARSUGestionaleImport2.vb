''' <summary>
''' Loads a spreadsheet of TARSU data into the four ENT_TARSU tables, replacing whatever they held
''' before. EseguiImport empties the tables and then walks the first sheet row by row, treating row
''' 0 as the header. AggiungiCampoNomeColonna finds each value by its header name, RigaVuota skips
''' blank rows, and OttieniCodiceISTAT turns town names into codes through the comuni table. Each
''' data row adds a contributor once per CodiceContribuente, then one denuncia and one oggetto
''' linked by a running counter. Row failures are counted and logged to a text file, progress goes
''' out through MessaggioImport, and the exemption types are rebuilt from the imported denunce at
''' the end.
''' </summary>
Public Class TARSUGestionaleImport2

    ''' <summary>
    ''' Result codes for ControllaFile, with explicit values 0, 1 and 2 so they can be stored or
    ''' compared as integers.
    ''' </summary>
    Public Enum StatoControllo
        [Ok] = 0
        Importato = 1
        FileNonImportabile = 2
    End Enum
    ''' <summary>
    ''' The body reads neither IDImport nor fileName and returns Ok; FileNonImportabile comes back
    ''' only if something inside the Try throws.
    ''' </summary>
    Public Function ControllaFile(ByRef IDImport As String, ByVal fileName As String) As StatoControllo
        Try
            Return StatoControllo.Ok
        Catch ex As Exception
            Return StatoControllo.FileNonImportabile
        End Try
    End Function

    ''' <summary>
    ''' Raised by EseguiImport once for each sheet row, before the blank-row check, so blank rows
    ''' also produce a progress message; the handler gets the text and the source path.
    ''' </summary>
    Public Event MessaggioImport As MessaggioImportDelegato
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal pathFile As String)

    ''' <summary>
    ''' True only if every cell in the row trims to an empty string; it stops at the first non-empty
    ''' cell. A sheet with zero columns reports every row as empty.
    ''' </summary>
    Public Function RigaVuota(ByVal foglio As NExcel.Sheet, ByVal rigaIndex As Integer) As Boolean
        For i As Integer = 0 To foglio.Columns - 1
            If foglio.getCell(i, rigaIndex).Contents.Trim <> "" Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' All statements share the one connection from DB. A row that fails is logged to fileLogErrori
    ''' and skipped, while failures outside the row loop propagate to the caller.
    ''' </summary>
    Public Sub EseguiImport(ByVal pathFile As String, ByVal fileLogErrori As String)

        Dim conn As Data.Common.DbConnection = DB.OttieniConnesione
        ' Append is False, so each run overwrites the previous log; text is written in the system
        ' default encoding, one line per failed row.
        Dim sw As New System.IO.StreamWriter(fileLogErrori, False, System.Text.Encoding.Default)


        Dim dt As DataTable = Nothing
        Dim qry As String

        ' Only Sheets(0) is ever read. The workbook stays open until the Finally block.
        Dim wb As NExcel.Workbook = NExcel.Workbook.getWorkbook(pathFile)

            Dim progr As Integer
            Dim contRighe As Integer
            Dim contRigheErrore As Integer
            Try
                ' The four target tables are emptied before any row is read, so each run fully
                ' replaces earlier data. If the import stops partway, the tables keep only what
                ' was inserted so far.
                DB.ExecQry("DELETE FROM ENT_TARSUAnagraficheContribuenti", conn)
                DB.ExecQry("DELETE FROM ENT_TARSUDenunce", conn)
                DB.ExecQry("DELETE FROM ENT_TARSUOggetti", conn)
                DB.ExecQry("DELETE FROM ENT_TARSUTipiEsenzione", conn)

                contRigheErrore = 0
                contRighe = 0
                progr = 0

            ' Starts at 1 because row 0 is the header that AggiungiCampoNomeColonna matches
            ' against. With 101 sheet rows, r runs from 1 to 100.
            For r As Integer = 1 To wb.Sheets(0).Rows - 1
                contRighe += 1
                ' Both counters advance before the blank-row check and before any insert, so progr
                ' also counts blank and failing rows. Since progr becomes CodiceOggetto, codes can
                ' have gaps: if row 3 is blank, the objects get codes 1, 2 and 4.
                progr += 1
                ' The total is Rows including the header, so on a 101-row sheet the last message
                ' reads "Importazione riga 100 di 101".
                RaiseEvent MessaggioImport("Importazione riga " & contRighe.ToString & " di " & wb.Sheets(0).Rows.ToString & " con " & contRigheErrore.ToString & " errori", pathFile)

                If RigaVuota(wb.Sheets(0), r) Then Continue For

                ' A failure here skips only the rest of this row. Statements already run for the
                ' row stay in the database, so a contributor can exist without its denuncia.
                Try

                    Dim CodiceContribuente As String
                    Dim RagioneSociale As String
                    Dim CodFiscale As String
                    Dim PartitaIVA As String
                    Dim DataNascita As String
                    Dim Sesso As String
                    Dim ComuneIstat As String
                    Dim Cap As String
                    Dim Provincia As String


                    Dim Cognome As String
                    Dim Nome As String
                    Dim NascitaLuogo As String
                    Dim ResidenzaCodStrada As String
                    Dim ResidenzaIndirizzo As String
                    Dim ResidenzaCivico As String
                    Dim ResidenzaExtCivico As String
                    Dim ResidenzaScala As String
                    Dim ResidenzaPiano As String
                    Dim ResidenzaInterno As String
                    Dim ComuneProv As String
                    Dim ComuneCap As String
                    Dim ContribuenteEsiste As Boolean
                    Dim NascitaIstat As String
                    Dim ResidenzaIstat As String
                    Dim NumeroPratica As String

                    ' This key is reused by all three inserts for the row.
                    CodiceContribuente = AggiungiCampoNomeColonna(wb.Sheets(0), r, "CodiceAnagrafica")

                    ContribuenteEsiste = False
                    ' The table was emptied at the start of the run, so a match means an earlier
                    ' row of this same file already inserted the contributor. The first
                    ' occurrence's personal data is the one kept, and later rows only add denunce
                    ' and oggetti.
                    DB.ExecQry("SELECT * FROM ENT_TARSUAnagraficheContribuenti WHERE CodiceContribuente=" & DB.fNum(CodiceContribuente), dt, conn)
                    ContribuenteEsiste = (dt.Rows.Count > 0)

                    If Not ContribuenteEsiste Then


                        'campi anagrafici
                        Cognome = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Cognome")
                        Nome = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Nome")
                        RagioneSociale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "RagioneSociale")
                        CodFiscale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "CodFiscale")
                        ' Non-empty codes shorter than 11 characters get leading zeros, e.g.
                        ' "123456789" becomes "00123456789". Codes of 11 or more characters are
                        ' left as read.
                        If CodFiscale.Trim.Length > 0 And CodFiscale.Trim.Length < 11 Then CodFiscale = CodFiscale.PadLeft(11, "0"c)
                        PartitaIVA = AggiungiCampoNomeColonna(wb.Sheets(0), r, "PartitaIVA")
                        If PartitaIVA.Trim.Length > 0 And PartitaIVA.Trim.Length < 11 Then PartitaIVA = PartitaIVA.PadLeft(11, "0"c)
                        Sesso = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Sesso")
                        DataNascita = AggiungiCampoNomeColonna(wb.Sheets(0), r, "NascitaData")
                        NascitaLuogo = AggiungiCampoNomeColonna(wb.Sheets(0), r, "NascitaLuogo")
                        ' No province is passed, so the first comuni row with that name supplies
                        ' the code; the result is "" when no row matches.
                        NascitaIstat = OttieniCodiceISTAT(NascitaLuogo, "")
                        ResidenzaCodStrada = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaCodStrada")
                        ResidenzaIndirizzo = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaIndirizzo")
                        ResidenzaCivico = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaCivico")
                        ResidenzaExtCivico = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaExtCivico")
                        ResidenzaScala = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaScala")
                        ResidenzaPiano = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaPiano")
                        ResidenzaInterno = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaInterno")
                        ' Trimmed because it is used both as the province filter in
                        ' OttieniCodiceISTAT and as the stored value.
                        Provincia = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaProv").Trim
                        ComuneProv = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaLuogo")
                        ResidenzaIstat = OttieniCodiceISTAT(ComuneProv, Provincia)
                        ComuneCap = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ResidenzaCap").Trim


                        'registro
                        qry = "  INSERT INTO ENT_TARSUAnagraficheContribuenti(CodiceContribuente" & _
                              "                                   ,Cognome" & _
                              "                                   ,Nome" & _
                              "                                   ,RagioneSociale" & _
                              "                                   ,Sesso" & _
                              "                                   ,CodiceFiscale" & _
                              "                                   ,PartitaIVA" & _
                              "                                   ,DataNascita " & _
                              "                                   ,ComuneISTATNascita" & _
                              "                                   ,DescrizioneVia" & _
                              "                                   ,NumeroCivico" & _
                              "                                   ,Esponente" & _
                              "                                   ,ComuneIstat" & _
                              "                                   ,CAP" & _
                              "                                   ,Provincia) "

                        ' Values are matched to the column list above by position, 15 on each
                        ' side. Adding a column means adding its value at the same position.
                        qry &= " VALUES                                      (" & DB.fNum(CodiceContribuente) & _
                              "," & DB.fStr(Cognome) & _
                              "," & DB.fStr(Nome) & _
                              "," & DB.fStr(RagioneSociale) & _
                              "," & DB.fStr(Sesso) & _
                              "," & DB.fStr(CodFiscale) & _
                              "," & DB.fStr(PartitaIVA) & _
                              "," & DB.fDate(DataNascita) & _
                              "," & DB.fNum(NascitaIstat) & _
                              "," & DB.fStr(ResidenzaIndirizzo) & _
                              "," & DB.fNum(ResidenzaCivico) & _
                              "," & DB.fStr(ResidenzaExtCivico) & _
                              "," & DB.fNum(ResidenzaIstat) & _
                              "," & DB.fStr(ComuneCap) & _
                              "," & DB.fStr(Provincia) & ")"

                        DB.ExecQry(qry, conn)

                    End If

                    Dim AnnoDenuncia As String
                    Dim DataInizioPratica As String
                    Dim DataFinePratica As String
                    Dim DataUltimaVariazione As String
                    Dim ComponentiNucleo As String
                    Dim RiduzioneCodice As String
                    Dim RiduzioneDescrizione As String
                    Dim Mq As String


                    'testata

                    AnnoDenuncia = Fn.cnDate(AggiungiCampoNomeColonna(wb.Sheets(0), r, "DataInizioPratica")).Year.ToString
                    ' AnnoDenuncia, set just above, is the year of DataInizioPratica as converted
                    ' by Fn.cnDate, so the start date drives both the year and the date columns.
                    NumeroPratica = (AggiungiCampoNomeColonna(wb.Sheets(0), r, "NumeroPratica"))

                    CodiceContribuente = (CodiceContribuente)
                    DataInizioPratica = AggiungiCampoNomeColonna(wb.Sheets(0), r, "DataInizioPratica")
                    DataUltimaVariazione = AggiungiCampoNomeColonna(wb.Sheets(0), r, "DataUltimaVariazione")
                    DataFinePratica = AggiungiCampoNomeColonna(wb.Sheets(0), r, "DataFinePratica")
                    Mq = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Mq")
                    ComponentiNucleo = AggiungiCampoNomeColonna(wb.Sheets(0), r, "ComponentiNucleo")
                    RiduzioneCodice = AggiungiCampoNomeColonna(wb.Sheets(0), r, "RiduzioneCodice")
                    RiduzioneDescrizione = AggiungiCampoNomeColonna(wb.Sheets(0), r, "RiduzioneDescrizione")

                    ' Fifteen columns. CodiceOggetto ties this denuncia to the oggetto inserted
                    ' next for the same row.
                    qry = "  INSERT INTO ENT_TARSUDenunce(AnnoDenuncia" & _
                                             "                                  ,NumeroDenuncia" & _
                                             "                                ,CodiceContribuenteTARSU" & _
                                             "                                    ,DataDenuncia" & _
                                             "                                  ,DataVariazioneDenuncia" & _
                                             "                                    ,DataFineDenuncia" & _
                                             "                                   ,DescrizioneVecchiaVariazioneCessazione" & _
                                             "                                  ,CodiceOggetto" & _
                                             "                                  ,SuperficieDichiarata" & _
                                             "                                  ,SuperficieAccertata" & _
                                             "                                  ,AttivitaEconomica" & _
                                             "                                  ,DescrizioneAttivita" & _
                                             "                                  ,NumeroOccupanti" & _
                                             "                                  ,TipoEsenzioneRiduzione" & _
                                             "                                  ,DescrizioneEsenzioneRiduzione) "
                    qry &= "  VALUES                     (" & DB.fNum(AnnoDenuncia) & _
                                             "," & DB.fNum(NumeroPratica) & _
                                             "," & DB.fNum(CodiceContribuente) & _
                                             "," & DB.fDate(DataInizioPratica) & _
                                             "," & DB.fDate(DataUltimaVariazione) & _
                                             "," & DB.fDate(DataFinePratica) & _
                                             "," & DB.fStr("") & _
                                             "," & DB.fNum(CStr(progr)) & _
                                             "," & DB.fNum(Mq) & _
                                             "," & DB.fNum("") & _
                                             "," & DB.fStr("") & _
                                             "," & DB.fStr("") & _
                                             "," & DB.fNum(ComponentiNucleo) & _
                                             "," & DB.fStr(RiduzioneCodice) & _
                                             "," & DB.fStr(RiduzioneDescrizione) & ")"


                    DB.ExecQry(qry, conn)


                    Dim CodiceOggetto As String
                    Dim DescrizioneVia As String
                    Dim NumeroCivico As String
                    Dim Esponente As String
                    Dim PartitaCatastale As String
                    Dim SezioneCatastale As String
                    Dim FoglioCatastale As String
                    Dim NumeroMappaleCatastale As String
                    Dim SubalternoCatastale As String
                    Dim CodiceCategoriaCatastale As String
                    Dim ClasseCatastale As String
                    Dim NumProtocolloADT As String
                    Dim AnnoProtocolloADT As String
                    Dim RenditaCatastale As String
                    Dim SuperficeCatastale As String
                    Dim CodiceStradario As String

                    Dim AnnoDichiarazione As String
                    Dim NumeroDichiarazione As String
                    Dim DataDichiarazione As String
                    Dim SCatastale As String
                    Dim Interno As String
                    Dim Scala As String
                    Dim Piano As String



                    ' The oggetto reuses the denuncia's year, number and start date, so both rows
                    ' carry the same dichiarazione keys.
                    AnnoDichiarazione = AnnoDenuncia
                    NumeroDichiarazione = (NumeroPratica)
                    DataDichiarazione = DataInizioPratica
                    CodiceContribuente = (CodiceContribuente)
                    ' Must match the CodiceOggetto given to the denuncia above, or the denuncia
                    ' and the oggetto no longer pair up.
                    CodiceOggetto = CStr(progr)
                    CodiceStradario = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazioneCodStrada")
                    DescrizioneVia = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazioneIndirizzo")
                    NumeroCivico = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazioneCivico")
                    Esponente = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazioneExtCivico")
                    Scala = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazioneScala")
                    Piano = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazionePiano")
                    Interno = AggiungiCampoNomeColonna(wb.Sheets(0), r, "UbicazioneInterno")
                    ' Fields with no source column are set to empty strings and still go through
                    ' DB.fStr or DB.fNum like the read values.
                    PartitaCatastale = ""
                    SezioneCatastale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Sezione")
                    FoglioCatastale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Foglio")
                    NumeroMappaleCatastale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Numero")
                    SubalternoCatastale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Subalterno")
                    CodiceCategoriaCatastale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "Categoria")
                    ClasseCatastale = ""
                    NumProtocolloADT = ""
                    AnnoProtocolloADT = ""
                    RenditaCatastale = ""
                    SuperficeCatastale = AggiungiCampoNomeColonna(wb.Sheets(0), r, "SupCatastale")


                    ' Twenty columns, matched by position to the twenty values built below.
                    qry = "   INSERT INTO ENT_TARSUOggetti(AnnoDichiarazione" & _
                              "                                  ,NumeroDichiarazione" & _
                              "                                  ,DataDichiarazione" & _
                              "                                   ,CodiceContribuente" & _
                              "                                  ,CodiceOggetto" & _
                              "                                  ,DescrizioneVia" & _
                              "                                  ,NumeroCivico" & _
                              "                                  ,Esponente" & _
                              "                                  ,PartitaCatastale" & _
                              "                                  ,SezioneCatastale" & _
                              "                                  ,FoglioCatastale" & _
                              "                                  ,NumeroMappaleCatastale" & _
                              "                                  ,SubalternoCatastale" & _
                              "                                  ,CodiceCategoriaCatastale" & _
                              "                                  ,ClasseCatastale" & _
                              "                                  ,NumProtocolloADT" & _
                              "                                  ,AnnoProtocolloADT" & _
                              "                                  ,RenditaCatastale" & _
                              "                                  ,SuperficeCatastale" & _
                              "                                  ,CodiceStradario)  "

                    qry &= "  VALUES                      (" & DB.fNum(AnnoDichiarazione) & _
                              "," & DB.fNum(NumeroDichiarazione) & _
                              "," & DB.fDate(DataDichiarazione) & _
                              "," & DB.fNum(CodiceContribuente) & _
                              "," & DB.fNum(CodiceOggetto) & _
                              "," & DB.fStr(DescrizioneVia) & _
                              "," & DB.fNum(NumeroCivico) & _
                              "," & DB.fStr(Esponente) & _
                              "," & DB.fStr(PartitaCatastale) & _
                              "," & DB.fStr(SezioneCatastale) & _
                              "," & DB.fStr(FoglioCatastale) & _
                              "," & DB.fStr(NumeroMappaleCatastale) & _
                              "," & DB.fStr(SubalternoCatastale) & _
                              "," & DB.fStr(CodiceCategoriaCatastale) & _
                              "," & DB.fStr(ClasseCatastale) & _
                              "," & DB.fStr(NumProtocolloADT) & _
                              "," & DB.fNum(AnnoProtocolloADT) & _
                              "," & DB.fNum(RenditaCatastale) & _
                              "," & DB.fNum(SuperficeCatastale) & _
                              "," & DB.fStr(CodiceStradario) & ")"


                    DB.ExecQry(qry, conn)

                Catch ex As Exception
                    ' contRighe equals the sheet row index r, so "Errore riga 5" refers to r = 5,
                    ' the sixth sheet row counting the header.
                    contRigheErrore += 1
                    sw.WriteLine("Errore riga " & contRighe.ToString & ":" & ex.Message)
                End Try

            Next


            'Creo TIPIESENZIONE
            qry = "  INSERT INTO ENT_TARSUTipiEsenzione (TipoEsenzioneRiduzione,DescrizioneEsenzioneRiduzione) "
            ' Runs after the loop so it sees every denuncia inserted in this run; rows whose
            ' denuncia insert failed add no codes. When descriptions differ for one code, MAX
            ' keeps the greatest one. HAVING leaves out empty and null codes.
            qry = qry & "                                     SELECT TipoEsenzioneRiduzione,MAX(DescrizioneEsenzioneRiduzione) FROM ENT_TARSUDenunce GROUP BY TipoEsenzioneRiduzione " & _
                " HAVING TipoEsenzioneRiduzione<>'' AND TipoEsenzioneRiduzione IS NOT NULL "
            DB.ExecQry(qry, conn)

            ' Closes the log on the success path. The Finally block closes it again on every path,
            ' together with the workbook.
            sw.Close()

        Catch ex As Exception
            ' Rethrown to the caller after the Finally block has run.
            Throw ex
        Finally
            sw.Close()
            ' Releases the workbook whether the import succeeded or failed.
            wb.close()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up codice_istat by exact town name, and by province too only when provincia is
    ''' non-blank. The first returned row wins, and "" means no match, which callers pass straight
    ''' to DB.fNum.
    ''' </summary>
    Public Function OttieniCodiceISTAT(ByVal comune As String, ByVal provincia As String) As String

        Dim dt As DataTable = Nothing
        Dim qry As String

        qry = "  SELECT codice_istat "
        qry &= " FROM comuni "
        qry &= " WHERE comune=" & DB.fStr(comune)

        If provincia.Trim <> "" Then
            qry &= " AND provincia=" & DB.fStr(provincia)
        End If

        DB.ExecQry(qry, dt)

        If dt.Rows.Count > 0 Then
            Return dt.Rows(0).Item("codice_istat").ToString
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Scans the header row left to right, comparing trimmed, upper-cased headers with the
    ''' upper-cased name. nomeColonna itself is not trimmed. It is called for every field of every
    ''' row, so each call rescans the header. It returns "" when no header matches.
    ''' </summary>
    Public Function AggiungiCampoNomeColonna(ByVal sheet As NExcel.Sheet, ByVal rigacorrente As Integer, ByVal nomeColonna As String) As String


        For colonna As Integer = 0 To sheet.Columns - 1

            ' If a matching column's cell in this row has Nothing as Contents, the scan continues,
            ' so a later column with the same header can supply the value.
            If sheet.getCell(colonna, 0).Contents IsNot Nothing Then
                If sheet.getCell(colonna, 0).Contents.Trim.ToUpper = nomeColonna.ToUpper Then
                    If sheet.getCell(colonna, rigacorrente).Contents IsNot Nothing Then
                        ' Converts the cell's Value, not its Contents, to a string and trims it.
                        Return sheet.getCell(colonna, rigacorrente).Value.ToString.Trim
                    End If
                End If
            End If
        Next
        Return ""
    End Function

End Class
