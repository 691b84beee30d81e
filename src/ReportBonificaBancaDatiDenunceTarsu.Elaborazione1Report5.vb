Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Writes one property's block to sw in a fixed order: property summary, declared owners,
    ''' Docfa, SISTER units with their owners, successions, leases, data-metrics units with their
    ''' owners, ICI objects. An optional table that is Nothing or has no rows skips its whole
    ''' section, header included. tblImmobiliDenunceTarsu and tblIntestatariDenunceTarsu are read
    ''' without a Nothing check. The writer is neither flushed nor closed here, so the caller keeps
    ''' ownership of it.
    ''' </summary>
    Public Sub Elaborazione1StampaReport5(ByVal sw As System.IO.StreamWriter, ByVal tblImmobiliDenunceTarsu As DataTable, ByVal tblIntestatariDenunceTarsu As DataTable, _
                                    ByVal tblDocfa As DataTable, ByVal tblImmobiliCatastoSISTER As DataTable, _
                                    ByVal tblSuccessioni As DataTable, ByVal tblLocazioni As DataTable, ByVal tblOggettiICI As DataTable, ByVal tblImmobiliDatiMetriciSister As DataTable)

        Dim strLettura As String
        ' Starts as "0" so the SISTER count column of the summary row is never empty. When
        ' tblImmobiliCatastoSISTER is Nothing the assignment below is skipped, and "0" is printed
        ' next to the "N" flag.
        Dim strConCatastoSISTER As String = "0"
        ' Printed only in the Abitazione principale column of the summary row. The ICI section at
        ' the end prints each object's own AbitazionePrincipale value instead of this one.
        Dim strConAbitazionePrincipale As String

        ' Computed once before anything is written, from the same ICI table whose objects are
        ' listed at the end.
        strConAbitazionePrincipale = Elaborazione1ICIAbitazionePrincipale(tblOggettiICI)

        Dim strImmobiliDatiMetrici As String
        ' Nothing and an empty table give the same label, "0 Imm.DatiMetrici"; a table with 3 rows
        ' gives "3 Imm.DatiMetrici". The label is repeated on every line of the block.
        If tblImmobiliDatiMetriciSister Is Nothing Then
            strImmobiliDatiMetrici = "0 Imm.DatiMetrici"
        Else
            strImmobiliDatiMetrici = tblImmobiliDatiMetriciSister.Rows.Count.ToString & " Imm.DatiMetrici"
        End If
        ' The count is taken here, ahead of the SISTER section, because it goes into the summary
        ' row, which is written before any section. A table with 2 units gives "2", and a table
        ' with no rows gives "0" together with the "N" flag.
        If Not tblImmobiliCatastoSISTER Is Nothing Then
            strConCatastoSISTER = tblImmobiliCatastoSISTER.Rows.Count.ToString
        End If

        ' Both codes start as String.Empty rather than Nothing, so the .Trim calls in the
        ' person-type test below work even when the owner table has no rows.
        Dim CodiceFiscale As String = String.Empty
        Dim PartitaIVA As String = String.Empty
        ' Only the first owner feeds the summary row; with no owners both codes stay empty instead
        ' of failing.
        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            ' Item returns DBNull for a null cell, and DBNull's ToString gives an empty string. A
            ' missing code therefore reads as empty and counts as length 0 in the test below; it
            ' does not raise an error.
            CodiceFiscale = tblIntestatariDenunceTarsu.Rows(0).Item("CodiceFiscale").ToString
            PartitaIVA = tblIntestatariDenunceTarsu.Rows(0).Item("PartitaIVA").ToString
        End If
        ' A trimmed fiscal code or VAT number of exactly 11 characters marks a legal person. A
        ' 16-character CodiceFiscale with an empty PartitaIVA gives "Persona Fisica"; an 11-digit
        ' PartitaIVA gives "Persona Giuridica" whatever the CodiceFiscale holds. With no owners
        ' both are empty and the result is "Persona Fisica".
        Dim ModalitàCalcoloICI As String = IIf((CodiceFiscale.Trim.Length = 11 Or PartitaIVA.Trim.Length = 11), "Persona Giuridica", "Persona Fisica")

        ' Every line starts with the same four fields: the verification number, T for a header row
        ' or D for a data row, a section code, and the data-metrics label. The verification number
        ' is read again for each line, so it must not change during this call for all lines of the
        ' block to share it. Header labels go out as raw text, not through Fn.FormattaValoreCsv,
        ' and their trailing spaces are written as they stand.
        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;DTIMMSOG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
        ' The label order must match the field order of the D row built below. That order is the
        ' two codes, the four cadastral identifiers, the declared surface, the category and the
        ' address, followed by the principal-home text, the Docfa flag, the SISTER flag and count,
        ' and the successions and leases flags. A new column has to go in at the same position in
        ' both places.
        strLettura &= ";Cod.Fiscale                         "
        strLettura &= ";P.IVA                                 "
        strLettura &= ";Sezione                                                                                     "
        strLettura &= ";Foglio                                                                                     "
        strLettura &= ";Numero                                                                                            "
        strLettura &= ";Subalterno                                                                                     "
        strLettura &= ";DT Superfice                                                                                    "
        strLettura &= ";DT Cat.                                                                                             "
        strLettura &= ";DT Indirizzo                                                                                                                                                 "

        ' From this label on, the columns hold values derived from the other tables rather than
        ' from the declared property row. The SISTER unit count sits in its own column between the
        ' SISTER flag and Successioni.
        strLettura &= ";Abitazione principale                                    "
        strLettura &= ";Docfa                                                                             "
        strLettura &= ";Catasto SISTER                                                                                                    "
        strLettura &= ";Catasto SISTER Num.Imm                              "
        strLettura &= ";Successioni                                                                                   "
        strLettura &= ";Locazioni                                                                                 "


        ' The closing separator leaves an empty last field, as the data row ends with one after
        ' its last flag.
        strLettura &= ";"
        ' Each WriteLine ends the line with the writer's NewLine, which is Environment.NewLine
        ' unless the caller has changed it on sw.
        sw.WriteLine(strLettura)

        ' Only the first row of tblImmobiliDenunceTarsu is read, so the caller must pass at least
        ' one row; an empty table raises IndexOutOfRangeException after the header line is already
        ' in sw. Street and civic number share one field, joined by a space, so two empty values
        ' still print a single space.
        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;DTIMMSOG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                      Fn.FormattaValoreCsv(CodiceFiscale) & ";" & Fn.FormattaValoreCsv(PartitaIVA) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SezioneCatastale").ToString) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("FoglioCatastale").ToString) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("NumeroMappaleCatastale").ToString) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SubalternoCatastale").ToString) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SuperficieDichiarata").ToString) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("CodiceCategoriaCatastale").ToString) & _
                        ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("DescrizioneVia").ToString & " " & tblImmobiliDenunceTarsu.Rows(0).Item("NumeroCivico").ToString) & _
                        ";" & Fn.FormattaValoreCsv(strConAbitazionePrincipale) & "" & ";"

        ' Each flag uses the same Nothing-or-empty test as its section further down, so "S" means
        ' that section is written below and "N" means it is skipped.
        strLettura &= IIf(Not tblDocfa Is Nothing AndAlso tblDocfa.Rows.Count > 0, "S", "N") & ";"
        ' This appends two fields, the S/N flag and the row count, matching the two SISTER
        ' headers; the count stays "0" when the table is Nothing.
        strLettura &= IIf(Not tblImmobiliCatastoSISTER Is Nothing AndAlso tblImmobiliCatastoSISTER.Rows.Count > 0, "S", "N") & ";" & Fn.FormattaValoreCsv(strConCatastoSISTER) & ";"
        ' Successions are flagged as soon as tblSuccessioni has rows, although each succession's
        ' detail tables are only fetched in the section below.
        strLettura &= IIf(Not tblSuccessioni Is Nothing AndAlso tblSuccessioni.Rows.Count > 0, "S", "N") & ";"
        ' Leases are flagged "S" for any row. The section below writes nothing for a row whose
        ' TipoFlusso matches no handled import kind, so an "S" here can still be followed by no
        ' lease lines.
        strLettura &= IIf(Not tblLocazioni Is Nothing AndAlso tblLocazioni.Rows.Count > 0, "S", "N") & ";"

        ' This line completes the summary pair. The owner section that follows is written for
        ' every property and has no flag of its own.
        sw.WriteLine(strLettura)


        ' The owner header is plain labels with no padding. Neither it nor the data rows below end
        ' with a separator, so the eight labels line up with the eight values of each DTSOGG row.
        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;DTSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
        strLettura &= ";Cod.Contribuente;PartitaIVA;CodiceFiscale;Cognome;Nome;RagioneSociale;Via;Civico"
        sw.WriteLine(strLettura)
        ' With no owners only the DTSOGG header is written.
        For intCount As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
            ' Unlike the summary row, this row puts the P.IVA column before the fiscal code and
            ' keeps street and civic number in separate fields. Every owner is written here, not
            ' only the first one used for the summary.
            strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;DTSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("CodiceContribuente").ToString()) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("PartitaIVA").ToString) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("CodiceFiscale").ToString()) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("Cognome").ToString) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("Nome").ToString) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("RagioneSociale").ToString) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("DescrizioneVia").ToString) & ";" & _
            Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(intCount).Item("NumeroCivico").ToString)
            sw.WriteLine(strLettura)
        Next

        'DOCFA
        If Not tblDocfa Is Nothing AndAlso tblDocfa.Rows.Count > 0 Then

            ' The header carries the section code padded as "DOC    " while the data rows carry
            ' "DOC", so anything that groups lines by that field has to trim it.
            strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;DOC    ;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
            ' The Docfa header has eight labels for the eight values of each data row. The data
            ' rows end with a separator and the header does not, so a D row has one extra empty
            ' field at the end.
            strLettura &= ";Periodo Riferimento                                                            "
            strLettura &= ";Prot.DOCFA                                                                   "
            strLettura &= ";Cod.Fiscale/P.IVA                                                 "
            strLettura &= ";Denominazione                                                             "
            strLettura &= ";Indirizzo                                                                     "
            strLettura &= ";Tipo Variazione                                                       "
            strLettura &= ";Categoria                                                                      "
            strLettura &= ";Superfice"
            sw.WriteLine(strLettura)
            ' One DOC line is written per Docfa row, in table order, under the single header
            ' above.
            For intCount As Integer = 0 To tblDocfa.Rows.Count - 1
                ' CFPIVA fills the combined Cod.Fiscale/P.IVA column and IndirizzoIncrocio fills
                ' Indirizzo. The header labels are free text, so a renamed source column only
                ' needs its key changed in this row.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;DOC;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("PeriodoRiferimento").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("ProtocolloDOCFA").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("CFPIVA").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("Denominazione").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("IndirizzoIncrocio").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("DescrizioneVariazione").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("Categoria").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblDocfa.Rows(intCount).Item("SuperficieCatastale").ToString) & ";"

                sw.WriteLine(strLettura)
            Next
        End If

        'Catasto SISTER
        If Not tblImmobiliCatastoSISTER Is Nothing AndAlso tblImmobiliCatastoSISTER.Rows.Count > 0 Then
            For intCount As Integer = 0 To tblImmobiliCatastoSISTER.Rows.Count - 1
                ' The header sits inside the loop, so every SISTER unit gets its own CATIMM header
                ' and data row, followed by its CATS owners.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;CATIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                ' There are nine labels for the nine CATIMM values, in the same order. The
                ' Annotazione label closes with "; ", so the header ends with one more field that
                ' holds a single space.
                strLettura &= ";SEZIONE                                                                                   "
                strLettura &= ";INDIRIZZO                                                                                   "
                strLettura &= ";Categoria                                                                             "
                strLettura &= ";Classe                                                                             "
                strLettura &= ";Consistenza                                                                             "
                strLettura &= ";Superficie                                                                             "
                strLettura &= ";RenditaLire                                                                             "
                strLettura &= ";RenditaEuro                                                                             "
                strLettura &= ";Annotazione; "
                sw.WriteLine(strLettura)


                ' The keys are column names of tblImmobiliCatastoSISTER and are looked up as
                ' spelled, IndirizImmobile included. Only the label text in the header above can
                ' change freely.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;CATIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("SezioneUrbana").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("IndirizImmobile").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("Categoria").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("Classe").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("Consistenza").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("Superficie").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("RenditaLire").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("RenditaEuro").ToString) & ";" & _
                Fn.FormattaValoreCsv(tblImmobiliCatastoSISTER.Rows(intCount).Item("Annotazione").ToString) & ";"

                ' Right after this row, the unit's owners are fetched with its fIDImport and
                ' IdentificativoImmobile values, both passed as text. One lookup therefore runs
                ' for each SISTER unit.
                sw.WriteLine(strLettura)

                ' The owner table is held As Object, so Rows and Item below are bound late at run
                ' time. This only compiles with Option Strict Off, and a wrong member name fails
                ' only when the line runs.
                Dim tblIntestatariImmobili As Object = Elaborazione1OttieniIntestatariCatastoSISTER(tblImmobiliCatastoSISTER.Rows(intCount).Item("fIDImport").ToString, tblImmobiliCatastoSISTER.Rows(intCount).Item("IdentificativoImmobile").ToString)

                ' The CATS header follows the owner lookup. If that lookup throws, the unit's
                ' CATIMM lines are already in sw but no CATS header follows them.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;CATS;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                ' Seven labels and a closing separator match the seven values and trailing
                ' separator of each CATS row. DatNas fills the DataNas column, and CodiceFiscale
                ' fills Cod.Fiscale/P.IVA.
                strLettura &= ";DataReg.                                                                                          "
                strLettura &= ";Num.Nota                                                                                      "
                strLettura &= ";Cod.Fiscale/P.IVA                                                                                    "
                strLettura &= ";Denominazione                                                                                       "
                strLettura &= ";DataNas                                                                                      "
                strLettura &= ";Quota                                                                                      "
                strLettura &= ";Descrizione diritto                                                                                       "
                strLettura &= ";"
                sw.WriteLine(strLettura)
                ' A unit with no owners still gets its CATS header.
                For intCountSISTER As Integer = 0 To tblIntestatariImmobili.Rows.Count - 1
                    ' Column keys such as DescrizioneDirittto are looked up by string, so they
                    ' must match the returned table's spelling; a missing key raises
                    ' ArgumentException only when the row is written.
                    strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;CATS;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("DataReg").ToString) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("NumNota").ToString) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("CodiceFiscale").ToString) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("Denominazione").ToString) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("DatNas").ToString) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("Quota").ToString) & ";" & _
                      Fn.FormattaValoreCsv(tblIntestatariImmobili.Rows(intCountSISTER).Item("DescrizioneDirittto").ToString) & ";"
                    sw.WriteLine(strLettura)
                Next

            Next
        End If



        'SUCCESSIONI
        If Not tblSuccessioni Is Nothing AndAlso tblSuccessioni.Rows.Count > 0 Then

            ' Each succession row produces four blocks in a fixed order: deceased, properties,
            ' heirs, then devolutions. With several successions the four blocks repeat, and each
            ' group starts with its own SUCCDEF header.
            For intSuccessione As Integer = 0 To tblSuccessioni.Rows.Count - 1

                ' All four detail lookups use the same fiddefunto key of the succession row.
                Dim tblDefunti As DataTable = Successioni.DettaglioDefunto(tblSuccessioni.Rows(intSuccessione).Item("fiddefunto").ToString)
                Dim tblImmobiliSuccessione As DataTable = Successioni.DettaglioImmobili(tblSuccessioni.Rows(intSuccessione).Item("fiddefunto").ToString)
                Dim tblEredi As DataTable = Successioni.DettaglioEredi(tblSuccessioni.Rows(intSuccessione).Item("fiddefunto").ToString)
                Dim tblDevoluzioni As DataTable = Successioni.DettaglioDevoluzioni(tblSuccessioni.Rows(intSuccessione).Item("fiddefunto").ToString)

                ' All four detail tables are fetched before this header. A lookup that throws
                ' leaves no lines at all for this succession, while earlier successions are
                ' already in sw.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;SUCCDEF;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                strLettura &= ";Anno                                                                "
                strLettura &= ";Numero                                                                "
                strLettura &= ";Data apertura                                                               "
                strLettura &= ";Cod.Fiscale                                                              "
                strLettura &= ";Cognome                                                                       "
                strLettura &= ";Nome                                                                       "
                strLettura &= ";Data nascita                                                                      "
                strLettura &= ";Indirizzo residenza                                                                      "
                strLettura &= ";Città residenza                                                                      "
                strLettura &= ";Tipo dichiarazione; "
                sw.WriteLine(strLettura)
                ' The year gets "20" in front, so an Anno of "15" prints as "2015". Only the first
                ' deceased row is read; an empty result raises IndexOutOfRangeException.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;SUCCDEF;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv("20" & tblDefunti.Rows(0).Item("Anno").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("Numero").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("DataApertura").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("CFDefunto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("CognomeDefunto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("NomeDefunto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("DataNascitaDefunto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("IndirizzoResidenzaDefunto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("CittaResidenzaDefunto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(tblDefunti.Rows(0).Item("DescrizioneTipoDichiarazione").ToString) & ";"
                sw.WriteLine(strLettura)


                ' There are nine labels and a closing separator for the nine values of each
                ' property row.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;SUCCIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                strLettura &= ";Progressivo                                                                "
                strLettura &= ";Indirizzo                                                                "
                strLettura &= ";Comune                                                "
                strLettura &= ";Diritto                                                              "
                strLettura &= ";Sezione                                                     "
                strLettura &= ";Foglio                                                    "
                strLettura &= ";Numero                                                         "
                strLettura &= ";Subalterno                                                     "
                strLettura &= ";Quota defunto                                                   "
                strLettura &= ";"
                sw.WriteLine(strLettura)
                ' An empty property list leaves the SUCCIMM header on its own; the same holds for
                ' the heirs and devolutions below.
                For Each row As DataRow In tblImmobiliSuccessione.Rows
                    ' Particella1 and Subalterno1 fill the Numero and Subalterno columns.
                    ' ProgressivoImmobile is printed in its own column, and the devolution rows
                    ' print a column with the same name.
                    strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;SUCCIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("ProgressivoImmobile").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("IndirizzoImmobile").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("comune").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("DescrizioneDiritto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Sezione").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Foglio").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Particella1").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Subalterno1").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("QuotaDefunto").ToString) & ";"
                    sw.WriteLine(strLettura)
                Next


                ' There are six labels and a closing separator for the six values of each heir
                ' row.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;SUCCERED;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                strLettura &= ";Progressivo                                                                "
                strLettura &= ";Cod.Fiscale                                                 "
                strLettura &= ";Denominazione                                                     "
                strLettura &= ";Data nascita                                                      "
                strLettura &= ";Indirizzo residenza                                           "
                strLettura &= ";Comune residenza                                                     "
                strLettura &= ";"
                sw.WriteLine(strLettura)

                ' tblEredi is iterated without a Nothing check, so DettaglioEredi must return a
                ' table, even an empty one. The same holds for the property and devolution tables.
                For Each row As DataRow In tblEredi.Rows
                    strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;SUCCERED;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("ProgressivoErede").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("CFErede").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Denominazione").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("DataNascita").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Indirizzo").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("CittaResidenza").ToString) & ";"
                    sw.WriteLine(strLettura)
                Next


                ' Devolution rows reuse the SUCCERED code of the heirs block, so only their own
                ' header row and their place after the heirs tell them apart.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;SUCCERED;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                ' There are four labels, each matching one value of the devolution rows below.
                strLettura &= ";Progressivo Erede                                                                "
                strLettura &= ";Progressivo Immobile                                                              "
                strLettura &= ";Quota Devoluta                                                             "
                strLettura &= ";Agevolazione prima casa"
                strLettura &= ";"
                sw.WriteLine(strLettura)

                ' A reader has to switch layouts at the second SUCCERED header. Rows before it
                ' carry six values, and rows after it carry four.
                For Each row As DataRow In tblDevoluzioni.Rows
                    strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;SUCCERED;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("ProgressivoErede").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("ProgressivoImmobile").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("QuotaDevoluta").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("AgevolazionePrimaCasa").ToString) & ";"

                    sw.WriteLine(strLettura)
                Next
            Next
        End If

        'LOCAZIONI
        If Not tblLocazioni Is Nothing AndAlso tblLocazioni.Rows.Count > 0 Then
            ' Each lease row is handled by its TipoFlusso. The telematic kinds produce LOCT,
            ' LOCTSOGG and LOCTIMM blocks, and the manual kind produces LOCM and LOCMSOGG. Each
            ' block repeats per lease with its own header.
            For intContratto As Integer = 0 To tblLocazioni.Rows.Count - 1
                ' TipoFlusso is compared as text against the enum values turned into integers and
                ' then strings, so the column must hold the bare numeric code. A flow type
                ' matching neither case writes nothing at all for that contract, not even a
                ' header.
                Select Case tblLocazioni.Rows(intContratto).Item("TipoFlusso").ToString
                    ' Both telematic import kinds share one layout and the same three detail
                    ' lookups by IDDati.
                    Case Fn.cnInt(Locazioni.TipoImport.ContrattiTelematici).ToString, Fn.cnInt(Locazioni.TipoImport.ContrattiTelematiciConIdentificativi).ToString

                        ' If LocazioneTelematicaDettaglio returns no rows, the LOCT header is
                        ' still written and the data row then fails on Rows(0). The exception
                        ' leaves this method with that header as the last line in sw.
                        Dim tblContratto As DataTable = Locazioni.LocazioneTelematicaDettaglio(tblLocazioni.Rows(intContratto).Item("IDDati").ToString)
                        ' Parties and properties are fetched with the same IDDati as the contract.
                        ' All three lookups run before the LOCT header, so one that throws writes
                        ' nothing for this lease.
                        Dim tblSoggetti As DataTable = Locazioni.LocazioneTelematicaDettaglioSoggetto(tblLocazioni.Rows(intContratto).Item("IDDati").ToString)
                        Dim tblImmobili As DataTable = Locazioni.LocazioneTelematicaDettaglioImmobili(tblLocazioni.Rows(intContratto).Item("IDDati").ToString)

                        ' There are twelve labels for the twelve contract values. Descrizione
                        ' fills the Tipo canone column, and DescrizioneOggetto fills the Oggetto
                        ' column.
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;LOCT;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                        strLettura &= ";Anno                                                                "
                        strLettura &= ";Serie                                                              "
                        strLettura &= ";Numero                                                               "
                        strLettura &= ";Data registrazione                                                              "
                        strLettura &= ";Data stipula                                                                "
                        strLettura &= ";Oggetto                                                                          "
                        strLettura &= ";Importo canone                                                                     "
                        strLettura &= ";Tipo canone                                                    "
                        strLettura &= ";Data inizio                                                               "
                        strLettura &= ";Data fine                                                               "
                        strLettura &= ";Indirizzo                                                               "
                        strLettura &= ";Comune "
                        sw.WriteLine(strLettura)
                        ' Only the first contract row is used. Column keys match without regard to
                        ' case when a single column fits, so "NUmero" also finds a column spelled
                        ' "Numero".
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;LOCT;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("Anno").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("Serie").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("NUmero").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("FDataRegistrazione").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("FDataStipula").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("DescrizioneOggetto").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("ImpCanone").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("Descrizione").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("FDataInizio").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("FDataFine").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("Indirizzo").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblContratto.Rows(0).Item("Comune").ToString) & ";"
                        sw.WriteLine(strLettura)

                        ' There are nine labels and a closing separator. DescrizioneTipoSoggetto
                        ' fills the Soggetto column, and the date columns are printed as their
                        ' text, with no date parsing in this method.
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;LOCTSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                        strLettura &= ";Progressivo                                                                "
                        strLettura &= ";Soggetto                                                                    "
                        strLettura &= ";Cod.Fiscale                                                      "
                        strLettura &= ";Data nascita                                                      "
                        strLettura &= ";Indrizzo residenza                                                     "
                        strLettura &= ";Civico                                                     "
                        strLettura &= ";Comune residenza                                                  "
                        strLettura &= ";Data subentro                                                      "
                        strLettura &= ";Data cessione                                                     "
                        strLettura &= ";"
                        sw.WriteLine(strLettura)
                        ' Every party of the contract is written, in the order tblSoggetti returns
                        ' them. The table is iterated without a Nothing check.
                        For Each row As DataRow In tblSoggetti.Rows
                            strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;LOCTSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("ProgressivoSoggetto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("DescrizioneTipoSoggetto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("CodiceFiscale").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("FDataNascita").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("IndirizzoResidenza").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Civico").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("CittaResidenza").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("FDataSubentro").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("FDataCessione").ToString) & ";"
                            sw.WriteLine(strLettura)
                        Next

                        ' The separator before the first column name sits on this line and the
                        ' next label starts without one, so the header keeps the same field count
                        ' as the LOCTIMM data rows.
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;LOCTIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & "; "
                        ' The space that follows the separator on the line above becomes the start
                        ' of the Sezione label.
                        strLettura &= "Sezione                                                              "
                        strLettura &= ";Foglio                                                    "
                        strLettura &= ";Particella                                                      "
                        strLettura &= ";Subalterno                                                  "
                        strLettura &= ";Indirizzo "
                        strLettura &= ";"
                        sw.WriteLine(strLettura)
                        ' The properties come from the third lookup keyed by IDDati. Each row
                        ' gives five values under the five LOCTIMM labels, with SezioneUrbana
                        ' filling the Sezione column.
                        For Each row As DataRow In tblImmobili.Rows
                            strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;LOCTIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("SezioneUrbana").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Foglio").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Particella").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Subalterno").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("Indirizzo").ToString) & ";"
                            sw.WriteLine(strLettura)
                        Next

                    ' Manual lease acts write only the contract row and its parties; no property
                    ' block follows.
                    Case Fn.cnInt(Locazioni.TipoImport.AttiLocazioneManuali).ToString

                        ' The manual kind needs only two lookups by IDDati. An empty act table
                        ' fails on Rows(0) after the LOCM header is written, as with the telematic
                        ' contracts.
                        Dim tblAtti As DataTable = Locazioni.AttiLocazioneDettaglio(tblLocazioni.Rows(intContratto).Item("IDDati").ToString)
                        Dim tblAttiSoggetti As DataTable = Locazioni.AttiLocazioneSoggetto(tblLocazioni.Rows(intContratto).Item("IDDati").ToString)


                        ' The eight labels are the telematic contract columns without Oggetto,
                        ' Tipo canone, Indirizzo and Comune.
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;LOCM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                        strLettura &= ";Anno                                                                "
                        strLettura &= ";Serie                                                              "
                        strLettura &= ";Numero                                                               "
                        strLettura &= ";Data registrazione                                                              "
                        strLettura &= ";Data stipula                                                               "
                        strLettura &= ";Importo canone                                                          "
                        strLettura &= ";Data inizio                                                               "
                        strLettura &= ";Data fine                                                               "
                        strLettura &= ";"
                        sw.WriteLine(strLettura)
                        ' Only the first act row is used. This source reads DataRegistrazione
                        ' where the telematic contracts read FDataRegistrazione.
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;LOCM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("Anno").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("Serie").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("NUmero").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("DataRegistrazione").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("FDataStipula").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("ImpCanone").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("FDataInizio").ToString) & ";" & _
                              Fn.FormattaValoreCsv(tblAtti.Rows(0).Item("FDataFine").ToString) & ";"
                        sw.WriteLine(strLettura)

                        ' The five labels are the LOCTSOGG party columns without birth date,
                        ' residence address, civic number and residence town.
                        strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;LOCMSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                        strLettura &= ";Progressivo                                                                "
                        strLettura &= ";Soggetto                                                                    "
                        strLettura &= ";Cod.Fiscale                                                      "
                        strLettura &= ";Data subentro                                                      "
                        strLettura &= ";Data cessione                                                     "
                        strLettura &= ";"
                        sw.WriteLine(strLettura)
                        For Each row As DataRow In tblAttiSoggetti.Rows
                            strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;LOCMSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("ProgressivoSoggetto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("DescrizioneTipoSoggetto").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("CodiceFiscale").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("FDataSubentro").ToString) & ";" & _
                                Fn.FormattaValoreCsv(row.Item("FDataCessione").ToString) & ";"
                            sw.WriteLine(strLettura)
                        Next
                End Select
            Next
        End If

        'IMMOBILI DATI METRICI
        If Not tblImmobiliDatiMetriciSister Is Nothing AndAlso tblImmobiliDatiMetriciSister.Rows.Count > 0 Then
            ' One DMIMM block and one DMSOGG block are written per data-metrics unit, each with
            ' its own headers. The number of iterations equals the count shown in the label on
            ' every line.
            For intImmobili As Integer = 0 To tblImmobiliDatiMetriciSister.Rows.Count - 1

                ' The unit here and its owners below are both fetched by Uiu_Id. Only the first
                ' unit row is printed, so an empty result raises IndexOutOfRangeException.
                Dim tblImmobile = Elaborazione2OttieniImmobileDatiMetriciTarsu(tblImmobiliDatiMetriciSister.Rows(intImmobili).Item("Uiu_Id").ToString)

                'immobile
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & "    ;T;DMIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                strLettura &= ";Sezione                                                            "
                strLettura &= ";Foglio                                                             "
                strLettura &= ";Numero                                                             "
                strLettura &= ";Subalterno                                                      "
                strLettura &= ";Indirizzo                                                                       "
                strLettura &= ";Categoria                                                             "
                strLettura &= ";Superifcie"
                strLettura &= ";"
                sw.WriteLine(strLettura)
                ' In the DMIMM rows the first field carries four spaces after the verification
                ' number; the DMSOGG data rows below have no such padding.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & "    ;D;DMIMM;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("SezUrb").ToString) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("Foglio").ToString) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("Numero").ToString) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("Sub").ToString) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("IndirizzoFabbricato").ToString) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("Categoria").ToString) & ";" & _
                       Fn.FormattaValoreCsv(tblImmobile.Rows(0).Item("Superficie").ToString) & ";"
                sw.WriteLine(strLettura)

                'intestatari
                Dim tblIntestatari As DataTable = Elaborazione1OttieniIntestatarioDatiMetriciTarsu(tblImmobiliDatiMetriciSister.Rows(intImmobili).Item("Uiu_Id").ToString)
                ' Unlike its data rows, this header keeps the four-space padding, so DMSOGG header
                ' and data lines differ in their first field.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & "    ;T;DMSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
                strLettura &= ";Cod.Fiscale/P.IVA                                             "
                strLettura &= ";Cognome/Denominazione                                                     "
                strLettura &= ";Nome                                                              "
                strLettura &= ";Sesso                                                             "
                strLettura &= ";DataNascita                                                             "
                strLettura &= ";Comune                                                             "
                strLettura &= ";Provincia                                                              "
                strLettura &= ";"
                sw.WriteLine(strLettura)
                ' Each owner gives seven values. CF fills Cod.Fiscale/P.IVA, and Denominazione
                ' fills Cognome/Denominazione.
                For Each row As DataRow In tblIntestatari.Rows
                    strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;DMSOGG;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("CF").ToString) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("Denominazione").ToString) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("Nome").ToString) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("Sesso").ToString) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("DataNascita").ToString) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("comune").ToString) & ";" & _
                        Fn.FormattaValoreCsv(row.Item("provincia").ToString) & ";"
                    sw.WriteLine(strLettura)
                Next
            Next
        End If

        'ICI
        If Not tblOggettiICI Is Nothing AndAlso tblOggettiICI.Rows.Count > 0 Then

            ' As with Docfa, the header code is padded ("ICI     ") and the data rows use "ICI".
            ' The header is written once before the loop, not once per object.
            strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";T;ICI     ;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ""
            ' There are fifteen labels and a closing separator, one per value of each ICI row.
            ' Mappale fills the Numero column, and DenominazioneVia fills Indirizzo.
            strLettura &= ";AnnoDich.                                                                      "
            strLettura &= ";Num.Dich.                                                                         "
            strLettura &= ";CodiceFiscale                                                               "
            strLettura &= ";PartitaIVA                                                               "
            strLettura &= ";Cognome                                                              "
            strLettura &= ";Nome                                                                "
            strLettura &= ";RagioneSociale                                                               "
            strLettura &= ";CodiceOggetto                                                               "
            strLettura &= ";Abit.Princ.                                                                        "
            strLettura &= ";Sezione                                                                        "
            strLettura &= ";Foglio                                                                        "
            strLettura &= ";Numero                                                                "
            strLettura &= ";Subalterno                                                               "
            strLettura &= ";Indirizzo                                                                      "
            strLettura &= ";Civico"
            strLettura &= ";"
            sw.WriteLine(strLettura)

            ' The loop reads three keys from each row of tblOggettiICI, so that table must carry
            ' AnnoDichiarazione, NumeroDichiarazione and CodiceOggetto. The printed values come
            ' from the detail row, not from this row.
            For intICI As Integer = 0 To tblOggettiICI.Rows.Count - 1
                ' Each ICI object is read again by declaration year, declaration number and object
                ' code, and only the first detail row is printed.
                Dim tblOggettoICI = Elaborazione1OggettiICIDettaglio(tblOggettiICI.Rows(intICI).Item("AnnoDichiarazione").ToString, tblOggettiICI.Rows(intICI).Item("NumeroDichiarazione").ToString, tblOggettiICI.Rows(intICI).Item("CodiceOggetto").ToString)

                ' An object whose detail lookup returns no rows fails on Rows(0). By then the ICI
                ' header and any earlier objects are already written.
                strLettura = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport5) & ";D;ICI;" & Fn.FormattaValoreCsv(strImmobiliDatiMetrici) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("AnnoDichiarazione").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("NumeroDichiarazione").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("CodiceFiscale").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("PartitaIVA").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("Cognome").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("Nome").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("RagioneSociale").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("CodiceOggetto").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("AbitazionePrincipale").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("SezioneCatastale").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("FoglioCatastale").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("Mappale").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("Subalterno").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("DenominazioneVia").ToString) & ";" & _
                        Fn.FormattaValoreCsv(tblOggettoICI.Rows(0).Item("NumeroCivico").ToString) & ";"

                sw.WriteLine(strLettura)
            Next

        End If
    End Sub

End Class
