' Writes one verification block of a semicolon-separated report for a single TARSU declaration.
' The block sets the declared unit and its holders beside data from other sources: DOCFA, SISTER
' units and holders, successions, leases, SISTER metric data and ICI declarations. A single method
' does all the work. It calls lookup methods of this class and of Successioni and Locazioni, and
' writes each line straight to the caller's StreamWriter. Every line starts with the same fields:
' the value of Elaborazione2NumeroVerificheReport3, T for a column-title line or D for a data
' line, a section tag, and the metric-unit count. Sections follow a fixed order, and each is
' skipped when its source table is Nothing or empty, except the summary and the holder title,
' which always appear.
Imports System.Data.OleDb
Imports System.IO
Imports OrmLibrary

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Callers must pass an open writer, a declaration table with at least one row (only its first
    ''' row is read) and a holder table that is not Nothing. The successions, leases, ICI and metric
    ''' tables may be Nothing or empty, which leaves their sections out. cfpiva and fIDCatastoSister
    ''' are only forwarded to the DOCFA and SISTER lookups. Nothing here flushes or closes the
    ''' writer, so it stays owned by the caller. A failing lookup propagates with the block already
    ''' partly written.
    ''' </summary>
    Public Sub Elaborazione2StampaReport3(ByVal sw As System.IO.StreamWriter, ByVal cfpiva As List(Of String), _
   ByVal tblImmobiliDenunceTarsu As DataTable, ByVal tblIntestatariDenunceTarsu As DataTable, _
   ByVal fIDCatastoSister As String, ByVal tblSuccessioni As DataTable, _
   ByVal tblLocazioni As DataTable, _
   ByVal tblOggettiICI As DataTable, _
   ByVal tblUiuImmobiliDatiMetriciSister As DataTable)


        ' A single buffer is rebuilt for every output line and written at once, so no text carries
        ' over from one section to the next.
        Dim Stringa As String
        Dim d As DataTable
        Dim tblImmobili As DataTable

        ' Declared as Object, so Rows and the column lookups on it are resolved at run time by
        ' late binding, which needs Option Strict Off.
        Dim tblIntestatari As Object


        Dim CFIntestatario As String
        Dim PartitaIVAIntestatario As String
        Dim AbitazionePrincipale As String

        ' Per-deceased detail tables, replaced on each pass of the succession loop.
        Dim tblDatiDefunto As DataTable
        Dim tblDatiImmobiliSuccessione As DataTable
        Dim tblDatiEredi As DataTable
        Dim tblDevoluzioni As DataTable

        ' Starts at "0" and then holds the number of SISTER units found. It is written under the
        ' header column "Catasto SISTER Num.Imm".
        Dim datiProvenienza As String = "0"

        ' Shared by the holder, DOCFA and SISTER-holder loops; each For sets it afresh, so these
        ' loops must stay sequential and never nest inside one another.
        Dim IndiceContitolare As Integer
        Dim IndiceDefunto As Integer

        ' Reused in turn by the property, heir and devolution loops of each succession.
        Dim myRow As DataRow
        Dim myRow3 As DataRow

        Dim IndiceLocazione As Integer

        ' Telematic lease detail, parties and units; filled only in the telematic branch of the
        ' lease dispatch.
        Dim tblLocazione As DataTable
        Dim tblLocazioneSoggetto As DataTable
        Dim tblLocazioneImmobile As DataTable

        ' Manual lease act and its parties; filled only in the manual branch.
        Dim tblAttiLocazione As DataTable
        Dim tblAttiLocazioneSoggetti As DataTable

        Dim myRow4 As DataRow
        Dim myRow5 As DataRow
        ' Index for both the SISTER unit loop and the metric-data loop, which run one after the
        ' other.
        Dim IndiceImmobile As Integer

        ' Metric detail and holders of one unit, replaced on each pass of the metric loop.
        Dim tblImmobileDatiMetriciTarsu As DataTable
        Dim tblIntestatarioDatiMetriciTarsu As DataTable
        Dim IndiceIntestatario As Integer
        Dim tblOggettiICIDettaglio As DataTable

        Dim IndiceOggetti As Integer
        ' Text of the form "<n> Imm.DatiMetrici", repeated as the fourth field of every line in
        ' the block.
        Dim numeroImmobiliDichiarati As String

        ' Computed first from the ICI objects; the result appears only in the summary row, under
        ' "Abitazione principale".
        AbitazionePrincipale = Elaborazione2ICIAbitazionePrincipale(tblOggettiICI)

        ' Example: a metric table with 3 rows gives "3 Imm.DatiMetrici", while Nothing or an empty
        ' table gives "0 Imm.DatiMetrici".
        If tblUiuImmobiliDatiMetriciSister Is Nothing Then
            numeroImmobiliDichiarati = "0 Imm.DatiMetrici"
        Else
            numeroImmobiliDichiarati = tblUiuImmobiliDatiMetriciSister.Rows.Count.ToString & " Imm.DatiMetrici"
        End If

        ' DOCFA records for the tax codes. The result feeds both the Docfa S/N flag and the DOC
        ' section. It may be Nothing, and both uses check for that before touching Rows.
        d = Elaborazione2DocfaRicercaIntestatario(cfpiva)

        ' SISTER units for the tax codes. This one table drives the SISTER S/N flag, the count in
        ' datiProvenienza and the CATIMM/CATS sections.
        tblImmobili = Elaborazione2OttieniImmobiliCatastoSISTER(fIDCatastoSister, "", "", "", "", False, cfpiva)
        ' When the lookup returns Nothing the count stays "0", so the summary reads N with a count
        ' of 0.
        If Not (tblImmobili Is Nothing) Then
            datiProvenienza = tblImmobili.Rows.Count.ToString
        End If

        ' The summary shows only the first holder's tax code and VAT number. With no holders both
        ' stay empty, and the summary row is still written.
        CFIntestatario = String.Empty
        PartitaIVAIntestatario = String.Empty
        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            CFIntestatario = tblIntestatariDenunceTarsu.Rows(0)("CodiceFiscale").ToString
            PartitaIVAIntestatario = tblIntestatariDenunceTarsu.Rows(0)("PartitaIVA").ToString
        End If
        ' Column titles of the summary section. The spaces inside each title are part of the
        ' literal and reach the file unchanged, so a parser that looks columns up by title must
        ' trim them.
        Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";DTIMMSOG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Cod.Fiscale                         " & ";P.IVA                                 " & ";Sezione                                                                                     " & ";Foglio                                                                                     " & ";Numero                                                                                            " & ";Subalterno                                                                                     " & ";DT Superfice                                                                                    " & ";DT Cat.                                                                                             " & ";DT Indirizzo                                                                                                                                                 " & ";Abitazione principale                                    " & ";Docfa                                                                             " & ";Catasto SISTER                                                                                                    " & ";Catasto SISTER Num.Imm                              " & ";Successioni                                                                                   " & ";Locazioni                                                                                 " & ";"
        sw.WriteLine(Stringa)

        ' One summary data row per call. Each flag is S when its source has at least one row and N
        ' otherwise, and AndAlso skips the Rows access when the table is Nothing. The address
        ' joins street and number with a space, so "Via Roma" and "12" give "Via Roma 12". Rows(0)
        ' throws IndexOutOfRangeException on an empty declaration table.
        Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";DTIMMSOG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
            ";" & Fn.FormattaValoreCsv(CFIntestatario) & _
            ";" & Fn.FormattaValoreCsv(PartitaIVAIntestatario) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SezioneCatastale").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("FoglioCatastale").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("NumeroMappaleCatastale").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SubalternoCatastale").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("CodiceCategoriaCatastale").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("DescrizioneVia").ToString & " " & _
            tblImmobiliDenunceTarsu.Rows(0)("NumeroCivico").ToString) & _
            ";" & Fn.FormattaValoreCsv(AbitazionePrincipale) & ";" & IIf(Not (d Is Nothing) AndAlso d.Rows.Count > 0, "S", "N") & ";" & _
        IIf(Not (tblImmobili Is Nothing) AndAlso tblImmobili.Rows.Count > 0, "S", "N") & ";" & Fn.FormattaValoreCsv(datiProvenienza) & ";" & _
        IIf(Not (tblSuccessioni Is Nothing) AndAlso tblSuccessioni.Rows.Count > 0, "S", "N") & ";" & _
        IIf(Not (tblLocazioni Is Nothing) AndAlso tblLocazioni.Rows.Count > 0, "S", "N") & ";"
        sw.WriteLine(Stringa)

        'intestatari
        Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";DTSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Cod.Contribuente;PartitaIVA;CodiceFiscale;Cognome;Nome;RagioneSociale;Via;Civico"
        ' The holder title goes out even when the holder table is empty, so this section can
        ' consist of the title line alone.
        sw.WriteLine(Stringa)


        ' One D row per co-holder, in table order. With zero rows the upper bound is -1 and the
        ' body never runs.
        For IndiceContitolare = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1

            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";DTSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
            ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("CodiceContribuente").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("PartitaIVA").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("CodiceFiscale").ToString) & _
            ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("Cognome").ToString) & _
             ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("Nome").ToString) & _
             ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("RagioneSociale").ToString) & _
             ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("DescrizioneVia").ToString) & _
             ";" & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(IndiceContitolare)("NumeroCivico").ToString)
            sw.WriteLine(Stringa)
        Next

        ' Unlike the holder section, the DOCFA title line is written only when at least one DOCFA
        ' record exists.
        If Not (d Is Nothing) AndAlso d.Rows.Count > 0 Then
            'docfa
            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";DOC    " & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Periodo Riferimento                                                            " & ";Prot.DOCFA                                                                   " & ";Cod.Fiscale/P.IVA                                                 " & ";Denominazione                                                             " & ";Indirizzo                                                                     " & ";Tipo Variazione                                                       " & ";Categoria                                                                      " & ";Superfice"
            sw.WriteLine(Stringa)

            ' IndiceContitolare is reused here to walk DOCFA records, not holders.
            For IndiceContitolare = 0 To d.Rows.Count - 1
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";DOC" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("PeriodoRiferimento").ToString) & _
                ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("ProtocolloDOCFA").ToString) & _
                ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("CFPIVA").ToString) & _
                ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("Denominazione").ToString) & _
                 ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("IndirizzoIncrocio").ToString) & _
                 ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("DescrizioneVariazione").ToString) & _
                 ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("Categoria").ToString) & _
                 ";" & Fn.FormattaValoreCsv(d.Rows(IndiceContitolare)("SuperficieCatastale").ToString) & _
                 ";"
                sw.WriteLine(Stringa)
            Next
        End If
        ' Each SISTER unit gets its own CATIMM title and data line, followed by its own CATS
        ' holder block. Titles therefore repeat once per unit rather than once per section.
        If Not (tblImmobili Is Nothing) AndAlso tblImmobili.Rows.Count > 0 Then

            For IndiceImmobile = 0 To tblImmobili.Rows.Count - 1
                ''inizio immobili
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";CATIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";SEZIONE                                                                                   " & ";INDIRIZZO                                                                                   " & ";Categoria                                                                             " & ";Classe                                                                             " & ";Consistenza                                                                             " & ";Superficie                                                                             " & ";RenditaLire                                                                             " & ";RenditaEuro                                                                             " & ";Annotazione" & "; "
                sw.WriteLine(Stringa)
                ' Data row for the unit at IndiceImmobile. Column names such as "IndirizImmobile"
                ' must match the lookup's result exactly, or the row indexer throws.
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";CATIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("SezioneUrbana").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("IndirizImmobile").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("Categoria").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("Classe").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("Consistenza").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("Superficie").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("RenditaLire").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("RenditaEuro").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobili.Rows(IndiceImmobile)("Annotazione").ToString) & _
                ";"
                sw.WriteLine(Stringa)

                'intestatari immobile
                tblIntestatari = Elaborazione2OttieniIntestatariCatastoSISTER(tblImmobili.Rows(IndiceImmobile)("fIDImport").ToString, tblImmobili.Rows(IndiceImmobile)("IdentificativoImmobile").ToString)
                ' The holders were fetched just above by the unit's fIDImport and
                ' IdentificativoImmobile, so each CATS block lists only that unit's holders. The
                ' title line is written even when none are found.
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";CATS" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";DataReg.                                                                                          " & ";Num.Nota                                                                                      " & ";Cod.Fiscale/P.IVA                                                                                    " & ";Denominazione                                                                                       " & ";DataNas                                                                                      " & ";Quota                                                                                      " & ";Descrizione diritto                                                                                       " & ";"
                sw.WriteLine(Stringa)

                ' Rows.Count is resolved late on the Object variable. The holder lookup must
                ' return a table, because a Nothing result raises an exception here at run time.
                For IndiceContitolare = 0 To tblIntestatari.Rows.Count - 1
                    Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";CATS" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                    ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("DataReg").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("NumNota").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("CodiceFiscale").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("Denominazione").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("DatNas").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("Quota").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatari.Rows(IndiceContitolare)("DescrizioneDirittto").ToString) & _
                     ";"
                    sw.WriteLine(Stringa)
                Next
            Next
        End If


        ' For each succession row, four detail lookups run with the same fiddefunto key. The
        ' deceased, property, heir and devolution blocks are then written in that order before the
        ' next deceased.
        If Not (tblSuccessioni Is Nothing) AndAlso tblSuccessioni.Rows.Count > 0 Then
            'Successioni Defunto
            For IndiceDefunto = 0 To tblSuccessioni.Rows.Count - 1

                ' Only the first row of the deceased detail is read below, so this lookup must
                ' return at least one row for every key.
                tblDatiDefunto = Successioni.DettaglioDefunto(tblSuccessioni.Rows(IndiceDefunto)("fiddefunto").ToString)
                tblDatiImmobiliSuccessione = Successioni.DettaglioImmobili(tblSuccessioni.Rows(IndiceDefunto)("fiddefunto").ToString)
                tblDatiEredi = Successioni.DettaglioEredi(tblSuccessioni.Rows(IndiceDefunto)("fiddefunto").ToString)
                tblDevoluzioni = Successioni.DettaglioDevoluzioni(tblSuccessioni.Rows(IndiceDefunto)("fiddefunto").ToString)

                'dataTable defunto
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";SUCCDEF" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Anno                                                                " & ";Numero                                                                " & ";Data apertura                                                               " & ";Cod.Fiscale                                                              " & ";Cognome                                                                       " & ";Nome                                                                       " & ";Data nascita                                                                      " & ";Indirizzo residenza                                                                      " & ";Città residenza                                                                      " & ";Tipo dichiarazione" & "; "
                ' The deceased title and data line are written once per succession, not once per
                ' section.
                sw.WriteLine(Stringa)

                'dettaglio defunto
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";SUCCDEF" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                ";" & Fn.FormattaValoreCsv("20" & tblDatiDefunto.Rows(0)("Anno").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("Numero").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("DataApertura").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("CFDefunto").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("CognomeDefunto").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("NomeDefunto").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("DataNascitaDefunto").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("IndirizzoResidenzaDefunto").ToString) & _
                 ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("CittaResidenzaDefunto").ToString) & _
                 ";" & Fn.FormattaValoreCsv(tblDatiDefunto.Rows(0)("DescrizioneTipoDichiarazione").ToString) & _
                 ";"
                ' The year in the row just built is "20" followed by the stored value, so a stored
                ' "15" is written as "2015".
                sw.WriteLine(Stringa)

                'Successione Immobili

                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";SUCCIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Progressivo                                                                " & ";Indirizzo                                                                " & ";Comune                                                " & ";Diritto                                                              " & ";Sezione                                                     " & ";Foglio                                                    " & ";Numero                                                         " & ";Subalterno                                                     " & ";Quota defunto                                                   " & ";"
                ' The property title line is written even when the succession lists no properties,
                ' which leaves a title with no data rows.
                sw.WriteLine(Stringa)

                ' One row per property of this deceased. The devolution rows below carry a
                ' ProgressivoImmobile column of the same name.
                For Each myRow In tblDatiImmobiliSuccessione.Rows
                    Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";SUCCIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                    ";" & Fn.FormattaValoreCsv(myRow("ProgressivoImmobile").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("IndirizzoImmobile").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("comune").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("DescrizioneDiritto").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("Sezione").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("Foglio").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("Particella1").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("Subalterno1").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("QuotaDefunto").ToString) & _
                    ";"
                    sw.WriteLine(Stringa)
                Next

                'Successione eredi
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";SUCCERED" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Progressivo                                                                " & ";Cod.Fiscale                                                 " & ";Denominazione                                                     " & ";Data nascita                                                      " & ";Indirizzo residenza                                           " & ";Comune residenza                                                     " & ";"
                sw.WriteLine(Stringa)
                ' One row per heir. ProgressivoErede is also a column of the devolution rows.
                For Each myRow In tblDatiEredi.Rows
                    Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";SUCCERED" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                    ";" & Fn.FormattaValoreCsv(myRow("ProgressivoErede").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("CFErede").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("Denominazione").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("DataNascita").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("Indirizzo").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("CittaResidenza").ToString) & _
                    ";"
                    sw.WriteLine(Stringa)
                Next

                ' The devolution block reuses the SUCCERED tag. Its rows are told apart from heir
                ' rows only by the title line before them, which lists four data columns instead
                ' of six.
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";SUCCERED" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Progressivo Erede                                                                " & ";Progressivo Immobile                                                              " & ";Quota Devoluta                                                             " & ";Agevolazione prima casa" & ";"
                sw.WriteLine(Stringa)
                For Each myRow In tblDevoluzioni.Rows
                    Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";SUCCERED" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                    ";" & Fn.FormattaValoreCsv(myRow("ProgressivoErede").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("ProgressivoImmobile").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("QuotaDevoluta").ToString) & _
                    ";" & Fn.FormattaValoreCsv(myRow("AgevolazionePrimaCasa").ToString) & _
                    ";"
                    sw.WriteLine(Stringa)
                Next


            Next
        End If

            'locazioni

            If Not (tblLocazioni Is Nothing) AndAlso tblLocazioni.Rows.Count > 0 Then
                ' Each lease reference is dispatched on its TipoFlusso, and its detail is fetched
                ' by IDDati.
                For IndiceLocazione = 0 To tblLocazioni.Rows.Count - 1
                    ' TipoFlusso is compared as text with the string form of Fn.cnInt applied to
                    ' the enum members, so the stored value must render as the same digits. A row
                    ' that matches no Case writes nothing at all.
                    Select Case tblLocazioni.Rows(IndiceLocazione)("TipoFlusso").ToString
                        ' Both telematic contract types share one output: the contract row, then
                        ' its parties, then its cadastral units.
                        Case Fn.cnInt(Locazioni.TipoImport.ContrattiTelematici).ToString, Fn.cnInt(Locazioni.TipoImport.ContrattiTelematiciConIdentificativi).ToString

                            'locazioneTelematica
                            tblLocazione = Locazioni.LocazioneTelematicaDettaglio(tblLocazioni.Rows(IndiceLocazione)("IDDati").ToString)
                            tblLocazioneSoggetto = Locazioni.LocazioneTelematicaDettaglioSoggetto(tblLocazioni.Rows(IndiceLocazione)("IDDati").ToString)
                            tblLocazioneImmobile = Locazioni.LocazioneTelematicaDettaglioImmobili(tblLocazioni.Rows(IndiceLocazione)("IDDati").ToString)
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";LOCT" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Anno                                                                " & ";Serie                                                              " & ";Numero                                                               " & ";Data registrazione                                                              " & ";Data stipula                                                                " & ";Oggetto                                                                          " & ";Importo canone                                                                     " & ";Tipo canone                                                    " & ";Data inizio                                                               " & ";Data fine                                                               " & ";Indirizzo                                                               " & ";Comune " & ""
                            sw.WriteLine(Stringa)
                            ' Only the first detail row is used, so the telematic detail lookup
                            ' must return at least one row for each IDDati.
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";LOCT" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("Anno").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("Serie").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("NUmero").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("FDataRegistrazione").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("FDataStipula").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("DescrizioneOggetto").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("ImpCanone").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("Descrizione").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("FDataInizio").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("FDataFine").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("Indirizzo").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblLocazione.Rows(0)("Comune").ToString) & _
                                ";"
                            sw.WriteLine(Stringa)
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";LOCTSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Progressivo                                                                " & ";Soggetto                                                                    " & ";Cod.Fiscale                                                      " & ";Data nascita                                                      " & ";Indrizzo residenza                                                     " & ";Civico                                                     " & ";Comune residenza                                                  " & ";Data subentro                                                      " & ";Data cessione                                                     " & ";"
                            sw.WriteLine(Stringa)
                            ' One row per party of the contract, carrying its role, residence and
                            ' its subentro and cessione dates.
                            For Each myRow3 In tblLocazioneSoggetto.Rows
                                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";LOCTSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("ProgressivoSoggetto").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("DescrizioneTipoSoggetto").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("CodiceFiscale").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("FDataNascita").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("IndirizzoResidenza").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("Civico").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("CittaResidenza").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("FDataSubentro").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow3("FDataCessione").ToString) & _
                                ";"
                                sw.WriteLine(Stringa)
                            Next
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";LOCTIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Sezione                                                              " & ";Foglio                                                    " & ";Particella                                                      " & ";Subalterno                                                  " & ";Indirizzo " & ";"
                            sw.WriteLine(Stringa)
                            ' One row per cadastral unit of the contract; the title line is
                            ' written even when none are returned.
                            For Each myRow4 In tblLocazioneImmobile.Rows
                                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";LOCTIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                                ";" & Fn.FormattaValoreCsv(myRow4("SezioneUrbana").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow4("Foglio").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow4("Particella").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow4("Subalterno").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow4("Indirizzo").ToString) & _
                                ";"
                                sw.WriteLine(Stringa)
                            Next
                        ' Manually entered acts produce a contract row and a party list only; no
                        ' unit lookup is made for them.
                        Case Fn.cnInt(Locazioni.TipoImport.AttiLocazioneManuali).ToString
                            tblAttiLocazione = Locazioni.AttiLocazioneDettaglio(tblLocazioni.Rows(IndiceLocazione)("IDDati").ToString)
                            tblAttiLocazioneSoggetti = Locazioni.AttiLocazioneSoggetto(tblLocazioni.Rows(IndiceLocazione)("IDDati").ToString)
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";LOCM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Anno                                                                " & ";Serie                                                              " & ";Numero                                                               " & ";Data registrazione                                                              " & ";Data stipula                                                               " & ";Importo canone                                                          " & ";Data inizio                                                               " & ";Data fine                                                               " & ";"
                            sw.WriteLine(Stringa)
                            ' Unlike the telematic branch, the registration date comes from
                            ' DataRegistrazione rather than FDataRegistrazione. No object, rent
                            ' type, address or town is written here.
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";LOCM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("Anno").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("Serie").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("NUmero").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("DataRegistrazione").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("FDataStipula").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("ImpCanone").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("FDataInizio").ToString) & _
                                ";" & Fn.FormattaValoreCsv(tblAttiLocazione.Rows(0)("FDataFine").ToString) & _
                                ";"
                            sw.WriteLine(Stringa)
                            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";LOCMSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Progressivo                                                                " & ";Soggetto                                                                    " & ";Cod.Fiscale                                                      " & ";Data subentro                                                      " & ";Data cessione                                                     " & ";"
                            sw.WriteLine(Stringa)
                            ' Party rows of a manual act carry only the progressive number, role,
                            ' tax code and the two dates.
                            For Each myRow5 In tblAttiLocazioneSoggetti.Rows
                                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";LOCMSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                                ";" & Fn.FormattaValoreCsv(myRow5("ProgressivoSoggetto").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow5("DescrizioneTipoSoggetto").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow5("CodiceFiscale").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow5("FDataSubentro").ToString) & _
                                ";" & Fn.FormattaValoreCsv(myRow5("FDataCessione").ToString) & _
                                ";"
                                sw.WriteLine(Stringa)
                            Next
                    End Select

                Next

            End If


        'dati metrici
        If Not (tblUiuImmobiliDatiMetriciSister Is Nothing) AndAlso tblUiuImmobiliDatiMetriciSister.Rows.Count > 0 Then
            ' For each SISTER metric unit, its detail and holders are fetched by Uiu_Id. They are
            ' written as a DMIMM title and data pair followed by a DMSOGG block.
            For IndiceImmobile = 0 To tblUiuImmobiliDatiMetriciSister.Rows.Count - 1
                ''inizio immobili
                tblImmobileDatiMetriciTarsu = Elaborazione2OttieniImmobileDatiMetriciTarsu(tblUiuImmobiliDatiMetriciSister.Rows(IndiceImmobile)("Uiu_Id").ToString)
                ' Four spaces are appended after the first formatted field, outside the formatting
                ' call, so they become part of that field's text.
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & "    " & ";T" & ";DMIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Sezione                                                            " & ";Foglio                                                             " & ";Numero                                                             " & ";Subalterno                                                      " & ";Indirizzo                                                                       " & ";Categoria                                                             " & ";Superifcie" & ";"
                sw.WriteLine(Stringa)
                ' Only the first detail row per Uiu_Id is read, so the metric detail lookup must
                ' return at least one row.
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & "    " & ";D" & ";DMIMM" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("SezUrb").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("Foglio").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("Numero").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("Sub").ToString) & _
                ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("IndirizzoFabbricato").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("Categoria").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblImmobileDatiMetriciTarsu.Rows(0)("Superficie").ToString) & _
                    ";"
                sw.WriteLine(Stringa)

                'intestatario Immobili
                tblIntestatarioDatiMetriciTarsu = Elaborazione2OttieniIntestatarioDatiMetriciTarsu(tblUiuImmobiliDatiMetriciSister.Rows(IndiceImmobile)("Uiu_Id").ToString)
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & "    " & ";T" & ";DMSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";Cod.Fiscale/P.IVA                                             " & ";Cognome/Denominazione                                                     " & ";Nome                                                              " & ";Sesso                                                             " & ";DataNascita                                                             " & ";Comune                                                             " & ";Provincia                                                              " & ";"
                sw.WriteLine(Stringa)
                ' One D row per holder of the metric unit; with no holders only the title line
                ' remains.
                For IndiceIntestatario = 0 To tblIntestatarioDatiMetriciTarsu.Rows.Count - 1

                    Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";DMSOGG" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                    ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("CF").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("Denominazione").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("Nome").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("Sesso").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("DataNascita").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("comune").ToString) & _
                     ";" & Fn.FormattaValoreCsv(tblIntestatarioDatiMetriciTarsu.Rows(IndiceIntestatario)("provincia").ToString) & _
                     ";"
                    sw.WriteLine(Stringa)
                Next
            Next
        End If

        'pagine ICI
        If Not (tblOggettiICI Is Nothing) AndAlso tblOggettiICI.Rows.Count > 0 Then
            ' Unlike the SISTER units, the ICI title line is written once for the whole section,
            ' followed by one data row per declared object.
            Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";T" & ";ICI     " & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & ";AnnoDich.                                                                      " & ";Num.Dich.                                                                         " & ";CodiceFiscale                                                               " & ";PartitaIVA                                                               " & ";Cognome                                                              " & ";Nome                                                                " & ";RagioneSociale                                                               " & ";CodiceOggetto                                                               " & ";Abit.Princ.                                                                        " & ";Sezione                                                                        " & ";Foglio                                                                        " & ";Numero                                                                " & ";Subalterno                                                               " & ";Indirizzo                                                                      " & ";Civico" & ";"
            sw.WriteLine(Stringa)
            For IndiceOggetti = 0 To tblOggettiICI.Rows.Count - 1
                ' The detail is fetched by declaration year, declaration number and object code
                ' together. Only its first row is written, so each combination must match at least
                ' one row.
                tblOggettiICIDettaglio = Elaborazione2OggettiICIDettaglio(tblOggettiICI.Rows(IndiceOggetti)("AnnoDichiarazione").ToString, tblOggettiICI.Rows(IndiceOggetti)("NumeroDichiarazione").ToString, tblOggettiICI.Rows(IndiceOggetti)("CodiceOggetto").ToString)
                Stringa = Fn.FormattaValoreCsv(Elaborazione2NumeroVerificheReport3) & ";D" & ";ICI" & ";" & Fn.FormattaValoreCsv(numeroImmobiliDichiarati) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("AnnoDichiarazione").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("NumeroDichiarazione").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("CodiceFiscale").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("PartitaIVA").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Cognome").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Nome").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("RagioneSociale").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("CodiceOggetto").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("AbitazionePrincipale").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("SezioneCatastale").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("FoglioCatastale").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Mappale").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Subalterno").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("DenominazioneVia").ToString) & _
                    ";" & Fn.FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("NumeroCivico").ToString) & _
                    ";"
                sw.WriteLine(Stringa)
            Next
        End If
    End Sub


End Class
