' Compares one property's waste-tax declaration data (the DT tables) with cadastral metric data
' (the DM/Sister tables) and writes the result as one numbered block of semicolon-separated report
' rows. Two query helpers turn a list of tax codes into ID lists: succession deceased IDs through
' DBGallarex, and Uiu_Id values through DBTarsu. Elaborazione1StampaReport1 first calls the
' comparison helpers, which return "S", "N" or "" for category, address, holder and main-residence
' checks. It then writes a T header row and its D data rows for each section (DTIMMSOG, DTSOGG,
' DMSOGG, DOC, ICI), each row starting with Elaborazione1NumeroVerificheReport1. The surface
' helpers are public and are not called from the print routine.
Imports Orm.Data
Imports System.IO
Imports System.Data.Common

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Share of the cadastral surface used by Elaborazione1ImmobiliSupArt15D1201: surface / 100 *
    ''' 80, so a surface of 150 gives 120.
    ''' </summary>
    Private Const PERCENTUALE_SUPERFICIE_TASSARE As Double = 80.0R

    ''' <summary>
    ''' Returns the distinct fiddefunto values of successions where a listed code is either an
    ''' heir's CFErede or the deceased's CFDefunto. Because the first four joins are INNER, a
    ''' succession counts only if it has a devolution, a property, a deceased row and a comuni row
    ''' matching its Comune code. The two LEFT JOINs add no filter.
    ''' </summary>
    Public Function Elaborazione1OttieniSuccessioni(ByVal lstCFPIVAVerificare As List(Of String)) As DataTable

        Dim tblSuccessioni As New DataTable
        Dim sSQL As String
        ' Table names are kept in locals so both halves of the UNION use identical join text; a
        ' rename must be made here only.
        Dim Successione_Eredi As String = "successionieredi"
        Dim Successione_devoluzioni As String = "successionidevoluzioni"
        Dim Successione_immobili As String = "successioniimmobili"
        Dim Successione_defunti As String = "successionidefunti"
        Dim Successione_comuni As String = "comuni"
        Dim Successione_tipodaticatastali As String = "successionitipodaticatastali"
        Dim Successione_diritti As String = "successionidiritti"

        ' The five opening parentheses are closed one each by the devoluzioni, immobili, defunti,
        ' comuni and tipodaticatastali joins, so adding a join requires one more opening
        ' parenthesis.
        sSQL = " SELECT DISTINCT " & Successione_Eredi & ".fiddefunto " _
             & " FROM (((((" & Successione_Eredi _
             & " INNER JOIN " & Successione_devoluzioni _
             & " ON (" & Successione_Eredi & ".ProgressivoErede = " & Successione_devoluzioni & ".ProgressivoErede) " _
             & " AND (" & Successione_Eredi & ".fIDDefunto = " & Successione_devoluzioni & ".fIDDefunto) " _
             & " AND (" & Successione_Eredi & ".fIDSuccessione = " & Successione_devoluzioni & ".fIDSuccessione)) " _
             & " INNER JOIN " & Successione_immobili _
             & " ON (" & Successione_devoluzioni & ".ProgressivoImmobile = " & Successione_immobili & ".ProgressivoImmobile) " _
             & " AND (" & Successione_devoluzioni & ".fIDDefunto = " & Successione_immobili & ".fIDDefunto) " _
             & " AND (" & Successione_devoluzioni & ".fIDSuccessione = " & Successione_immobili & ".fIDSuccessione)) " _
             & " INNER JOIN " & Successione_defunti _
             & " ON " & Successione_devoluzioni & ".fIDDefunto = " & Successione_defunti & ".IDDefunto) " _
             & " INNER JOIN " & Successione_comuni _
             & " ON " & Successione_devoluzioni & ".Comune = " & Successione_comuni & ".codice_catastale) " _
             & " LEFT JOIN " & Successione_tipodaticatastali _
             & " ON " & Successione_immobili & ".fIDTipoDatiCatastali=" & Successione_tipodaticatastali & ".IDTipoDatiCatastali) " _
             & " LEFT JOIN " & Successione_diritti _
             & " ON " & Successione_immobili & ".fIDCodiceDirittoTrasferito=" & Successione_diritti & ".IDDiritto " _
             & " WHERE " & Me.PreparaFiltroCF(lstCFPIVAVerificare, Successione_Eredi & ".CFErede", False)

        ' UNION without ALL removes duplicates, so a deceased matched both through an heir and
        ' through its own code is returned once.
        sSQL += " UNION "

        ' Same join chain as the first half; only the filtered column changes, to the deceased's
        ' own code.
        sSQL += " SELECT DISTINCT " & Successione_Eredi & ".fiddefunto   " _
             & " FROM (((((" & Successione_Eredi _
             & " INNER JOIN " & Successione_devoluzioni _
             & " ON (" & Successione_Eredi & ".ProgressivoErede = " & Successione_devoluzioni & ".ProgressivoErede) " _
             & " AND (" & Successione_Eredi & ".fIDDefunto = " & Successione_devoluzioni & ".fIDDefunto) " _
             & " AND (" & Successione_Eredi & ".fIDSuccessione = " & Successione_devoluzioni & ".fIDSuccessione)) " _
             & " INNER JOIN " & Successione_immobili _
             & " ON (" & Successione_devoluzioni & ".ProgressivoImmobile = " & Successione_immobili & ".ProgressivoImmobile) " _
             & " AND (" & Successione_devoluzioni & ".fIDDefunto = " & Successione_immobili & ".fIDDefunto) " _
             & " AND (" & Successione_devoluzioni & ".fIDSuccessione = " & Successione_immobili & ".fIDSuccessione)) " _
             & " INNER JOIN " & Successione_defunti _
             & " ON " & Successione_devoluzioni & ".fIDDefunto = " & Successione_defunti & ".IDDefunto) " _
             & " INNER JOIN " & Successione_comuni _
             & " ON " & Successione_devoluzioni & ".Comune = " & Successione_comuni & ".codice_catastale)" _
             & " LEFT JOIN " & Successione_tipodaticatastali _
             & " ON " & Successione_immobili & ".fIDTipoDatiCatastali=" & Successione_tipodaticatastali & ".IDTipoDatiCatastali) " _
             & " LEFT JOIN " & Successione_diritti _
             & " ON " & Successione_immobili & ".fIDCodiceDirittoTrasferito=" & Successione_diritti & ".IDDiritto " _
             & " WHERE " & Me.PreparaFiltroCF(lstCFPIVAVerificare, Successione_defunti & ".CFDefunto", False)

        ' Runs on the DBGallarex connection, not DBTarsu, because the succession tables are
        ' queried there; the result has one column, fiddefunto.
        DBGallarex.ExecQry(sSQL, tblSuccessioni, Nothing, Nothing)

        Return tblSuccessioni

    End Function

    ''' <summary>
    ''' Returns Uiu_Id values of the subjects whose Pf.CF (first half) or Pnf.CF (second half) is in
    ''' the list. The LEFT JOIN to Soggetti keeps Pf/Pnf rows with no subject, which then give a
    ''' null Uiu_Id. The comuni joins neither filter rows nor add columns.
    ''' </summary>
    Public Function Elaborazione1OttieniImmobiliDatiMetriciTarsu(ByVal cfpiva As List(Of String))
        Dim sSQL As String
        Dim tblImmDM As DataTable = Nothing

        sSQL = " SELECT Soggetti.Uiu_Id "
        sSQL &= " FROM  (Pf "
        sSQL &= "         LEFT JOIN Soggetti ON Soggetti.Soggetti_Id = Pf.Soggetti_Id) "
        sSQL &= "         LEFT JOIN comuni  ON comuni.codice_catastale = Pf.Comune "
        ' "1=1" lets the condition from PreparaFiltroCF be appended with a plain AND.
        sSQL &= " WHERE  1=1 "
        sSQL &= " AND " & Me.PreparaFiltroCF(cfpiva, "Pf.CF", False)
        sSQL &= " UNION "
        sSQL &= " SELECT Soggetti.Uiu_Id "
        sSQL &= " FROM (Pnf "
        sSQL &= "         LEFT JOIN Soggetti  ON Soggetti.Soggetti_Id = Pnf.Soggetti_Id)  "
        sSQL &= "         LEFT JOIN comuni ON Pnf.Sede = comuni.codice_catastale "
        sSQL &= " WHERE  1=1 "
        sSQL &= " AND " & Me.PreparaFiltroCF(cfpiva, "Pnf.CF", False)

        ' Runs on DBTarsu; UNION merges the Uiu_Id values shared by both halves.
        DBTarsu.ExecQry(sSQL, tblImmDM, Nothing, Nothing)

        Return tblImmDM

    End Function

    ''' <summary>
    ''' Gives an answer only when exactly one ICI object is linked; no table, no rows, or more than
    ''' one row all return "". An "S" flag found by identifier search returns "S"; an "S" found by
    ''' tax code/VAT search returns "S - VERIFICARE" because the match needs checking. Any other
    ''' case returns "N".
    ''' </summary>
    Public Function Elaborazione1ICIAbitazionePrincipale(ByVal tblOggettiICI As DataTable) As String

        If tblOggettiICI Is Nothing OrElse tblOggettiICI.Rows.Count = 0 Then
            Return ""
        End If

        If tblOggettiICI.Rows.Count = 1 Then
            ' The flag is trimmed and upper-cased, so " s " counts as "S"; TipoRicerca is compared
            ' as it stands. And evaluates both sides, so both columns must exist.
            If tblOggettiICI.Rows(0)("TipoRicerca").ToString() = ICI_TIPO_RicercaIdent And tblOggettiICI.Rows(0)("AbitazionePrincipale").ToString.Trim.ToUpper = "S" Then
                Return "S"
            ElseIf tblOggettiICI.Rows(0)("TipoRicerca").ToString() = ICI_TIPO_RicercaCFPIVA And tblOggettiICI.Rows(0)("AbitazionePrincipale").ToString.Trim.ToUpper = "S" Then
                Return "S - VERIFICARE"
            Else
                Return "N"
            End If
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Writes one verification block. Rows(0) of tblImmobiliDenunceTarsu and
    ''' tblImmobiliDatiMetriciSister is read directly, so both must have at least one row.
    ''' tblIntestatariDenunceTarsu must not be Nothing. The Docfa, Sister holder and ICI tables may
    ''' be Nothing or empty; then their sections are skipped.
    ''' </summary>
    Public Sub Elaborazione1StampaReport1(ByVal sw As StreamWriter, ByVal tblImmobiliDenunceTarsu As DataTable, _
                                          ByVal tblIntestatariDenunceTarsu As DataTable, ByVal tblImmobiliDatiMetriciSister As DataTable, _
                                          ByVal tblIntestatariDatiMetriciSister As DataTable, ByVal tblDocfa As DataTable, _
                                          ByVal tblOggettiICI As DataTable, ByVal tipoConfrontoIndirizzo As Integer, ByVal includiConfrontoCivico As Boolean)

        Dim lsCSV As String
        ' The flags are computed before any row is written. Each returns "" when its inputs are
        ' missing, so the matching column is then left blank.
        Dim differenzaCategoria As String = Me.Elaborazione1ImmobiliCategoriaDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister)
        Dim abitazionePrincipaleICI As String = Me.Elaborazione1ICIAbitazionePrincipale(tblOggettiICI) 'ritorna S, N, S - VERIFICARE
        Dim differenzaIndirizzo As String = Me.Elaborazione1ImmobiliIndirizzoDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister, tipoConfrontoIndirizzo, _
                                                                                         includiConfrontoCivico)
        Dim differenzaIntestatario As String = Me.Elaborazione1ImmobiliIntestatarioDifferente(tblIntestatariDenunceTarsu, tblIntestatariDatiMetriciSister)
        Dim codiceFiscaleIntestatarioTarsu As String = String.Empty
        Dim partitaIVAIntestatarioTarsu As String = String.Empty

        ' Only the first TARSU holder's codes appear in the property row; the other holders are
        ' listed in the DTSOGG section.
        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            codiceFiscaleIntestatarioTarsu = tblIntestatariDenunceTarsu.Rows(0)("CodiceFiscale").ToString()
            partitaIVAIntestatarioTarsu = tblIntestatariDenunceTarsu.Rows(0)("PartitaIVA").ToString()
        End If

        Dim Intestazione As String = "PersonaFisica"

        ' A trimmed tax code or VAT number of exactly 11 characters marks a legal person. For
        ' example "01234567890" gives "Persona Giuridica", while a 16-character code gives
        ' "Persona Fisica".
        If codiceFiscaleIntestatarioTarsu.Trim.Length = 11 Or partitaIVAIntestatarioTarsu.Trim.Length = 11 Then
            Intestazione = "Persona Giuridica"
        Else
            Intestazione = "Persona Fisica"
        End If

        ' Header row: the verification number, "T" for title and the section tag DTIMMSOG. The
        ' padded labels are written with their spaces as they stand.
        lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";T;DTIMMSOG;" _
              & "Cod.Fiscale                         ;" _
              & "P.IVA                                 ;" _
              & "Sezione DM                                                                             ;" _
              & "Sezione                                                                                     ;" _
              & "Foglio                                                                                     ;" _
              & "Numero                                                                                            ;" _
              & "Subalterno                                                                                     ;" _
              & "DT Superfice                                                                                    ;" _
              & "DM Superfice                                                                               ;" _
              & "DT Cat."

        ' Continues the same header; the leading spaces are padding for the "DT Cat." label begun
        ' on the previous statement.
        lsCSV &= "                                                                                             ;" _
              & "DM Cat.                                                                                   ;" _
              & "Cat.Diversa                                          ;" _
              & "DT Indirizzo                                                                                                                                                 ;" _
              & "DM Indirizzo                                                                                        ;" _
              & "Intestatario differente                                 ;" _
              & "Indirizzo differente                                 ;" _
              & "Abitazione principale                                    ;" _
              & "Docfa;"

        ' The D row that follows must keep this header's column order. Sezione DM comes from
        ' Sister, then Sezione to DT Cat. from the declaration. The DT address is DescrizioneVia
        ' plus a space plus NumeroCivico. Then come the DM address and the flags.
        sw.WriteLine(lsCSV)

        'scrive riga sul file csv
        lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";D;DTIMMSOG;" _
                   & FormattaValoreCsv(codiceFiscaleIntestatarioTarsu) & ";" _
                   & FormattaValoreCsv(partitaIVAIntestatarioTarsu) & ";" _
                   & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("SezUrb").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SezioneCatastale").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("FoglioCatastale").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("NumeroMappaleCatastale").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SubalternoCatastale").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("CodiceCategoriaCatastale").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("Categoria").ToString()) & ";" _
                   & FormattaValoreCsv(differenzaCategoria) & ";" _
                   & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("DescrizioneVia").ToString() & " " & tblImmobiliDenunceTarsu.Rows(0)("NumeroCivico").ToString()) & ";" _
                   & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("IndirizzoFabbricato").ToString()) & ";" _
                   & FormattaValoreCsv(differenzaIntestatario) & ";" _
                   & FormattaValoreCsv(differenzaIndirizzo) & ";" _
                   & FormattaValoreCsv(abitazionePrincipaleICI) & ";"

        ' The Docfa column only says whether any annotation exists; the annotations themselves go
        ' to the DOC section below.
        Dim existDocfa As Integer
        If Not tblDocfa Is Nothing AndAlso tblDocfa.Rows.Count > 0 Then
            existDocfa = 1
        Else
            existDocfa = 0
        End If

        ' IIf treats the Integer as a Boolean: 1 gives "S" and 0 gives "N".
        lsCSV = lsCSV & IIf(existDocfa, "S", "N") & ";"

        sw.WriteLine(lsCSV)

        'scrive riga sul file csv
        lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";T;DTSOGG;" _
            & "Cod.Contribuente;" _
            & "PartitaIVA;" _
            & "CodiceFiscale;" _
            & "Cognome;" _
            & "Nome;" _
            & "RagioneSociale;" _
            & "Via;" _
            & "Civico"
        ' Holder section header: one DTSOGG title row, written even when there are no TARSU
        ' holders.
        sw.WriteLine(lsCSV)

        ' One D row per TARSU holder, in table order. With zero holders only the header above is
        ' written.
        For i As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
            'scrive riga sul file csv
            lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";D;DTSOGG;" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("CodiceContribuente").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("PartitaIVA").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("CodiceFiscale").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("Cognome").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("Nome").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("RagioneSociale").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("DescrizioneVia").ToString()) & ";" _
                & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("NumeroCivico").ToString())

            sw.WriteLine(lsCSV)
        Next

        'inserisco gli intestatari dati metrici
        If Not tblIntestatariDatiMetriciSister Is Nothing AndAlso tblIntestatariDatiMetriciSister.Rows.Count > 0 Then
            ' The two empty fields after DMSOGG put Cod.Fiscale/P.IVA in the sixth field. That is
            ' the same field as CodiceFiscale in the DTSOGG rows, so tax codes of both sources
            ' line up.
            lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";T     ;DMSOGG;;;" _
                & "Cod.Fiscale/P.IVA                                                                    ;" _
                & "Cognome/Denominazione                                                                            ;" _
                & "Nome                                                                                    ;" _
                & "Sesso                                                                                    ;" _
                & "DataNascita                                                                                    ;" _
                & "Comune                                                                                     ;" _
                & "Provincia                                                                                   ;"
            sw.WriteLine(lsCSV)

            ' One D row per Sister holder, with the same two empty fields as its header so the
            ' columns stay aligned.
            For i As Integer = 0 To tblIntestatariDatiMetriciSister.Rows.Count - 1
                'scrive riga sul file csv
                lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";D;DMSOGG;;;" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("CF").ToString()) & ";" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("Denominazione").ToString()) & ";" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("Nome").ToString()) & ";" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("Sesso").ToString()) & ";" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("DataNascita").ToString()) & ";" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("comune").ToString()) & ";" _
                    & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("provincia").ToString()) & ";"
                sw.WriteLine(lsCSV)
            Next
        End If

        'inserisco gli annotamenti docfa
        If Not tblDocfa Is Nothing AndAlso tblDocfa.Rows.Count > 0 Then
            ' DOC section: written only when Docfa annotations exist, in the same condition used
            ' for the Docfa flag above.
            lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";T;DOC    ;" _
                & "Periodo Riferimento                                                            ;" _
                & "Prot.DOCFA                                                                   ;" _
                & "Cod.Fiscale/P.IVA                                                 ;" _
                & "Denominazione                                                             ;" _
                & "Indirizzo                                                                     ;" _
                & "Tipo Variazione                                                       ;" _
                & "Categoria                                                                      ;" _
                & "Superfice"
            sw.WriteLine(lsCSV)

            ' Each annotation row takes its fields in header order: period, DOCFA protocol, code,
            ' name, address, change type, category, surface.
            For i As Integer = 0 To tblDocfa.Rows.Count - 1
                'scrive riga sul file csv
                lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";D;DOC;" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("PeriodoRiferimento").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("ProtocolloDOCFA").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("CFPIVA").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("Denominazione").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("IndirizzoIncrocio").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("DescrizioneVariazione").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("Categoria").ToString()) & ";" _
                    & FormattaValoreCsv(tblDocfa.Rows(i)("SuperficieCatastale").ToString()) & ";"
                sw.WriteLine(lsCSV)
            Next
        End If

        'inserisco gli oggetti ICI
        If Not tblOggettiICI Is Nothing AndAlso tblOggettiICI.Rows.Count > 0 Then
            ' ICI section: one header, then one row per linked ICI object.
            lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";T;ICI     ;" _
                & "AnnoDich.                                                                      ;" _
                & "Num.Dich.                                                                         ;" _
                & "CodiceFiscale                                                               ;" _
                & "PartitaIVA                                                               ;" _
                & "Cognome                                                              ;" _
                & "Nome                                                                ;" _
                & "RagioneSociale                                                               ;" _
                & "CodiceOggetto                                                               ;" _
                & "Abit.Princ.                                                                        ;" _
                & "Sezione                                                                        ;" _
                & "Foglio                                                                        ;" _
                & "Numero                                                                ;" _
                & "Subalterno                                                               ;" _
                & "Indirizzo                                                                      ;" _
                & "Civico;"
            sw.WriteLine(lsCSV)

            ' Each ICI object is looked up again by year, declaration number and object code. Only
            ' Rows(0) of that lookup is printed, so the lookup must return at least one row.
            Dim tblOggettiICIDettaglio As DataTable
            For i As Integer = 0 To tblOggettiICI.Rows.Count - 1

                tblOggettiICIDettaglio = Me.Elaborazione1OggettiICIDettaglio(tblOggettiICI.Rows(i)("AnnoDichiarazione").ToString(), _
                                                                             tblOggettiICI.Rows(i)("NumeroDichiarazione").ToString(), _
                                                                             tblOggettiICI.Rows(i)("CodiceOggetto").ToString())

                'scrive riga sul file csv
                lsCSV = FormattaValoreCsv(Elaborazione1NumeroVerificheReport1) & ";D;ICI;" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("AnnoDichiarazione").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("NumeroDichiarazione").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("CodiceFiscale").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("PartitaIVA").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Cognome").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Nome").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("RagioneSociale").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("CodiceOggetto").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("AbitazionePrincipale").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("SezioneCatastale").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("FoglioCatastale").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Mappale").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("Subalterno").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("DenominazioneVia").ToString()) & ";" _
                    & FormattaValoreCsv(tblOggettiICIDettaglio.Rows(0)("NumeroCivico").ToString()) & ";"

                sw.WriteLine(lsCSV)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Case- and space-insensitive comparison of the first declaration row's category with the
    ''' first Sister row's category. For example "a/2 " against "A/2" gives "N". Missing tables or
    ''' rows give "".
    ''' </summary>
    Public Function Elaborazione1ImmobiliCategoriaDifferente(ByVal tblImmDT As DataTable, ByVal tblImmDM As DataTable) As String

        If tblImmDT Is Nothing OrElse tblImmDM Is Nothing Then
            Return ""
        End If
        If tblImmDT.Rows.Count = 0 OrElse tblImmDM.Rows.Count = 0 Then
            Return ""
        End If

        Return IIf(tblImmDT.Rows(0)("CodiceCategoriaCatastale").ToString().Trim.ToUpper <> tblImmDM.Rows(0)("Categoria").ToString.Trim.ToUpper, "S", "N")

    End Function

    ''' <summary>
    ''' Returns the declared surface as a percentage over or under the computed surface. 120
    ''' declared against 100 computed gives 120/100*100-100 = 20, and 80 gives -20. Returns "" when
    ''' either value fails Fn.isDouble or the computed value is 0, which avoids dividing by zero.
    ''' </summary>
    Public Function Elaborazione1ImmobiliDifferenzaSupPerc(ByVal tblImmDT As DataTable, ByVal calcSupArt14Dl201_11 As String) As String

        'Descrizione: Calcola la differenza (percentuale) tra la superficie dichiarata e la superficie tassata

        If tblImmDT Is Nothing OrElse tblImmDT.Rows.Count = 0 Then
            Return ""
        End If

        If Fn.isDouble(tblImmDT.Rows(0)("SuperficieDichiarata").ToString.Trim()) = False OrElse Fn.isDouble(calcSupArt14Dl201_11) = False OrElse Fn.cnDbl(calcSupArt14Dl201_11) = 0.0R Then
            Return ""
        Else
            Dim perc As Double = (Fn.cnDbl(tblImmDT.Rows(0)("SuperficieDichiarata").ToString) / Fn.cnDbl(calcSupArt14Dl201_11)) * 100.0R
            Return Fn.FormattaVirgola((perc - 100.0R))
        End If

    End Function

    ''' <summary>
    ''' Compares the declaration address with the Sister address. Mode 0 compares text, mode 1
    ''' compares road-register codes, and any other mode returns "". With includiConfrontoCivico the
    ''' civic number must also match. Missing tables or rows give "".
    ''' </summary>
    Public Function Elaborazione1ImmobiliIndirizzoDifferente(ByVal tblImmDT As DataTable, _
                                                             ByVal tblImmDM As DataTable, _
                                                             ByVal tipoConfrontoIndirizzo As Integer, _
                                                             ByVal includiConfrontoCivico As Boolean) As String

        If tblImmDT Is Nothing OrElse tblImmDM Is Nothing Then
            Return ""
        End If
        If tblImmDT.Rows.Count = 0 OrElse tblImmDM.Rows.Count = 0 Then
            Return ""
        End If

        Dim strDifferenzaIndirizzo As String = ""

        Select Case tipoConfrontoIndirizzo
            Case 0

                If includiConfrontoCivico = False Then
                    ' The Sister address is rebuilt as Toponimo + " " + Denom. So "VIA ROMA"
                    ' matches Toponimo "Via" with Denom "Roma" and gives "N", but an extra space
                    ' or abbreviation gives "S".
                    If tblImmDT.Rows(0)("DescrizioneVia").ToString().Trim.ToUpper <> (tblImmDM.Rows(0)("Toponimo").ToString().Trim.ToUpper & " " & tblImmDM.Rows(0)("Denom").ToString().Trim.ToUpper) Then
                        strDifferenzaIndirizzo = "S"
                    Else
                        strDifferenzaIndirizzo = "N"
                    End If
                Else
                    ' Or evaluates both sides. The Sister civic number is passed through
                    ' Fn.RimuoviZeroIniziale before the comparison, while the declaration number
                    ' is only trimmed and upper-cased.
                    If (tblImmDT.Rows(0)("DescrizioneVia").ToString().Trim.ToUpper <> (tblImmDM.Rows(0)("Toponimo").ToString().Trim.ToUpper & " " & tblImmDM.Rows(0)("Denom").ToString().Trim.ToUpper)) Or _
                    (tblImmDT.Rows(0)("NumeroCivico").ToString().Trim.ToUpper <> Fn.RimuoviZeroIniziale(tblImmDM.Rows(0)("FCivico").ToString().Trim.ToUpper, -1)) Then
                        strDifferenzaIndirizzo = "S"
                    Else
                        strDifferenzaIndirizzo = "N"
                    End If
                End If

            Case 1
                ' When the Sister row has no fIDStrada, mode 1 makes no comparison and returns "".
                If tblImmDM.Rows(0)("fIDStrada").ToString().Trim <> "" Then
                    Dim codice_stradario As String = ""
                    Dim toponimo As String = ""
                    Dim denominazione As String = ""
                    ' Looks up the road code, toponym and name for fIDStrada; only
                    ' codice_stradario is used below.
                    Call StradarioDatiMetriciOttieniInformazioni(tblImmDM.Rows(0)("fIDStrada").ToString().Trim, codice_stradario, toponimo, denominazione)
                    If includiConfrontoCivico = False Then
                        ' The declaration code is trimmed and upper-cased but codice_stradario is
                        ' compared as it comes from the lookup.
                        If tblImmDT.Rows(0)("CodiceStradario").ToString().Trim.ToUpper <> codice_stradario Then
                            strDifferenzaIndirizzo = "S"
                        Else
                            strDifferenzaIndirizzo = "N"
                        End If
                    Else
                        ' Same civic-number rule as mode 0, added to the road-code comparison.
                        If (tblImmDT.Rows(0)("CodiceStradario").ToString().Trim.ToUpper <> codice_stradario) Or _
                        (tblImmDT.Rows(0)("NumeroCivico").ToString().Trim.ToUpper <> Fn.RimuoviZeroIniziale(tblImmDM.Rows(0)("FCivico").ToString().Trim.ToUpper, -1)) Then
                            strDifferenzaIndirizzo = "S"
                        Else
                            strDifferenzaIndirizzo = "N"
                        End If
                    End If

                End If

        End Select

        Return strDifferenzaIndirizzo

    End Function

    ''' <summary>
    ''' Returns "S" as soon as one declaration holder has no Sister holder with the same code, and
    ''' "N" when every declaration holder is matched. Extra Sister holders do not count. For
    ''' example, declaration holders A and B against Sister holder A only gives "S". Missing tables
    ''' or rows give "".
    ''' </summary>
    Public Function Elaborazione1ImmobiliIntestatarioDifferente(ByVal tblIntDT As DataTable, ByVal tblIntDM As DataTable) As String

        If tblIntDT Is Nothing OrElse tblIntDM Is Nothing Then
            Return ""
        End If
        If tblIntDT.Rows.Count = 0 OrElse tblIntDM.Rows.Count = 0 Then
            Return ""
        End If

        For tblIntDT_i As Integer = 0 To tblIntDT.Rows.Count - 1
            Dim codiceFiscaleTrovato As Boolean = False
            For tblIntDM_i As Integer = 0 To tblIntDM.Rows.Count - 1

                ' A match is either PartitaIva or CodiceFiscale equal to the Sister CF, trimmed
                ' and case-insensitive. Empty values never match each other, so two blank codes
                ' are not a match.
                If (tblIntDT.Rows(tblIntDT_i)("PartitaIva").ToString.Trim.ToUpper = tblIntDM.Rows(tblIntDM_i)("CF").ToString.Trim.ToUpper And _
                    tblIntDT.Rows(tblIntDT_i)("PartitaIva").ToString.Trim.ToUpper <> "" And _
                    tblIntDM.Rows(tblIntDM_i)("CF").ToString.Trim.ToUpper <> "") Or _
                    (tblIntDT.Rows(tblIntDT_i)("CodiceFiscale").ToString.Trim.ToUpper = tblIntDM.Rows(tblIntDM_i)("CF").ToString.Trim.ToUpper And _
                    tblIntDT.Rows(tblIntDT_i)("CodiceFiscale").ToString.Trim.ToUpper <> "" And _
                    tblIntDM.Rows(tblIntDM_i)("CF").ToString.Trim.ToUpper <> "") Then

                    codiceFiscaleTrovato = True

                End If

            Next
            ' Checked after the whole inner loop, so a holder counts as matched if any Sister row
            ' matched it.
            If codiceFiscaleTrovato = False Then
                Return "S"
            End If
        Next

        Return "N"

    End Function

    ''' <summary>
    ''' Returns 80% of the first Sister row's Superficie, formatted by Fn.FormattaVirgola. "150"
    ''' gives 120. Returns "" when there is no table, no row or a blank surface.
    ''' </summary>
    Public Function Elaborazione1ImmobiliSupArt15D1201(ByVal tblImmobiliDatiMetriciSister As DataTable) As String
        If tblImmobiliDatiMetriciSister Is Nothing OrElse tblImmobiliDatiMetriciSister.Rows.Count = 0 OrElse tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString().ToString.Trim = "" Then
            Return ""
        Else
            Return Fn.FormattaVirgola(Fn.cnDbl(tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString) / 100.0R * PERCENTUALE_SUPERFICIE_TASSARE)
        End If
    End Function

End Class
