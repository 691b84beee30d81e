' Writes one verification block of a semicolon-separated report for a single property to the given
' StreamWriter, comparing the TARSU declaration data with the Sister metric data. It first
' computes the comparison outcomes (category, address, holder, surface figures, main-dwelling
' flag) through the class's Elaborazione1 helpers, and then emits sections in a fixed order: the
' property row (DTIMMSOG), TARSU holders (DTSOGG), Sister holders (DMSOGG), DOCFA records (DOC)
' and ICI objects (ICI). Each section is a title row marked "T" followed by data rows marked "D".
' Every row starts with Elaborazione1NumeroVerificheReport3, so all rows of one verification share
' the same leading key.
Imports System.IO
Imports Comuni.CustomDataGridView
Imports Ini

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

#Region "Procedure Pubbliche"

    ''' <summary>
    ''' Precondition: tblImmobiliDenunceTarsu and tblImmobiliDatiMetriciSister must each hold at
    ''' least one row, and tblIntestatariDenunceTarsu must not be Nothing, because their rows are
    ''' read with no count or null check. tblIntestatariDatiMetriciSister, tblDocfa and
    ''' tblOggettiICI may be Nothing or empty; in that case their sections are skipped.
    ''' </summary>
    Public Sub Elaborazione1StampaReport3(ByVal sw As StreamWriter, ByVal tblImmobiliDenunceTarsu As DataTable, ByVal tblIntestatariDenunceTarsu As DataTable,
                                          ByVal tblImmobiliDatiMetriciSister As DataTable, ByVal tblIntestatariDatiMetriciSister As DataTable,
                                          ByVal tblDocfa As DataTable, ByVal tblOggettiICI As DataTable,
                                          ByVal tipoConfrontoIndirizzo As Integer, ByVal includiConfrontoCivico As Boolean)

      ' All comparison results are kept as strings, so they can be concatenated straight into the
      ' CSV row below without any further conversion.
      Dim categoriaDifferente As String = Me.Elaborazione1ImmobiliCategoriaDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister)
      Dim differenzaDifferenzaSupMq As String
      Dim differenzaDifferenzaSupPerc As String
      Dim abitazionePrincipale As String

      ' tipoConfrontoIndirizzo and includiConfrontoCivico are only passed through to the address
      ' comparison helper; this method does not interpret them.
      Dim indirizzoDifferente As String = Me.Elaborazione1ImmobiliIndirizzoDifferente(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister,
                                                                                      tipoConfrontoIndirizzo, includiConfrontoCivico)
      Dim intestatarioDifferente As String = Me.Elaborazione1ImmobiliIntestatarioDifferente(tblIntestatariDenunceTarsu, tblIntestatariDatiMetriciSister)
      ' The surface figure is computed from the Sister metric data alone and must exist before the
      ' next two calls, which compare the TARSU declared surface against this value rather than
      ' against the raw Sister surface.
      Dim supArt14Dl201 As String = Me.Elaborazione1ImmobiliSupArt15D1201(tblImmobiliDatiMetriciSister)
      differenzaDifferenzaSupPerc = Me.Elaborazione1ImmobiliDifferenzaSupPerc(tblImmobiliDenunceTarsu, supArt14Dl201)
      differenzaDifferenzaSupMq = Me.Elaborazione1ImmobiliDifferenzaSupMq(tblImmobiliDenunceTarsu, supArt14Dl201)
      ' The main-dwelling result depends only on the ICI objects table, so it does not depend on
      ' the values computed above.
      abitazionePrincipale = Me.Elaborazione1ICIAbitazionePrincipale(tblOggettiICI)

      ' Start from empty strings so that a property with no TARSU holders still produces the
      ' DTIMMSOG row, with empty fiscal code and VAT fields.
      Dim codiceFiscale As String = String.Empty
      Dim partiaIVA As String = String.Empty
      ' Only the first TARSU holder supplies the fiscal code and VAT number shown on the property
      ' row; the full list of holders is written later in the DTSOGG section.
      If tblIntestatariDenunceTarsu.Rows.Count > 0 Then
         codiceFiscale = tblIntestatariDenunceTarsu.Rows(0)("CodiceFiscale").ToString
         partiaIVA = tblIntestatariDenunceTarsu.Rows(0)("PartitaIVA").ToString
      End If

      Dim riga As String

      ' A trimmed length of 11 in either field classifies the subject as "Persona Giuridica". For
      ' example, a 16-character fiscal code with an empty VAT number gives "Persona Fisica", while
      ' an empty fiscal code with an 11-digit VAT number gives "Persona Giuridica".
      Dim tipoSoggetto As String = If(codiceFiscale.Trim.Length = 11 Or partiaIVA.Trim.Length = 11, "Persona Giuridica", "Persona Fisica")

      ' Title row of the property section. The trailing spaces in the labels are part of the
      ' literal text. The last label, "Docfa", lines up with the S/N flag that is appended to the
      ' data row after it is built.
      riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "T" & ";" & "DTIMMSOG" &
             ";" & "Cod.Fiscale                         " &
             ";" & "P.IVA                                 " &
             ";" & "Sezione DM                                                                             " &
             ";" & "Sezione                                                                                     " &
             ";" & "Foglio                                                                                     " &
             ";" & "Numero                                                                                            " &
             ";" & "Subalterno                                                                                     " &
             ";" & "DT Superfice dich.                                                                              " &
             ";" & "DM Superfice                                                                               " &
             ";" & "SupArt14Dl201/11 80%                              " &
             ";" & "Differenza in mq sull' 80%                        " &
             ";" & "Differenza in % sull'80%                            " &
             ";" & "DT Cat.                                                                                             " &
             ";" & "DM Cat.                                                                                   " &
             ";" & "Cat.Diversa                                          " &
             ";" & "DT Indirizzo                                                                                                                                                 " &
             ";" & "DM Indirizzo                                                                                        " &
             ";" & "Intestatario differente                                 " &
             ";" & "Indirizzo differente                                 " &
             ";" & "Abitazione principale                                    " &
             ";" & "Docfa" &
             ";"
      sw.WriteLine(riga)

      ' Data row of the property section. Values are taken from row 0 of both property tables, so
      ' any further rows in either table are not reported here.
      riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "D" & ";" & "DTIMMSOG" &
             ";" & FormattaValoreCsv(codiceFiscale) &
             ";" & FormattaValoreCsv(partiaIVA) &
             ";" & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("SezUrb").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SezioneCatastale").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("FoglioCatastale").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("NumeroMappaleCatastale").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SubalternoCatastale").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("SuperficieDichiarata").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString) &
             ";" & FormattaValoreCsv(supArt14Dl201) &
             ";" & FormattaValoreCsv(differenzaDifferenzaSupMq) &
             ";" & FormattaValoreCsv(differenzaDifferenzaSupPerc) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("CodiceCategoriaCatastale").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("Categoria").ToString) &
             ";" & FormattaValoreCsv(categoriaDifferente) &
             ";" & FormattaValoreCsv(tblImmobiliDenunceTarsu.Rows(0)("DescrizioneVia").ToString & " " &
                                     tblImmobiliDenunceTarsu.Rows(0)("NumeroCivico").ToString) &
             ";" & FormattaValoreCsv(tblImmobiliDatiMetriciSister.Rows(0)("IndirizzoFabbricato").ToString) &
             ";" & FormattaValoreCsv(intestatarioDifferente) &
             ";" & FormattaValoreCsv(indirizzoDifferente) &
             ";" & FormattaValoreCsv(abitazionePrincipale) &
             ";"

      ' The DOCFA flag covers both a missing and an empty table. Either case gives 0 and so "N";
      ' one or more DOCFA rows give "S".
      Dim docfa As Integer
      If Not tblDocfa Is Nothing AndAlso tblDocfa.Rows.Count > 0 Then
         docfa = 1
      Else
         docfa = 0
      End If
      ' The data row already ends with a separator, so appending the flag and a final ";" gives a
      ' column count that matches the title row, which ends with "Docfa;".
      riga = riga & IIf(docfa <> 0, "S", "N") & ";"

      sw.WriteLine(riga)

      ' Title row of the TARSU holders section. It is written even when the table has no rows, so
      ' the section may show a title with no data.
      riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "T" & ";" & "DTSOGG" &
             ";" & "Cod.Contribuente" &
             ";" & "PartitaIVA" &
             ";" & "CodiceFiscale" &
             ";" & "Cognome" &
             ";" & "Nome" &
             ";" & "RagioneSociale" &
             ";" & "Via" &
             ";" & "Civico"
      sw.WriteLine(riga)


      ' One data row is written per TARSU holder, in table order. A table with zero rows skips the
      ' loop.
      For indice As Integer = 0 To tblIntestatariDenunceTarsu.Rows.Count - 1
         riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "D" & ";" & "DTSOGG" &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("CodiceContribuente").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("PartitaIVA").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("CodiceFiscale").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("Cognome").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("Nome").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("RagioneSociale").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("DescrizioneVia").ToString) &
                ";" & FormattaValoreCsv(tblIntestatariDenunceTarsu.Rows(indice)("NumeroCivico").ToString)
         sw.WriteLine(riga)
      Next

      ' The Sister holders section, title row included, is written only when the table exists and
      ' has rows, unlike the TARSU holders section above.
      If Not tblIntestatariDatiMetriciSister Is Nothing AndAlso
         tblIntestatariDatiMetriciSister.Rows.Count > 0 Then
         ' The doubled separator after DMSOGG leaves two empty columns before the fiscal code. The
         ' data rows below use the same layout, so their columns line up with the title.
         riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & "    ;" & "T" & ";" & "DMSOGG" &
                ";" & ";" &
                ";" & "Cod.Fiscale/P.IVA                                                                     " &
                ";" & "Cognome/Denominazione                                                                            " &
                ";" & "Nome                                                                                    " &
                ";" & "Sesso                                                                                    " &
                ";" & "DataNascita                                                                                    " &
                ";" & "Comune                                                                                    " &
                ";" & "Provincia                                                                                    " &
                ";"
         sw.WriteLine(riga)

         For indice As Integer = 0 To tblIntestatariDatiMetriciSister.Rows.Count - 1
            riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "D" & ";" & "DMSOGG" &
                   ";" & ";" &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("CF").ToString) &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("Denominazione").ToString) &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("Nome").ToString) &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("Sesso").ToString) &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("DataNascita").ToString) &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("comune").ToString) &
                   ";" & FormattaValoreCsv(tblIntestatariDatiMetriciSister.Rows(indice)("provincia").ToString) &
                   ";"
            sw.WriteLine(riga)
         Next
      End If

      ' DOCFA section: it reuses the same null and empty check as the S/N flag, so it appears
      ' exactly when the property row shows "S".
      If Not tblDocfa Is Nothing AndAlso
         tblDocfa.Rows.Count > 0 Then
         riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "T" & ";" & "DOC    " &
                ";" & "Periodo Riferimento                                                            " &
                ";" & "Prot.DOCFA                                                                   " &
                ";" & "Cod.Fiscale/P.IVA                                                 " &
                ";" & "Denominazione                                                             " &
                ";" & "Indirizzo                                                                     " &
                ";" & "Tipo Variazione                                                       " &
                ";" & "Categoria                                                                      " &
                ";" & "Superfice"
         sw.WriteLine(riga)

         ' Each DOCFA row is written in table order. The address comes from the IndirizzoIncrocio
         ' column, and the surface from SuperficieCatastale.
         For indice As Integer = 0 To tblDocfa.Rows.Count - 1
            riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "D" & ";" & "DOC" &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("PeriodoRiferimento").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("ProtocolloDOCFA").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("CFPIVA").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("Denominazione").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("IndirizzoIncrocio").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("DescrizioneVariazione").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("Categoria").ToString) &
                   ";" & FormattaValoreCsv(tblDocfa.Rows(indice)("SuperficieCatastale").ToString) &
                   ";"
            sw.WriteLine(riga)
         Next
      End If

      ' ICI section: it is written only when ICI objects exist. Each object's detail is fetched on
      ' its own, inside the loop.
      If Not tblOggettiICI Is Nothing AndAlso
         tblOggettiICI.Rows.Count > 0 Then
         riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "T" & ";" & "ICI     " &
                ";" & "AnnoDich.                                                                      " &
                ";" & "Num.Dich.                                                                         " &
                ";" & "CodiceFiscale                                                               " &
                ";" & "PartitaIVA                                                               " &
                ";" & "Cognome                                                              " &
                ";" & "Nome                                                                " &
                ";" & "RagioneSociale                                                               " &
                ";" & "CodiceOggetto                                                               " &
                ";" & "Abit.Princ.                                                                        " &
                ";" & "Sezione                                                                        " &
                ";" & "Foglio                                                                        " &
                ";" & "Numero                                                                " &
                ";" & "Subalterno                                                               " &
                ";" & "Indirizzo                                                                      " &
                ";" & "Civico" &
                ";"
         sw.WriteLine(riga)

         ' This variable is reassigned on every iteration with the detail table for the current
         ' ICI object, keyed by declaration year, declaration number and object code.
         Dim tableICIIntestatari As DataTable

         For indice As Integer = 0 To tblOggettiICI.Rows.Count - 1
            ' The three keys are passed as strings taken from the current object row. The detail
            ' lookup must return at least one row for every object, because only Rows(0) is read
            ' below and any extra rows are ignored.
            tableICIIntestatari = Elaborazione1OggettiICIDettaglio(tblOggettiICI.Rows(indice)("AnnoDichiarazione").ToString,
                                                                   tblOggettiICI.Rows(indice)("NumeroDichiarazione").ToString,
                                                                   tblOggettiICI.Rows(indice)("CodiceOggetto").ToString)
            ' Every field on this row, the keys included, comes from the detail table rather than
            ' from tblOggettiICI. This is why the row also carries holder names and cadastral data
            ' that the object row does not supply here.
            riga = FormattaValoreCsv(Me.Elaborazione1NumeroVerificheReport3) & ";" & "D" & ";" & "ICI" &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("AnnoDichiarazione").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("NumeroDichiarazione").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("CodiceFiscale").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("PartitaIVA").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("Cognome").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("Nome").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("RagioneSociale").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("CodiceOggetto").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("AbitazionePrincipale").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("SezioneCatastale").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("FoglioCatastale").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("Mappale").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("Subalterno").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("DenominazioneVia").ToString) &
                   ";" & FormattaValoreCsv(tableICIIntestatari.Rows(0)("NumeroCivico").ToString) &
                   ";"
            sw.WriteLine(riga)
         Next
      End If

   End Sub

#End Region

End Class
