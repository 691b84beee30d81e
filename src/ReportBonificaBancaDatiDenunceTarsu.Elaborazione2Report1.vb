' Builds one block of a semicolon-separated verification report that sets a TARSU declaration for
' a property against the metric data and the SISTER cadastral records, plus any ICI objects found
' for it. Elaborazione2StampaReport1 drives the work: it fetches the metric property and its
' holders from the Uiu_Id and computes the comparison cells through the helper functions of the
' partial class. It then writes to the StreamWriter a fixed series of sections, each a "T" header
' row followed by "D" data rows, tagged DTIMMSOG, DTSOGG, DMSOGG, CATIMM, CATS and ICI. The
' helpers return short strings ("S", "N", a number or empty) that go straight into CSV cells, and
' an empty string means the check could not be made. Every row written starts with
' Elaborazione2NumeroVerificheReport1, so all rows of one call share the same first column.
Imports RemoteConnector._DBManagement
Imports System.IO
Imports System.Web.UI.WebControls
Imports Business
Imports Business.CCDManagement
Imports Business.CCDManagement.CCDTrasformDati
Imports Business.CCDManagement.CCDReportDelibereDetermine
Imports Business.Utility
Imports Business.CCDManagement.CCDBonificaTARES
Imports Business.CCDManagement.CCDBonifica

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Computes the square-metre gap between the declared surface of the first declaration row and
    ''' the computed reference surface, returned as a string. Only row 0 is read, so any further
    ''' declaration rows are ignored.
    ''' </summary>
    Public Function Elaborazione2ImmobiliDifferenzaSupMq(ByVal tblImmobiliDenunceTarsu As DataTable, ByVal calcSupArt14Dl201_11 As String) As String
        ' An empty string tells the caller the difference cannot be computed, and the caller
        ' writes it as an empty CSV cell. A missing or empty table is rejected first, so the
        ' Rows(0) reads below cannot fail.
        If tblImmobiliDenunceTarsu Is Nothing OrElse tblImmobiliDenunceTarsu.Rows.Count = 0 Then
            Return ""
        End If
        ' Both operands must pass isDouble before cnInt is applied, so a blank or non-numeric
        ' reference surface yields "" instead of a conversion error.
        If isDouble(calcSupArt14Dl201_11) = False Then
            Return ""
        End If
        ' The check is made on the same row and column that is converted below, so a blank or text
        ' SuperficieDichiarata gives "".
        If isDouble(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) = False Then
            Return ""
        End If

        ' The subtraction is declared minus computed, after both values pass through cnInt. For
        ' example, if cnInt yields 100 and 80, the cell is "20". A declared surface smaller than
        ' the computed one gives a negative number.
        Return (cnInt(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) - cnInt(calcSupArt14Dl201_11)).ToString

    End Function

    ''' <summary>
    ''' Classifies main-residence status from the ICI objects matched to the property. The result is
    ''' "S" when the single match came from search type ICI_TIPO_RicercaIdent and is flagged, "S -
    ''' VERIFICARE" when it came from ICI_TIPO_RicercaCFPIVA and is flagged, and "N" otherwise.
    ''' </summary>
    Public Function Elaborazione2ICIAbitazionePrincipale(ByVal tblOggettiICI As DataTable) As String
        If tblOggettiICI Is Nothing OrElse tblOggettiICI.Rows.Count = 0 Then
            Return ""
        End If
        ' Only a single match is classified. Two or more ICI rows return "", so the report cell
        ' stays empty instead of reflecting one of several objects.
        If tblOggettiICI.Rows.Count = 1 Then
            ' The flag is trimmed and upper-cased before the test, so " s" counts as "S". And
            ' evaluates both operands, so both columns are read even when the first test fails.
            If tblOggettiICI.Rows(0)("TipoRicerca").ToString = ICI_TIPO_RicercaIdent And tblOggettiICI.Rows(0)("AbitazionePrincipale").ToString.Trim.ToUpper = "S" Then
                Return "S"
            ElseIf tblOggettiICI.Rows(0)("TipoRicerca").ToString = ICI_TIPO_RicercaCFPIVA And tblOggettiICI.Rows(0)("AbitazionePrincipale").ToString.Trim.ToUpper = "S" Then
                Return "S - VERIFICARE"
            Else
                ' "N" also covers a row flagged "S" whose TipoRicerca matches neither constant.
                Return "N"
            End If
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Writes the full report block for one metric property. tblUiuImmobiliDatiMetriciSister, the
    ''' metric property lookup and tblImmobiliDenunceTarsu must each hold at least one row, and
    ''' tblIntestatariDenunceTarsu must not be Nothing, because their rows or counts are read
    ''' without checks. Sections come in a fixed order: declaration against metric comparison,
    ''' declaration holders, metric holders, cadastral properties with their holders, then ICI
    ''' objects.
    ''' </summary>
    Public Sub Elaborazione2StampaReport1(ByVal sw As StreamWriter, _
                                         ByVal tblImmobiliDenunceTarsu As DataTable, _
                                         ByVal tblIntestatariDenunceTarsu As DataTable, _
                                         ByVal tblUiuImmobiliDatiMetriciSister As DataTable, _
                                         ByVal fIDCatastoSister As String, _
                                         ByVal tblOggettiICI As DataTable, _
                                         ByVal tipoConfrontoIndirizzo As Integer, _
                                         ByVal includiConfrontoCivico As Boolean)

        Dim rigaCSV As String
        Dim errDifferenzaSupMq As String
        Dim errDifferenzaSupPerc As String
        Dim supArt15D1201 As String

        Dim tblImmobiliDatiMetrici As DataTable

        Dim CodiceFiscale As String
        Dim PartitaIVA As String
        Dim errIndirizzo As String
        Dim errIntestatario As String
        Dim errICIAbitazionePrincipale As String

        ' Both metric lookups use the Uiu_Id of the first SISTER metric row, and any further rows
        ' of that table are not used.
        tblImmobiliDatiMetrici = Elaborazione2OttieniImmobileDatiMetriciTarsu(tblUiuImmobiliDatiMetriciSister.Rows(0)("Uiu_Id").ToString)
        Dim tblIntestatariDatiMetrici As DataTable
        tblIntestatariDatiMetrici = Elaborazione2OttieniIntestatarioDatiMetriciTarsu(tblUiuImmobiliDatiMetriciSister.Rows(0)("Uiu_Id").ToString)

        ' Every comparison cell is computed before anything is written. An exception raised here
        ' or in the cadastral lookups therefore leaves the writer untouched for this block.
        errIndirizzo = Elaborazione2ImmobiliIndirizzoDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetrici, tipoConfrontoIndirizzo, includiConfrontoCivico)
        errIntestatario = Elaborazione2ImmobiliIntestatarioDifferente(tblIntestatariDenunceTarsu, tblIntestatariDatiMetrici)
        ' The reference surface must come first, because both the percentage and the square-metre
        ' differences take it as their second argument.
        supArt15D1201 = Elaborazione2ImmobiliSupArt15D1201(tblImmobiliDatiMetrici)
        errDifferenzaSupPerc = Elaborazione2ImmobiliDifferenzaSupPerc(tblImmobiliDenunceTarsu, supArt15D1201)
        errDifferenzaSupMq = Elaborazione2ImmobiliDifferenzaSupMq(tblImmobiliDenunceTarsu, supArt15D1201)
        errICIAbitazionePrincipale = Elaborazione2ICIAbitazionePrincipale(tblOggettiICI)

        'cerco il record sul db con lo stradario e sezione
        Dim tblImmobiliCatastoSister As DataTable
        ' The second lookup runs only when the first returns no rows, and it repeats the same
        ' section, sheet, parcel and subunit with the last argument False. Rows.Count is read on
        ' the result, so the lookup must return a table. Whichever call succeeds feeds both the
        ' Catasto flag and the CATIMM section.
        tblImmobiliCatastoSister = Elaborazione1OttieniImmobiliCatastoSISTER(fIDCatastoSister, tblImmobiliDatiMetrici.Rows(0)("SezUrb").ToString, tblImmobiliDatiMetrici.Rows(0)("Foglio").ToString, tblImmobiliDatiMetrici.Rows(0)("Numero").ToString, tblImmobiliDatiMetrici.Rows(0)("Sub").ToString, True)
        If tblImmobiliCatastoSister.Rows.Count = 0 Then
            ' se il record non è associato prendo per buono quello che c'è in partita
            tblImmobiliCatastoSister = Elaborazione1OttieniImmobiliCatastoSISTER(fIDCatastoSister, tblImmobiliDatiMetrici.Rows(0)("SezUrb").ToString, tblImmobiliDatiMetrici.Rows(0)("Foglio").ToString, tblImmobiliDatiMetrici.Rows(0)("Numero").ToString, tblImmobiliDatiMetrici.Rows(0)("Sub").ToString, False)
        End If
        Dim tblIntestatariCatastoSister As DataTable
        If tblImmobiliCatastoSister.Rows.Count > 0 Then
            ' Estraggo gli intestatari solo se ho trovato il record della banca dati EE.LL
            tblIntestatariCatastoSister = Elaborazione1OttieniIntestatariCatastoSISTER(tblImmobiliCatastoSister.Rows(0)("fIDImport").ToString, tblImmobiliCatastoSister.Rows(0)("IdentificativoImmobile").ToString)
        End If

        ' The codice fiscale and partita IVA in the comparison row come from the first declaration
        ' holder only. With no holders, both cells stay empty.
        CodiceFiscale = String.Empty
        PartitaIVA = String.Empty

        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            CodiceFiscale = tblIntestatariDenunceTarsu.Rows(0)("CodiceFiscale").ToString
            PartitaIVA = tblIntestatariDenunceTarsu.Rows(0)("PartitaIVA").ToString
        End If


        ' Header row of the comparison section. Its columns line up one to one with the data row
        ' built next, so adding or moving a column means changing both statements at the same
        ' position. The labels carry trailing spaces and are written without FormattaValoreCsv.
        rigaCSV = FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                  "T" & ";" & _
                  "DTIMMSOG" & ";" & _
                  "Cod.Fiscale                         " & ";" & _
                  "P.IVA                                 " & ";" & _
                  "DT Sezione                                                                                  " & ";" & _
                  "DT Foglio                                                                                  " & ";" & _
                  "DT Numero                                                                                         " & ";" & _
                  "DT Subalterno                                                                                  " & ";" & _
                  "DM Sezione                                                         " & ";" & _
                  "DM Foglio                                                           " & ";" & _
                  "DM Numero                                                        " & ";" & _
                  "DM Subalterno                                                    " & ";" & _
                  "DT Superfice dich.                                                                              " & ";" & _
                  "DM Superfice                                                           " & ";" & _
                  "SupArt14Dl201/11 80%                              " & ";" & _
                  "Differenza in mq sull' 80%                        " & ";" & _
                  "Differenza in % sull'80%                            " & ";" & _
                  "DT Cat.                                                                                             " & ";" & _
                  "DM Cat.                                                               " & ";" & _
                  "DT Indirizzo                                                                                                                                                 " & ";" & _
                  "DM Indirizzo                                                                    " & ";" & _
                  "Intestatario differente                                 " & ";" & _
                  "Indirizzo differente                                 " & ";" & _
                  "Abitazione principale                                   " & ";" & _
                  "Catasto" & ";"
        ' The header is written before the data row, so a reader of the file meets the labels
        ' first in each section.
        sw.WriteLine(rigaCSV)

        ' Declaration (DT) cadastral identifiers, surfaces, category and address sit beside their
        ' metric (DM) equivalents, followed by the computed differences and flags. Every cell
        ' passes through FormattaValoreCsv. The DT address is the street description, a space and
        ' the civic number, so a missing civic leaves a trailing space.
        rigaCSV = "" & _
                  FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                  "D" & ";" & _
                  "DTIMMSOG" & ";" & _
                  "" & FormattaValoreCsv(CodiceFiscale) & ";" & _
                  "" & FormattaValoreCsv(PartitaIVA) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SezioneCatastale").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("FoglioCatastale").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("NumeroMappaleCatastale").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SubalternoCatastale").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("SezUrb").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("Foglio").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("Numero").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("Sub").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("Superficie").ToString) & ";" & _
                  "" & FormattaValoreCsv(supArt15D1201) & ";" & _
                  "" & FormattaValoreCsv(errDifferenzaSupMq) & ";" & _
                  "" & FormattaValoreCsv(errDifferenzaSupPerc) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("CodiceCategoriaCatastale").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("Categoria").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("DescrizioneVia").ToString & " " & tblImmobiliDenunceTarsu.Rows(0)("NumeroCivico").ToString) & ";" & _
                  "" & FormattaValoreCsv(tblImmobiliDatiMetrici.Rows(0)("IndirizzoFabbricato").ToString) & ";" & _
                  "" & FormattaValoreCsv(errIntestatario) & ";" & _
                  "" & FormattaValoreCsv(errIndirizzo) & ";" & _
                  "" & FormattaValoreCsv(errICIAbitazionePrincipale) & ";"

        ' The last cell is "S" when either cadastral lookup returned at least one row, and "N"
        ' otherwise.
        rigaCSV = rigaCSV & IIf(Not tblImmobiliCatastoSister Is Nothing AndAlso tblImmobiliCatastoSister.Rows.Count > 0, "S", "N") & ";"

        sw.WriteLine(rigaCSV)

        ' sezione intestatari catasto   
        rigaCSV = "" & _
                  FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                  "T" & ";" & _
                  "DTSOGG" & ";" & _
                  "Cod.Contribuente" & ";" & _
                  "PartitaIVA" & ";" & _
                  "CodiceFiscale" & ";" & _
                  "Cognome" & ";" & _
                  "Nome" & ";" & _
                  "RagioneSociale" & ";" & _
                  "Via" & ";" & _
                  "Civico"
        ' Header of the declaration holders section (DTSOGG). Unlike the other headers, its last
        ' label has no trailing semicolon.
        sw.WriteLine(rigaCSV)

        ' Writes one D row per declaration holder, in table order; with no holders only the header
        ' is written. Cell order matches the header: contributor code, partita IVA, codice
        ' fiscale, surname, name, company name, street and civic.
        For riga As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
            rigaCSV = "" & _
                   FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                   "D" & ";" & _
                   "DTSOGG" & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("CodiceContribuente").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("PartitaIVA").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("CodiceFiscale").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("Cognome").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("Nome").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("RagioneSociale").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("DescrizioneVia").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(riga)("NumeroCivico").ToString)

            sw.WriteLine(rigaCSV)
        Next

        ' sezione intestatari catasto   
        rigaCSV = FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & "    " & ";" & _
                  "T" & ";" & _
                  "DMSOGG" & ";" & _
                  ";" & _
                  ";" & _
                  "Cod.Fiscale/P.IVA                                                      " & ";" & _
                  "Cognome/Denominazione                                                             " & ";" & _
                  "Nome                                                                     " & ";" & _
                  "Sesso                                                                     " & ";" & _
                  "DataNascita                                                                      " & ";" & _
                  "Comune                                                                    " & ";" & _
                  "Provincia                                                                     " & ";"
        ' The DMSOGG header has two empty fields after the tag, so its codice fiscale/partita IVA
        ' column falls in the sixth position, the same as the codice fiscale column of DTSOGG. Its
        ' first cell is the counter followed by four spaces.
        sw.WriteLine(rigaCSV)

        ' Writes one row per metric holder of the Uiu_Id, with the same two empty fields, so cells
        ' stay under the header labels.
        For indice As Integer = 0 To tblIntestatariDatiMetrici.Rows.Count - 1
            rigaCSV = "" & _
                   FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                   "D" & ";" & _
                   "DMSOGG" & ";" & _
                   ";" & _
                   ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("CF").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("Denominazione").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("Nome").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("Sesso").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("DataNascita").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("comune").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblIntestatariDatiMetrici.Rows(indice)("provincia").ToString) & ";"

            sw.WriteLine(rigaCSV)
        Next

        ' Holds the holders of each cadastral property in turn. Because it is declared as Object,
        ' its Rows member is resolved at run time.
        Dim tblIntestatariDatiMetriciNew As Object
        ' Runs only when a cadastral lookup found rows. For each record it writes the CATIMM
        ' header and data row, then the CATS header and that record's holders, so both headers
        ' repeat once per record.
        If Not tblImmobiliCatastoSister Is Nothing AndAlso tblImmobiliCatastoSister.Rows.Count > 0 Then

            For index As Integer = 0 To tblImmobiliCatastoSister.Rows.Count - 1

                ' sezione immobili presenti su catasto con indirizzo differente
                rigaCSV = FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                      "T" & ";" & _
                     "CATIMM" & ";" & _
                      "SEZIONE                                                                                   " & ";" & _
                      "INDIRIZZO                                                                                   " & ";" & _
                      "Categoria                                                                             " & ";" & _
                      "Classe                                                                             " & ";" & _
                     "Consistenza                                                                             " & ";" & _
                      "Superficie                                                                             " & ";" & _
                      "RenditaLire                                                                             " & ";" & _
                     "RenditaEuro                                                                             " & ";" & _
                      "Annotazione; "
                ' The CATIMM header is written inside the loop, so each cadastral record gets its
                ' own labelled pair of rows.
                sw.WriteLine(rigaCSV)

                rigaCSV = "" & _
                    FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                    "D" & ";" & _
                   "CATIMM" & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("SezioneUrbana").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("IndirizImmobile").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("Categoria").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("Classe").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("Consistenza").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("Superficie").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("RenditaLire").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("RenditaEuro").ToString) & ";" & _
                   "" & FormattaValoreCsv(tblImmobiliCatastoSister.Rows(index)("Annotazione").ToString) & ";"
                ' Cells follow the header order: urban section, address, category, class,
                ' consistency, surface, lira and euro rent, then annotation.
                sw.WriteLine(rigaCSV)

                ' Holders are looked up for each record by its own fIDImport and
                ' IdentificativoImmobile. Each CATS block therefore lists the holders of the
                ' CATIMM row just above it.
                tblIntestatariDatiMetriciNew = Elaborazione1OttieniIntestatariCatastoSISTER(tblImmobiliCatastoSister.Rows(index)("fIDImport").ToString, tblImmobiliCatastoSister.Rows(index)("IdentificativoImmobile").ToString)
                rigaCSV = FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                         "T" & ";" & _
                        "CATS" & ";" & _
                         "DataReg.                                                                                          " & ";" & _
                         "Num.Nota                                                                                      " & ";" & _
                         "Cod.Fiscale/P.IVA                                                                                    " & ";" & _
                         "Denominazione                                                                                       " & ";" & _
                         "DataNas                                                                                      " & ";" & _
                         "Quota                                                                                      " & ";" & _
                         "Descrizione diritto                                                                                       " & ";"
                sw.WriteLine(rigaCSV)
                ' An empty holder table produces only the CATS header for that record.
                For riga As Integer = 0 To tblIntestatariDatiMetriciNew.Rows.Count - 1
                    rigaCSV = "" & _
                           FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                           "D" & ";" & _
                           "CATS" & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("DataReg").ToString()) & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("NumNota").ToString()) & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("CodiceFiscale").ToString()) & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("Denominazione").ToString()) & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("DatNas").ToString()) & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("Quota").ToString()) & ";" & _
                           "" & FormattaValoreCsv(tblIntestatariDatiMetriciNew.Rows(riga)("DescrizioneDirittto").ToString()) & ";"
                    sw.WriteLine(rigaCSV)
                Next

            Next
        End If


        ' The ICI section appears only when ICI objects were passed. The same table also drove the
        ' main-residence cell of the comparison row.
        If Not tblOggettiICI Is Nothing AndAlso tblOggettiICI.Rows.Count > 0 Then
            ' Sezione OggettiICI
            rigaCSV = FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                      "T" & ";" & _
                      "ICI     " & ";" & _
                      "AnnoDich.                                                                      " & ";" & _
                      "Num.Dich.                                                                         " & ";" & _
                      "CodiceFiscale                                                               " & ";" & _
                      "PartitaIVA                                                               " & ";" & _
                      "Cognome                                                              " & ";" & _
                      "Nome                                                                " & ";" & _
                      "RagioneSociale                                                               " & ";" & _
                      "CodiceOggetto                                                               " & ";" & _
                      "Abit.Princ.                                                                        " & ";" & _
                      "Sezione                                                                        " & ";" & _
                      "Foglio                                                                        " & ";" & _
                      "Numero                                                                " & ";" & _
                      "Subalterno                                                               " & ";" & _
                      "Indirizzo                                                                      " & ";" & _
                      "Civico" & ";"
            sw.WriteLine(rigaCSV)
            Dim tblOggettiICIDettaglio As DataTable
            For riga As Integer = 0 To tblOggettiICI.Rows.Count - 1
                ' Details are looked up per object by declaration year, declaration number and
                ' object code, and only the first detail row is written. Each lookup must return
                ' at least one row, or Rows(0) throws.
                tblOggettiICIDettaglio = Elaborazione2OggettiICIDettaglio(tblOggettiICI.Rows(riga)("AnnoDichiarazione").ToString, tblOggettiICI.Rows(riga)("NumeroDichiarazione").ToString, tblOggettiICI.Rows(riga)("CodiceOggetto").ToString)

                rigaCSV = "" & _
                       FormattaValoreCsv("" & Elaborazione2NumeroVerificheReport1) & ";" & _
                       "D" & ";" & _
                       "ICI" & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("AnnoDichiarazione").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("NumeroDichiarazione").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("CodiceFiscale").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("PartitaIVA").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Cognome").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Nome").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("RagioneSociale").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("CodiceOggetto").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("AbitazionePrincipale").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("SezioneCatastale").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("FoglioCatastale").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Mappale").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Subalterno").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("DenominazioneVia").ToString) & ";" & _
                       "" & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("NumeroCivico").ToString) & ";"
                ' Writes one ICI data row per object in tblOggettiICI. An object that appears
                ' twice in the table is written twice.
                sw.WriteLine(rigaCSV)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns "S" when the declaration address differs from the metric address and "N" when it
    ''' matches. It returns "" when either table is missing or empty, or when the mode is not
    ''' handled. Only row 0 of each table is compared.
    ''' </summary>
    Public Function Elaborazione2ImmobiliIndirizzoDifferente(ByVal tblImmDT As DataTable, ByVal tblImmDM As DataTable, ByVal tipoConfrontoIndirizzo As Integer, ByVal includiConfrontoCivico As Boolean) As String
        If tblImmDT Is Nothing OrElse tblImmDM Is Nothing OrElse tblImmDT.Rows.Count = 0 OrElse tblImmDM.Rows.Count = 0 Then
            Return ""
        End If

        ' Stays "" for tipoConfrontoIndirizzo values other than 0 and 1, and in mode 1 when the
        ' metric row has no street id.
        Dim indirizzoDiff As String = ""
        Select Case tipoConfrontoIndirizzo
            ' Mode 0 compares text: DescrizioneVia, trimmed and upper-cased, against Toponimo and
            ' Denom, each trimmed and upper-cased and joined by one space. For example, "via Roma
            ' " against "VIA" and "roma" gives "VIA ROMA" on both sides, so the result is "N".
            Case 0
                If includiConfrontoCivico = False Then
                    If tblImmDT.Rows(0)("DescrizioneVia").ToString.Trim.ToUpper <> tblImmDM.Rows(0)("Toponimo").ToString.Trim.ToUpper & " " & tblImmDM.Rows(0)("Denom").ToString.Trim.ToUpper Then
                        indirizzoDiff = "S"
                    Else
                        indirizzoDiff = "N"
                    End If
                ElseIf Not (tblImmDT.Rows(0)("DescrizioneVia").ToString.Trim.ToUpper = tblImmDM.Rows(0)("Toponimo").ToString.Trim.ToUpper & " " & tblImmDM.Rows(0)("Denom").ToString.Trim.ToUpper) Or Not (tblImmDT.Rows(0)("NumeroCivico").ToString.Trim.ToUpper = RimuoviZeroIniziale(tblImmDM.Rows(0)("FCivico").ToString.Trim.ToUpper, -1)) Then
                    ' When the civic is included, a difference in either the street text or the
                    ' civic gives "S". FCivico passes through RimuoviZeroIniziale before it is
                    ' compared with the trimmed, upper-cased NumeroCivico, and Or evaluates both
                    ' sides.
                    indirizzoDiff = "S"
                Else
                    indirizzoDiff = "N"
                End If
            ' Mode 1 compares street-directory codes instead of text. The metric fIDStrada is
            ' resolved through StradarioDatiMetriciOttieniInformazioni, and the resulting
            ' codiceStradario is set against the declaration CodiceStradario.
            Case 1
                If tblImmDM.Rows(0)("fIDStrada").ToString.Trim <> "" Then
                    Dim codiceStradario As String = ""
                    Dim toponimo As String = ""
                    Dim denominazione As String = ""
                    ' The three variables start empty and are read after the call. Only
                    ' codiceStradario takes part in the comparison, and toponimo and denominazione
                    ' are not used afterwards.
                    StradarioDatiMetriciOttieniInformazioni(tblImmDM.Rows(0)("fIDStrada").ToString.Trim, codiceStradario, toponimo, denominazione)
                    If includiConfrontoCivico = False Then
                        ' The declaration code is trimmed and upper-cased, while codiceStradario
                        ' is compared exactly as the call left it.
                        If tblImmDT.Rows(0)("CodiceStradario").ToString.Trim.ToUpper <> codiceStradario Then
                            indirizzoDiff = "S"
                        Else
                            indirizzoDiff = "N"
                        End If
                    ElseIf Not (tblImmDT.Rows(0)("CodiceStradario").ToString.Trim.ToUpper = codiceStradario) Or Not (tblImmDT.Rows(0)("NumeroCivico").ToString.Trim.ToUpper = RimuoviZeroIniziale(tblImmDM.Rows(0)("FCivico").ToString.Trim.ToUpper, -1)) Then
                        ' This follows the same civic rule as mode 0: a different code or a
                        ' different civic, after RimuoviZeroIniziale on FCivico, gives "S".
                        indirizzoDiff = "S"
                    Else
                        indirizzoDiff = "N"
                    End If
                End If
        End Select
        Return indirizzoDiff
    End Function

End Class
