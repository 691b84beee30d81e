' Writes one subject's verification block to a semicolon-separated report, comparing a TARSU
' declaration with metric data, DOCFA filings, SISTER cadastre properties and ICI declarations.
' The method first runs its lookups: the main-dwelling outcome, the appurtenance check, the DOCFA
' rows, the SISTER properties and the count of the subject's other declarations. It then writes
' sections in a fixed order: declared property (DTIMMSOG), declaration holders (DTSOGG), each
' metric-data unit with its holders (DMIMM/DMSOGG), DOCFA filings (DOC), each SISTER property with
' its holders (CATIMM/CATS), and ICI objects (ICI). Each section pairs a T line carrying column
' captions with D lines carrying values. Every line repeats the same leading identity columns, so
' any single line can be filtered without its neighbours.
Imports System.IO

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Writes only to sw, which is neither flushed nor closed here. cfpiva drives the DOCFA and
    ''' SISTER lookups, but the cf and piva printed on every line come from the first row of
    ''' tblIntestatariDenunceTarsu. Only row 0 of tblImmobiliDenunceTarsu is reported.
    ''' tblIntestatariDatiMetriciSister's row count is read directly, and it is also looped over, so
    ''' it must be a table, though it may be empty. The DOCFA, SISTER and ICI sections are skipped
    ''' when their tables are Nothing or empty.
    ''' </summary>
    Public Sub Elaborazione2StampaReport2(ByVal sw As StreamWriter, ByVal cfpiva As List(Of String), ByVal tblImmobiliDenunceTarsu As DataTable, ByVal tblIntestatariDenunceTarsu As DataTable, ByVal tblIntestatariDatiMetriciSister As DataTable, ByVal fIDCatastoSister As String, ByVal filtroSoloPosizioniAttive As Boolean, ByVal tblOggettiICI As DataTable)
        ' Starts at "0" so the Catasto SISTER Num.Imm column still shows a number when the SISTER
        ' lookup returns Nothing.
        Dim numAltreDenunce As String = "0"
        ' Stays empty when there are no declaration holders, so the label on every line is built
        ' from an empty number followed by " altre den.".
        Dim numAltreDenunceNumero As String = String.Empty

        ' Holds the main-dwelling outcome computed from the ICI objects. It goes into the
        ' "Abitazione principale" column of the DTIMMSOG detail line.
        Dim Esito As String

        'Calcolo Abitazione Principale
        Esito = Elaborazione2ICIAbitazionePrincipale(tblOggettiICI)

        Dim soloPertinenzaSenzaUtenza As Boolean

        ' True puts PERTINENZA in the fifth column of every line, and False leaves that column
        ' empty. It is computed from the same metric-data holder table that later drives the DMIMM
        ' loop.
        soloPertinenzaSenzaUtenza = Elaborazione2VerificaCasisticaPertinenza(tblIntestatariDatiMetriciSister)

        Dim tblDocfa As DataTable
        ' A Nothing or empty result writes N in the Docfa column and leaves out the whole DOC
        ' section.
        tblDocfa = Elaborazione2DocfaRicercaIntestatario(cfpiva)

        Dim tblAltreDenunceDocfaSister As DataTable
        ' Queried with only the catasto id and the tax code list, with the other filters passed as
        ' empty strings and False. The row count fills the last DTIMMSOG column, and each row
        ' produces its own CATIMM/CATS group further down.
        tblAltreDenunceDocfaSister = Elaborazione2OttieniImmobiliCatastoSISTER(fIDCatastoSister, "", "", "", "", False, cfpiva)

        ' For example, four SISTER rows set numAltreDenunce to "4" and the Catasto SISTER flag to
        ' S. A Nothing result leaves "0" and N.
        If tblAltreDenunceDocfaSister IsNot Nothing Then
            numAltreDenunce = tblAltreDenunceDocfaSister.Rows.Count.ToString
        End If

        'Testata
        Dim cf As String = String.Empty
        Dim piva As String = String.Empty

        ' cf and piva come from the first holder only and form the identity prefix of every line,
        ' including lines that describe other people. With no holders, both stay empty and
        ' NumeroDenunceSoggetto is not called.
        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            cf = tblIntestatariDenunceTarsu.Rows(0).Item("CodiceFiscale").ToString
            piva = tblIntestatariDenunceTarsu.Rows(0).Item("PartitaIVA").ToString

            ' One is subtracted from the returned count, and the numeric result is implicitly
            ' converted into the String variable. For example, a result of 3 stores "2", so every
            ' line's label reads "2 altre den.".
            numAltreDenunceNumero = NumeroDenunceSoggetto(cf, piva, filtroSoloPosizioniAttive) - 1
        End If

        Dim strRiga As String

        ' Every line shares the same prefix: counter, T or D marker, section code, cf, piva, the
        ' PERTINENZA flag and the other-declarations label. T lines then carry captions and D
        ' lines carry the matching values, so the two must keep the same column order.
        strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "T" & ";" & "DTIMMSOG" & ";"
        strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
        ' The thirteen space-padded captions match, in order, the thirteen values appended on the
        ' DTIMMSOG detail line. Adding or moving a column means changing both lines.
        strRiga &= " ;Sezione                                                                                     ;Foglio                                                                                     ;Numero                                                                                            ;Subalterno                                                                                     ;DT Superfice                                                                                    ;DT Cat.                                                                                             ;DT Indirizzo                                                                                                                                                ;Abitazione principale                                    ;Docfa                                                                             ;Dati Metrici                                                                                                                    ;Dati Metrici Num.Imm                                                               ;Catasto SISTER                                                                                                    ;Catasto SISTER Num.Imm                              ;"
        sw.WriteLine(strRiga)

        'Dettaglio
        strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "DTIMMSOG" & ";"
        ' Only row 0 of tblImmobiliDenunceTarsu is read, and its row count is not checked, so the
        ' caller must provide at least one property row. Any further rows never appear in the
        ' report.
        strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SezioneCatastale").ToString)
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("FoglioCatastale").ToString)
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("NumeroMappaleCatastale").ToString)
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SubalternoCatastale").ToString)
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SuperficieDichiarata").ToString)
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("CodiceCategoriaCatastale").ToString)
        ' Street name and civic number are joined with one space into a single address column.
        ' When both are empty, the value is a lone space before formatting.
        strRiga &= ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("DescrizioneVia").ToString & " " & tblImmobiliDenunceTarsu.Rows(0).Item("NumeroCivico").ToString)
        strRiga &= ";" & FormattaValoreCsv(Esito)
        ' Each S/N flag is S only when its table exists and has rows. The Dati Metrici flag is
        ' followed by that table's raw row count, and the SISTER flag by numAltreDenunce.
        strRiga &= ";" & IIf(tblDocfa IsNot Nothing AndAlso tblDocfa.Rows.Count > 0, "S", "N")
        strRiga &= ";" & IIf(tblIntestatariDatiMetriciSister IsNot Nothing AndAlso tblIntestatariDatiMetriciSister.Rows.Count > 0, "S", "N")
        strRiga &= ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows.Count.ToString)
        strRiga &= ";" & IIf(tblAltreDenunceDocfaSister IsNot Nothing AndAlso tblAltreDenunceDocfaSister.Rows.Count > 0, "S", "N")
        strRiga &= ";" & FormattaValoreCsv(numAltreDenunce)
        ' The trailing semicolon closes the last field, matching the caption line, which also ends
        ' with a separator.
        strRiga &= ";"

        sw.WriteLine(strRiga)

        ' DTSOGG writes one caption line and then one detail line per declaration holder, in table
        ' order. The prefix still shows the first holder's cf and piva on every line.
        strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "T" & ";" & "DTSOGG" & ";"
        strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
        strRiga &= ";" & "Cod.Contribuente" & ";" & "PartitaIVA" & ";" & "CodiceFiscale" & ";" & "Cognome" & ";" & "Nome" & ";" & "RagioneSociale" & ";" & "Via" & ";" & "Civico"
        sw.WriteLine(strRiga)
        ' With no holders, this loop runs zero times and only the caption line is written.
        For IndiceR As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
            strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "DTSOGG" & ";"
            strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("CodiceContribuente").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("PartitaIVA").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("CodiceFiscale").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("Cognome").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("Nome").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("RagioneSociale").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("DescrizioneVia").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceR).Item("NumeroCivico").ToString)
            sw.WriteLine(strRiga)
        Next

        Dim tblDatiMetrici As DataTable
        Dim tblDatiMetriciIntestatario As DataTable
        ' Each metric-data unit produces one DMIMM caption/detail pair and one DMSOGG group. Each
        ' pass makes two lookups keyed by that row's Uiu_Id.
        For IndiceR As Integer = 0 To tblIntestatariDatiMetriciSister.Rows.Count - 1
            ' Only row 0 of the returned unit table is read, so each Uiu_Id must resolve to at
            ' least one row.
            tblDatiMetrici = Elaborazione2OttieniImmobileDatiMetriciTarsu(tblIntestatariDatiMetriciSister.Rows(IndiceR).Item("Uiu_Id").ToString)

            ' On DMIMM lines, and on the DMSOGG caption line, four spaces follow the counter
            ' inside the first field. DMSOGG detail lines do not have them.
            strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & "    " & ";" & "T" & ";" & "DMIMM" & ";"
            strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
            ' The seven captions line up with the seven unit values below, with Indirizzo before
            ' Categoria.
            strRiga &= ";Sezione                                                            ;Foglio                                                             ;Numero                                                             ;Subalterno                                                      ;Indirizzo                                                                       ;Categoria                                                             ;Superifcie;"
            sw.WriteLine(strRiga)

            strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & "    " & ";" & "D" & ";" & "DMIMM" & ";"
            strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("SezUrb").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("Foglio").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("Numero").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("Sub").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("IndirizzoFabbricato").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("Categoria").ToString)
            strRiga &= ";" & FormattaValoreCsv(tblDatiMetrici.Rows(0).Item("Superficie").ToString)
            strRiga &= ";"
            sw.WriteLine(strRiga)

            ' Lists every holder of the same unit. An empty result leaves the DMSOGG caption line
            ' on its own.
            tblDatiMetriciIntestatario = Elaborazione2OttieniIntestatarioDatiMetriciTarsu(tblIntestatariDatiMetriciSister.Rows(IndiceR).Item("Uiu_Id").ToString)

            strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & "    " & ";" & "T" & ";" & "DMSOGG" & ";"
            strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
            ' The leading ";;;" leaves two empty columns before the tax code. The detail lines use
            ' the same gap, which keeps captions and values aligned.
            strRiga &= ";;;Cod.Fiscale/P.IVA                                                                     ;Cognome/Denominazione                                                                            ;Nome                                                                                    ;Sesso                                                                                    ;DataNascita                                                                                    ;Comune                                                                                    ;Provincia                                                                                   ;"
            sw.WriteLine(strRiga)

            For II As Integer = 0 To tblDatiMetriciIntestatario.Rows.Count - 1

                strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "DMSOGG" & ";"
                strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                ' No separator is added before the tax code, because ";;;" already ends with one.
                strRiga &= ";;;"
                strRiga &= FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("CF").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("Denominazione").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("Nome").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("Sesso").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("DataNascita").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("comune").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDatiMetriciIntestatario.Rows(II).Item("provincia").ToString)
                strRiga &= ";"
                sw.WriteLine(strRiga)
            Next
        Next

        ' The DOC section uses the same existence test as the Docfa S/N flag, so it appears
        ' exactly when that flag is S.
        If tblDocfa IsNot Nothing AndAlso tblDocfa.Rows.Count > 0 Then

            ' The caption line's section code is "DOC" padded with spaces, while detail lines
            ' write "DOC" unpadded.
            strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "T" & ";" & "DOC    " & ";"
            strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
            ' The eight captions correspond, in order, to the eight DOCFA values on each detail
            ' line.
            strRiga &= ";Periodo Riferimento                                                            ;Prot.DOCFA                                                                   ;Cod.Fiscale/P.IVA                                                 ;Denominazione                                                             ;Indirizzo                                                                     ;Tipo Variazione                                                       ;Categoria                                                                      ;Superfice"
            sw.WriteLine(strRiga)

            For II As Integer = 0 To tblDocfa.Rows.Count - 1

                strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "DOC" & ";"
                strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("PeriodoRiferimento").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("ProtocolloDOCFA").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("CFPIVA").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("Denominazione").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("IndirizzoIncrocio").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("DescrizioneVariazione").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("Categoria").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblDocfa.Rows(II).Item("SuperficieCatastale").ToString)
                strRiga &= ";"
                sw.WriteLine(strRiga)
            Next
        End If

        ' Unlike the other sections, the CATIMM caption is repeated for each SISTER property. Each
        ' property becomes its own caption/detail pair followed by its CATS holder group.
        If tblAltreDenunceDocfaSister IsNot Nothing AndAlso tblAltreDenunceDocfaSister.Rows.Count > 0 Then
            For II As Integer = 0 To tblAltreDenunceDocfaSister.Rows.Count - 1

                strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "T" & ";" & "CATIMM" & ";"
                strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                ' The nine captions match, in order, the nine cadastre values written on the
                ' detail line below.
                strRiga &= ";SEZIONE                                                                                   ;INDIRIZZO                                                                                   ;Categoria                                                                             ;Classe                                                                             ;Consistenza                                                                             ;Superficie                                                                             ;RenditaLire                                                                             ;RenditaEuro                                                                             ;Annotazione; "

                sw.WriteLine(strRiga)

                strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "CATIMM" & ";"
                strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("SezioneUrbana").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("IndirizImmobile").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("Categoria").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("Classe").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("Consistenza").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("Superficie").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("RenditaLire").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("RenditaEuro").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblAltreDenunceDocfaSister.Rows(II).Item("Annotazione").ToString)
                strRiga &= ";"
                sw.WriteLine(strRiga)

                ' Holders are looked up by the row's fIDImport and IdentificativoImmobile. The
                ' variable is typed Object, so Rows and Item below are resolved by late binding at
                ' run time.
                Dim tblCatastoSisterIntestatario As Object = Elaborazione2OttieniIntestatariCatastoSISTER(tblAltreDenunceDocfaSister.Rows(II).Item("fIDImport").ToString, tblAltreDenunceDocfaSister.Rows(II).Item("IdentificativoImmobile").ToString)

                strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "T" & ";" & "CATS" & ";"
                strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                strRiga &= ";DataReg.                                                                                          ;Num.Nota                                                                                      ;Cod.Fiscale/P.IVA                                                                                    ;Denominazione                                                                                       ;DataNas                                                                                      ;Quota                                                                                      ;Descrizione diritto                                                                                       ;"
                sw.WriteLine(strRiga)

                ' Each holder of the current SISTER property becomes one CATS detail line. The
                ' prefix still carries the report subject's cf and piva, not the holder's.
                For III As Integer = 0 To tblCatastoSisterIntestatario.Rows.Count - 1

                    strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "CATS" & ";"
                    strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("DataReg").ToString)
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("NumNota").ToString)
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("CodiceFiscale").ToString)
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("Denominazione").ToString)
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("DatNas").ToString)
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("Quota").ToString)
                    strRiga &= ";" & FormattaValoreCsv(tblCatastoSisterIntestatario.Rows(III).Item("DescrizioneDirittto").ToString)
                    strRiga &= ";"
                    sw.WriteLine(strRiga)
                Next
            Next
        End If

        ' The ICI section is skipped when tblOggettiICI is Nothing or empty. Each object row is
        ' read again through a detail lookup instead of being printed directly.
        If tblOggettiICI IsNot Nothing AndAlso tblOggettiICI.Rows.Count > 0 Then

            strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "T" & ";" & "ICI     " & ";"
            strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
            ' The fifteen captions match, in order, the fifteen detail values written for each ICI
            ' object.
            strRiga &= ";AnnoDich.                                                                      ;Num.Dich.                                                                         ;CodiceFiscale                                                               ;PartitaIVA                                                               ;Cognome                                                              ;Nome                                                                ;RagioneSociale                                                               ;CodiceOggetto                                                               ;Abit.Princ.                                                                        ;Sezione                                                                        ;Foglio                                                                        ;Numero                                                                ;Subalterno                                                               ;Indirizzo                                                                      ;Civico;"
            sw.WriteLine(strRiga)

            Dim tblICI As DataTable

            For II As Integer = 0 To tblOggettiICI.Rows.Count - 1

                ' The detail is fetched by declaration year, declaration number and object code
                ' taken from the object row. Only row 0 of the result is read, so each key must
                ' match at least one row.
                tblICI = Elaborazione2OggettiICIDettaglio(tblOggettiICI.Rows(II).Item("AnnoDichiarazione").ToString, tblOggettiICI.Rows(II).Item("NumeroDichiarazione").ToString, tblOggettiICI.Rows(II).Item("CodiceOggetto").ToString)

                strRiga = FormattaValoreCsv(Elaborazione2NumeroVerificheReport2) & ";" & "D" & ";" & "ICI" & ";"
                strRiga &= FormattaValoreCsv(cf) & ";" & FormattaValoreCsv(piva) & ";" & IIf(soloPertinenzaSenzaUtenza = True, "PERTINENZA", "") & ";" & FormattaValoreCsv(numAltreDenunceNumero & " altre den.")
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("AnnoDichiarazione").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("NumeroDichiarazione").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("CodiceFiscale").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("PartitaIVA").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("Cognome").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("Nome").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("RagioneSociale").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("CodiceOggetto").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("AbitazionePrincipale").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("SezioneCatastale").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("FoglioCatastale").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("Mappale").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("Subalterno").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("DenominazioneVia").ToString)
                strRiga &= ";" & FormattaValoreCsv(tblICI.Rows(0).Item("NumeroCivico").ToString)
                strRiga &= ";"
                sw.WriteLine(strRiga)

            Next
        End If

    End Sub
End Class
