' Writes one verification block of a semicolon-separated report to the given StreamWriter. The
' block compares a property from the Tarsu declarations with its Sister metric data and lists the
' related owners, Docfa entries and ICI objects. The method first asks the Elaborazione1 helpers
' for the category, address, owner and surface comparisons. It then prints a title (T) and data
' (D) line for the property, followed by the DTSOGG, DMSOGG, DOC and ICI sections. Every line
' begins with Elaborazione1NumeroVerificheReport4, which is only read here, so all lines of one
' call carry the same number; DMSOGG, DOC and ICI appear only when their table exists and has
' rows.
Imports System.IO

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Stampa Report 4
    ''' </summary>
    Public Sub Elaborazione1StampaReport4(ByVal sw As StreamWriter, _
                                          ByVal tblImmobiliDenunceTarsu As DataTable, ByVal tblIntestatariDenunceTarsu As DataTable, ByVal tblImmobiliDatiMetriciSister As DataTable, ByVal tblIntestatariDatiMetriciSister As DataTable, _
                                          ByVal tblDocfa As DataTable, ByVal tblOggettiICI As DataTable, _
                                          ByVal tipoConfrontoIndirizzo As Integer, ByVal includiConfrontoCivico As Boolean)
        Dim categoriaDifferente As String
        ' All the comparison values are computed before anything is written. A helper that throws
        ' here therefore fails before this block's first line reaches sw.
        categoriaDifferente = Elaborazione1ImmobiliCategoriaDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister)

        Dim superficieDifferente As String
        Dim differenza80PercentoInMq As String
        Dim differenza80Percento As String

        Dim indirizzoDifferente As String
        ' tipoConfrontoIndirizzo and includiConfrontoCivico go only to this comparison. They
        ' change the "Indirizzo differente" flag but not the two address texts printed in the
        ' property row.
        indirizzoDifferente = Elaborazione1ImmobiliIndirizzoDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister, tipoConfrontoIndirizzo, includiConfrontoCivico)

        Dim intestatarioDifferente As String
        ' The comparison receives the whole owner tables, not just the first Tarsu owner whose
        ' codes are printed in the property row.
        intestatarioDifferente = Elaborazione1ImmobiliIntestatarioDifferente(tblIntestatariDenunceTarsu, tblIntestatariDatiMetriciSister)

        Dim superficieDaDatiMetriciSister As String
        ' Must run before the two difference calls below, because its string result is their
        ' input. It is also printed in the property row right after the raw Sister Superficie.
        superficieDaDatiMetriciSister = Elaborazione1ImmobiliSupArt15D1201(tblImmobiliDatiMetriciSister)

        differenza80Percento = Elaborazione1ImmobiliDifferenzaSupPerc(tblImmobiliDenunceTarsu, superficieDaDatiMetriciSister)

        ' Computed after the percentage but printed before it, because the header puts the
        ' "Differenza in mq" column ahead of the "Differenza in %" column.
        differenza80PercentoInMq = Elaborazione1ImmobiliDifferenzaSupMq(tblImmobiliDenunceTarsu, superficieDaDatiMetriciSister)

        'verifica ICI abitazione principale
        Dim abitazionePrincipale As String
        ' Drawn from the same ICI table whose objects are listed in the ICI section at the end of
        ' the block.
        abitazionePrincipale = Elaborazione1ICIAbitazionePrincipale(tblOggettiICI)

        'determino se persona fisica o giuridica
        Dim cf As String = String.Empty
        ' cf and piva stay empty when there is no Tarsu owner, which leaves the first two data
        ' columns of the property row blank.
        Dim piva As String = String.Empty
        ' Rows is read directly, so tblIntestatariDenunceTarsu must not be Nothing. Only row 0
        ' supplies the codes here; every owner is listed later in DTSOGG.
        If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
            cf = tblIntestatariDenunceTarsu.Rows(0).Item("CodiceFiscale").ToString()
            piva = tblIntestatariDenunceTarsu.Rows(0).Item("PartitaIVA").ToString()
        End If
        Dim tipoPersona As String = If(cf.Trim.Length = 11 Or piva.Trim.Length = 11, "Persona Giuridica", "Persona Fisica")

        'intestazione
        Dim line As String
        ' Each title in this header matches, in order, one field of the property data row built
        ' next. The block ends with "Docfa;", which the S/N flag fills. T marks a title line, D a
        ' data line, and the third field tags the section.
        line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";T;DTIMMSOG;Cod.Fiscale                         ;P.IVA                                 ;Sezione DM                                                                             ;Sezione                                                                                     ;Foglio                                                                                     ;Numero                                                                                            ;Subalterno                                                                                     ;DT Superfice dich.                                                                              ;DM Superfice                                                                               ;SupArt14Dl201/11 80%" & ChrW(&HA0) & "                             ;Differenza in mq sull' 80%                        ;Differenza in % sull'80%                            ;DT Cat.                                                                                             ;DM Cat.                                                                                   ;Cat.Diversa                                          ;DT Indirizzo                                                                                                                                                 ;DM Indirizzo                                                                                        ;Intestatario differente                                 ;Indirizzo differente                                 ;Abitazione principale                                    ;Docfa;"
        sw.WriteLine(line)

        'stampa del dato dello/gli intestatario/i
        line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";D;DTIMMSOG;" & _
                                                FormattaValoreCsv(cf) & ";" & _
                                                FormattaValoreCsv(piva) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0).Item("SezUrb").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SezioneCatastale").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("FoglioCatastale").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("NumeroMappaleCatastale").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SubalternoCatastale").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("SuperficieDichiarata").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0).Item("Superficie").ToString()) & ";" & _
                                                FormattaValoreCsv(superficieDaDatiMetriciSister) & ";" & _
                                                FormattaValoreCsv(differenza80PercentoInMq) & ";" & _
                                                FormattaValoreCsv(differenza80Percento) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("CodiceCategoriaCatastale").ToString()) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0).Item("Categoria").ToString()) & ";" & _
                                                FormattaValoreCsv(categoriaDifferente) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0).Item("DescrizioneVia").ToString & " " & tblImmobiliDenunceTarsu.Rows(0).Item("NumeroCivico").ToString) & ";" & _
                                                FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0).Item("IndirizzoFabbricato").ToString) & ";" & _
                                                FormattaValoreCsv(intestatarioDifferente) & ";" & _
                                                FormattaValoreCsv(indirizzoDifferente) & ";" & _
                                                FormattaValoreCsv(abitazionePrincipale) & ";"

        ' The property row reads row 0 of both property tables with no count check, so each must
        ' hold at least one row. This last field is S only when tblDocfa exists and has rows; that
        ' same test decides below whether the DOC section is printed.
        line = line & IIf(tblDocfa IsNot Nothing AndAlso tblDocfa.Rows.Count > 0, "S", "N") & ";"
        ' The trailing ";" after the flag mirrors the final "Docfa;" of the header, so both lines
        ' have the same field count.
        sw.WriteLine(line)

        'intestazione (file con intestatari Tarsu, intestatari Sister, dati Docfa, ICI
        line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";T;DTSOGG;Cod.Contribuente;PartitaIVA;CodiceFiscale;Cognome;Nome;RagioneSociale;Via;Civico"
        ' This title is written even when there are no Tarsu owners, in which case the section
        ' holds only this line.
        sw.WriteLine(line)

        'intestatari tarsu
        For i As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
            ' One D line per Tarsu owner, in table order. The first owner, already summarised in
            ' the property row, is repeated here with full details.
            line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";D;DTSOGG;" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("CodiceContribuente").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("PartitaIVA").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("CodiceFiscale").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("Cognome").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("Nome").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("RagioneSociale").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("DescrizioneVia").ToString()) & ";" & _
                                                    FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(i).Item("NumeroCivico").ToString())
            sw.WriteLine(line)
        Next

        'intestatari Sister
        If tblIntestatariDatiMetriciSister IsNot Nothing AndAlso tblIntestatariDatiMetriciSister.Rows.Count > 0 Then
            ' The two empty fields after DMSOGG push the Sister tax code into the third data
            ' column. That is where CodiceFiscale sits in DTSOGG:
            ' DTSOGG;Cod.Contribuente;PartitaIVA;CodiceFiscale lines up with
            ' DMSOGG;;;Cod.Fiscale/P.IVA.
            line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & "    ;T;DMSOGG;;;Cod.Fiscale/P.IVA                                                                     ;Cognome/Denominazione                                                                            ;Nome                                                                                    ;Sesso                                                                                    ;DataNascita                                                                                    ;Comune                                                                                    ;Provincia                                                                                    ;"
            sw.WriteLine(line)

            For i As Integer = 0 To tblIntestatariDatiMetriciSister.Rows.Count - 1
                ' Each value goes through ToString before formatting. So if DataNascita holds a
                ' date, its text follows the current culture rather than a fixed pattern.
                line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";D;DMSOGG;;;" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("CF").ToString()) & ";" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("Denominazione").ToString()) & ";" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("Nome").ToString()) & ";" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("Sesso").ToString()) & ";" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("DataNascita").ToString()) & ";" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("comune").ToString()) & ";" & _
                                                        FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(i).Item("provincia").ToString()) & ";"
                ' Sister owner lines end with a trailing ";", matching the trailing ";" of their
                ' title line.
                sw.WriteLine(line)
            Next
        End If

        'dati Docfa
        If tblDocfa IsNot Nothing AndAlso tblDocfa.Rows.Count > 0 Then
            ' The Docfa title is printed once, and only when the S flag above was set, so the flag
            ' and the section always agree.
            line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";T;DOC    ;Periodo Riferimento                                                            ;Prot.DOCFA                                                                   ;Cod.Fiscale/P.IVA                                                 ;Denominazione                                                             ;Indirizzo                                                                     ;Tipo Variazione                                                       ;Categoria                                                                      ;Superfice"
            sw.WriteLine(line)

            For i As Integer = 0 To tblDocfa.Rows.Count - 1
                ' The Indirizzo column is filled from IndirizzoIncrocio and the Superficie column
                ' from SuperficieCatastale, in the same order as the title line.
                line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";D;DOC;" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("PeriodoRiferimento").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("ProtocolloDOCFA").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("CFPIVA").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("Denominazione").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("IndirizzoIncrocio").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("DescrizioneVariazione").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("Categoria").ToString) & ";" & _
                                                        FormattaValoreCsv(tblDocfa.Rows(i).Item("SuperficieCatastale").ToString) & ";"
                sw.WriteLine(line)
            Next
        End If

        'dati ICI
        If tblOggettiICI IsNot Nothing AndAlso tblOggettiICI.Rows.Count > 0 Then
            ' The ICI title is written once, before the loop, and only when there is at least one
            ' ICI object to describe.
            line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";T;ICI     ;AnnoDich.                                                                      ;Num.Dich.                                                                         ;CodiceFiscale                                                               ;PartitaIVA                                                               ;Cognome                                                              ;Nome                                                                ;RagioneSociale                                                               ;CodiceOggetto                                                               ;Abit.Princ.                                                                        ;Sezione                                                                        ;Foglio                                                                        ;Numero                                                                ;Subalterno                                                               ;Indirizzo                                                                      ;Civico;"
            sw.WriteLine(line)

            ' ds is replaced on every pass with the detail table for the current object, so
            ' nothing carries over between objects.
            Dim ds As System.Data.DataTable
            For i As Integer = 0 To tblOggettiICI.Rows.Count - 1
                ' Each ICI object costs one detail lookup, keyed by year, declaration number and
                ' object code, all passed as strings. The summary row in tblOggettiICI supplies
                ' only these keys; every printed value comes from the detail result.
                ds = Elaborazione1OggettiICIDettaglio(tblOggettiICI.Rows(i).Item("AnnoDichiarazione").ToString, _
                                                            tblOggettiICI.Rows(i).Item("NumeroDichiarazione").ToString, _
                                                            tblOggettiICI.Rows(i).Item("CodiceOggetto").ToString)
                ' Only row 0 of the detail table is printed, so each lookup must return at least
                ' one row, and any further rows are ignored. The Mappale value lands under the
                ' "Numero" title.
                line = FormattaValoreCsv(Elaborazione1NumeroVerificheReport4) & ";D;ICI;" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("AnnoDichiarazione").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("NumeroDichiarazione").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("CodiceFiscale").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("PartitaIVA").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("Cognome").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("Nome").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("RagioneSociale").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("CodiceOggetto").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("AbitazionePrincipale").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("SezioneCatastale").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("FoglioCatastale").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("Mappale").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("Subalterno").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("DenominazioneVia").ToString) & ";" & _
                                                        FormattaValoreCsv(ds.Rows(0).Item("NumeroCivico").ToString) & ";"

                ' sw is never flushed or closed here, so the caller keeps ownership of the writer
                ' and decides when the output is complete.
                sw.WriteLine(line)

            Next

        End If

    End Sub

End Class
