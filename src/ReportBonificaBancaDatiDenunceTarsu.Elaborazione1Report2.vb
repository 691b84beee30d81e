' Writes one verification block of a semicolon-separated report that sets a waste-tax declaration
' (DT columns) beside cadastral metric data (DM columns) for the same property.
' Elaborazione1StampaReport2 first gathers comparison results from the other Elaborazione1
' helpers. It then writes pairs of title ("T") and data ("D") rows to the given StreamWriter, each
' starting with the current Elaborazione1NumeroVerificheReport2 value, so every row of one block
' carries the same check number. Elaborazione1ImmobiliDifferenzaSupMq supplies the square-metre
' gap between the declared surface and the surface from Elaborazione1ImmobiliSupArt15D1201.
Imports System.IO
Imports System.Net.Mail
Imports System.Data.SqlClient

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

#Region "Elaborazione1: immobili + metrici"

    ''' <summary>
    ''' Returns the declared surface of the first declaration row minus the computed surface, both
    ''' converted with Fn.cnInt, as text. For example, a declared "120" against a computed "96"
    ''' gives "24", and a declared "80" against "96" gives "-16". It returns an empty string when
    ''' the table is missing or has no rows, or when either value fails Fn.isDouble, which leaves
    ''' the report column blank.
    ''' </summary>
    Public Function Elaborazione1ImmobiliDifferenzaSupMq(ByVal tblImmobiliDenunceTarsu As DataTable _
                                                        , ByVal calcSupArt14Dl201_11 As String) As String

        ' Only Rows(0) is read, so any further declaration rows for the property have no effect on
        ' the difference.
        If (tblImmobiliDenunceTarsu Is Nothing OrElse tblImmobiliDenunceTarsu.Rows.Count = 0) Then
            Return ""
        End If

        ' The computed surface can arrive empty from Elaborazione1ImmobiliSupArt15D1201, and then
        ' no difference is produced.
        If Not Fn.isDouble(calcSupArt14Dl201_11) Then
            Return ""
        End If

        If Not Fn.isDouble(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) Then
            Return ""
        End If

        ' Both operands go through Fn.cnInt, so how decimal surfaces are rounded or cut is
        ' whatever Fn.cnInt does.
        Dim supDT As Integer = Fn.cnInt(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString)

        ' The order is declared minus computed, so a positive result means the declaration states
        ' more square metres than the computed surface.
        Return (supDT - Fn.cnInt(calcSupArt14Dl201_11)).ToString

    End Function

    ''' <summary>
    ''' Writes the sections in a fixed order: the DTIMMSOG pair, DTSOGG with one row per declaration
    ''' owner, then DMSOGG, DOC and ICI. Each of the last three is written only when its table has
    ''' rows. Rows(0) of tblImmobiliDenunceTarsu and tblImmobiliDatiMetriciSister is read without a
    ''' check, and tblIntestatariDenunceTarsu.Rows.Count is read directly. So the two property
    ''' tables need at least one row each, and the owner table must not be Nothing. The writer is
    ''' only written to, never flushed or closed here.
    ''' </summary>
    Public Sub Elaborazione1StampaReport2(sw As StreamWriter _
                                        , tblImmobiliDenunceTarsu As DataTable _
                                        , tblIntestatariDenunceTarsu As DataTable _
                                        , tblImmobiliDatiMetriciSister As DataTable _
                                        , tblIntestatariDatiMetriciSister As DataTable _
                                        , tblDocfa As DataTable _
                                        , tblOggettiICI As DataTable _
                                        , tipoConfrontoIndirizzo As Integer _
                                        , includiConfrontoCivico As Boolean)

        ' Each comparison helper returns a string that goes straight into its column of the
        ' DTIMMSOG data row.
        Dim immobiliCategoriaDiversa As String = Elaborazione1ImmobiliCategoriaDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister)
        Dim immobiliDifferenzaSupMq As String
        Dim immobiliDifferenzaSupPerc As String
        Dim immobiliIndirizzoDiverso As String = Elaborazione1ImmobiliIndirizzoDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister, tipoConfrontoIndirizzo, includiConfrontoCivico)
        Dim immobiliIntestatarioDiverso As String = Elaborazione1ImmobiliIntestatarioDifferente(tblIntestatariDenunceTarsu, tblIntestatariDatiMetriciSister)
        ' The computed surface has to exist before the two difference calls below, because both
        ' take it as input. The same value is also printed in its own column.
        Dim immobiliSupArt15D1_201 As String = Elaborazione1ImmobiliSupArt15D1201(tblImmobiliDatiMetriciSister)
        immobiliDifferenzaSupPerc = Elaborazione1ImmobiliDifferenzaSupPerc(tblImmobiliDenunceTarsu, immobiliSupArt15D1_201)
        immobiliDifferenzaSupMq = Elaborazione1ImmobiliDifferenzaSupMq(tblImmobiliDenunceTarsu, immobiliSupArt15D1_201)
        Dim ICIAbitazionePrincipale As String = Elaborazione1ICIAbitazionePrincipale(tblOggettiICI)

        Dim contribuenteCF As String = String.Empty
        Dim contribuentePIVA As String = String.Empty
        ' With no declaration owners, both codes stay empty, tipoSogg falls to "Persona Fisica",
        ' and the CF and P.IVA columns are written blank.
        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            contribuenteCF = tblIntestatariDenunceTarsu.Rows(0)("CodiceFiscale").ToString
            contribuentePIVA = tblIntestatariDenunceTarsu.Rows(0)("PartitaIVA").ToString
        End If

        Dim testoDT As String
        ' A trimmed length of 11 in either code selects "Persona Giuridica". For example, an
        ' 11-character fiscal code gives Persona Giuridica, while a 16-character fiscal code with
        ' an empty VAT number gives Persona Fisica. Because Or is used, both lengths are always
        ' evaluated.
        Dim tipoSogg As String = If((contribuenteCF.Trim.Length = 11) Or (contribuentePIVA.Trim.Length = 11), "Persona Giuridica", "Persona Fisica")

        ' The header labels keep their padding spaces and one non-breaking space, ChrW(160), as
        ' part of the text. The column order must stay in step with the data row built just below,
        ' or values will sit under the wrong headings.
        testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                & "T;" _
                & "DTIMMSOG;" _
                & "Cod.Fiscale                         ;" _
                & "P.IVA                                 ;" _
                & "Sezione DM                                                                             ;" _
                & "Sezione                                                                                     ;" _
                & "Foglio                                                                                     ;" _
                & "Numero                                                                                            ;" _
                & "Subalterno                                                                                     ;" _
                & "DT Superfice dich.                                                                              ;" _
                & "DM Superfice                                                                               ;" _
                & "SupArt14Dl201/11 80%" & ChrW(160) & "                             ;" _
                & "Differenza in mq sull' 80%                        ;" _
                & "Differenza in % sull'80%                            ;" _
                & "DT Cat.                                                                                             ;" _
                & "DM Cat.                                                                                   ;" _
                & "Cat.Diversa                                          ;" _
                & "DT Indirizzo                                                                                                                                                 ;" _
                & "DM Indirizzo                                                                                        ;" _
                & "Intestatario differente                                 ;" _
                & "Indirizzo differente                                 ;" _
                & "Abitazione principale                                    ;" _
                & "Docfa;"
        sw.WriteLine(testoDT)

        ' Every value comes from the first row of the declaration and metric property tables, or
        ' from the helper results above. The DT address column joins the street and house number
        ' with one space, so an empty number still leaves a trailing space.
        testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                & "D;" _
                & "DTIMMSOG;" _
                & Fn.FormattaValoreCsv(contribuenteCF) & ";" _
                & Fn.FormattaValoreCsv(contribuentePIVA) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("SezUrb").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SezioneCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("FoglioCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("NumeroMappaleCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SubalternoCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString) & ";" _
                & Fn.FormattaValoreCsv(immobiliSupArt15D1_201) & ";" _
                & Fn.FormattaValoreCsv(immobiliDifferenzaSupMq) & ";" _
                & Fn.FormattaValoreCsv(immobiliDifferenzaSupPerc) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("CodiceCategoriaCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("Categoria").ToString) & ";" _
                & Fn.FormattaValoreCsv(immobiliCategoriaDiversa) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("DescrizioneVia").ToString & " " & tblImmobiliDenunceTarsu.Rows(0)("NumeroCivico").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("IndirizzoFabbricato").ToString) & ";" _
                & Fn.FormattaValoreCsv(immobiliIntestatarioDiverso) & ";" _
                & Fn.FormattaValoreCsv(immobiliIndirizzoDiverso) & ";" _
                & Fn.FormattaValoreCsv(ICIAbitazionePrincipale) & ";"

        ' The inner If yields 1 when DOCFA rows exist and 0 otherwise, and IIf treats 1 as True
        ' and 0 as False, giving "S" or "N". The trailing ";" matches the "Docfa;" ending of the
        ' header.
        testoDT = testoDT & IIf(If(tblDocfa IsNot Nothing AndAlso tblDocfa.Rows.Count > 0, 1, 0), "S", "N") & ";"
        sw.WriteLine(testoDT)

        ' Neither this header nor its data rows end with a semicolon, so the two stay aligned at
        ' ten fields.
        testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                & "T;" _
                & "DTSOGG;" _
                & "Cod.Contribuente;" _
                & "PartitaIVA;" _
                & "CodiceFiscale;" _
                & "Cognome;" _
                & "Nome;" _
                & "RagioneSociale;" _
                & "Via;" _
                & "Civico"
        sw.WriteLine(testoDT)

        ' Every owner row is printed here, while only the first owner's codes were used in the
        ' DTIMMSOG row. With zero owners, only the header appears.
        For i As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
            testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                    & "D;" _
                    & "DTSOGG;" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("CodiceContribuente").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("PartitaIVA").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("CodiceFiscale").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("Cognome").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("Nome").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("RagioneSociale").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("DescrizioneVia").ToString) & ";" _
                    & Fn.FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i)("NumeroCivico").ToString)
            sw.WriteLine(testoDT)
        Next

        ' When the metric owner table is Nothing or empty, the whole DMSOGG section is skipped,
        ' header included.
        If tblIntestatariDatiMetriciSister IsNot Nothing AndAlso tblIntestatariDatiMetriciSister.Rows.Count > 0 Then

            ' The two empty fields push the combined fiscal code/VAT column into the same position
            ' as CodiceFiscale in the DTSOGG rows, so the two owner lists line up column by
            ' column.
            testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & "    ;" _
                    & "T;" _
                    & "DMSOGG;" _
                    & ";" _
                    & ";" _
                    & "Cod.Fiscale/P.IVA                                                                     ;" _
                    & "Cognome/Denominazione                                                                            ;" _
                    & "Nome                                                                                    ;" _
                    & "Sesso                                                                                    ;" _
                    & "DataNascita                                                                                    ;" _
                    & "Comune                                                                                    ;" _
                    & "Provincia                                                                                   ;"
            sw.WriteLine(testoDT)

            For i As Integer = 0 To tblIntestatariDatiMetriciSister.Rows.Count - 1
                ' Sister owners have a single CF field that may hold either a fiscal code or a VAT
                ' number. It goes under the combined header, and Denominazione sits under
                ' Cognome/Denominazione.
                testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                        & "D;" _
                        & "DMSOGG;" _
                        & ";" _
                        & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("CF").ToString) & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("Denominazione").ToString) & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("Nome").ToString) & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("Sesso").ToString) & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("DataNascita").ToString) & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("comune").ToString) & ";" _
                        & Fn.FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i)("provincia").ToString) & ";"
                sw.WriteLine(testoDT)
            Next
        End If

        '*** DOCFA
        If tblDocfa IsNot Nothing AndAlso tblDocfa.Rows.Count > 0 Then

            ' This section appears exactly when the DTIMMSOG row was marked "S" for Docfa, since
            ' both use the same Nothing-or-empty test on tblDocfa.
            testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                    & "T;" _
                    & "DOC    ;" _
                    & "Periodo Riferimento                                                            ;" _
                    & "Prot.DOCFA                                                                   ;" _
                    & "Cod.Fiscale/P.IVA                                                 ;" _
                    & "Denominazione                                                             ;" _
                    & "Indirizzo                                                                     ;" _
                    & "Tipo Variazione                                                       ;" _
                    & "Categoria                                                                      ;" _
                    & "Superfice"
            sw.WriteLine(testoDT)

            ' One data row is written per DOCFA record, in the table's own order. Each row ends
            ' with ";" although its header's last field does not.
            For index As Integer = 0 To tblDocfa.Rows.Count - 1
                testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                & "D;" _
                & "DOC;" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("PeriodoRiferimento").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("ProtocolloDOCFA").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("CFPIVA").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("Denominazione").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("IndirizzoIncrocio").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("DescrizioneVariazione").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("Categoria").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDocfa.Rows(index)("SuperficieCatastale").ToString) & ";"
                sw.WriteLine(testoDT)
            Next

        End If

        ' ICI rows are written only when there are ICI objects. The per-object details are fetched
        ' one object at a time inside the loop.
        If tblOggettiICI IsNot Nothing AndAlso tblOggettiICI.Rows.Count > 0 Then

            testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                    & "T;" _
                    & "ICI     ;" _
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
            sw.WriteLine(testoDT)

            Dim tblDich As DataTable

            For index As Integer = 0 To tblOggettiICI.Rows.Count - 1
                ' Each ICI object is looked up again by declaration year, declaration number and
                ' object code. Only Rows(0) of the returned table is printed, so every lookup must
                ' return at least one row. With several matches, only the first one reaches the
                ' report.
                tblDich = Elaborazione1OggettiICIDettaglio(tblOggettiICI.Rows(index)("AnnoDichiarazione").ToString, tblOggettiICI.Rows(index)("NumeroDichiarazione").ToString, tblOggettiICI.Rows(index)("CodiceOggetto").ToString)
                ' The printed values come from the detail table, not from tblOggettiICI.
                ' tblOggettiICI only supplies the three lookup keys.
                testoDT = Fn.FormattaValoreCsv(Elaborazione1NumeroVerificheReport2) & ";" _
                & "D;" _
                & "ICI;" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("AnnoDichiarazione").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("NumeroDichiarazione").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("CodiceFiscale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("PartitaIVA").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("Cognome").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("Nome").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("RagioneSociale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("CodiceOggetto").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("AbitazionePrincipale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("SezioneCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("FoglioCatastale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("Mappale").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("Subalterno").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("DenominazioneVia").ToString) & ";" _
                & Fn.FormattaValoreCsv(tblDich.Rows(0)("NumeroCivico").ToString) & ";"
                ' Each ICI object produces exactly one data line under the single ICI header
                ' written before the loop.
                sw.WriteLine(testoDT)

            Next
        End If

    End Sub

#End Region

End Class
