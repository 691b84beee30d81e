Imports Orm.Data
Imports System.Data.Common

Public Class Stradario

    ''' <summary>
    ''' Progress counters for the two long loops, reset and advanced by
    ''' DatiMetriciVerificaSomiglianze and DatiMetriciStradarioFinalizza and passed to their
    ''' progress events.
    ''' </summary>
    Private mDatiMetriciVerificaSomiglianzeElementoCorrente As Integer
    Private mDatiMetriciVerificaSomiglianzeNumeroElementi As Integer
    Private mDatiMetriciFinalizzazioneStradarioElementoCorrente As Integer
    Private mDatiMetriciFinalizzazioneStradarioNumeroElementi As Integer

    ''' <summary>
    ''' Both progress delegates receive the 1-based index of the row just processed and the total
    ''' row count, so corrente equals numEle on the last call.
    ''' </summary>
    Public Delegate Sub DatiMetriciFinalizzazioneStradario_Progresso_Delego(ByVal corrente As Integer, ByVal numEle As Integer)
    Public Delegate Sub DatiMetriciVerificaSomiglianze_Progresso_Delego(ByVal corrente As Integer, ByVal numEle As Integer)

#Region "Stradario - Dati Metrici: Utilities (inizializza identificativi, genera stradario)"

    ''' <summary>
    ''' Fills the Sugg_ columns of each STRD_StradarioDatiMetrici row with a section/sheet/number
    ''' triple found among the addresses that share its Specifica and Denominazione.
    ''' </summary>
    Public Sub DatiMetriciInizializzaIdentificativi()

        Dim strsql As String = Nothing
        Dim dt As DataTable = Nothing
        Dim dt1 As DataTable

        strsql = " SELECT * FROM STRD_StradarioDatiMetrici"
        DBTarsu.ExecQry(strsql, dt)

        For i As Integer = 0 To dt.Rows.Count - 1
            dt1 = Nothing

            ' DISTINCT makes each row of dt1 a different triple, so its row count is the number of
            ' distinct triples written to Sugg_Occorrenze; with no ORDER BY, which triple lands in
            ' row 0 is up to the database.
            strsql = "  SELECT DISTINCT oicfid.SezUrb AS SezioneUrbana,oicfid.Foglio,oicfid.Numero"
            strsql = strsql & " FROM   Indirizzo oicfin "
            strsql = strsql & "            INNER JOIN  Identificativo oicfid  ON oicfin.IDImport = oicfid.IDImport  "
            strsql = strsql & "                                   AND oicfin.Uiu_Id = oicfid.Uiu_Id "
            strsql = strsql & " WHERE  oicfin.Toponimo=" & DBTarsu.fStr(dt.Rows(i).Item("Specifica").ToString) & " AND oicfin.Denom=" & DBTarsu.fStr(dt.Rows(i).Item("Denominazione").ToString)
            DBTarsu.ExecQry(strsql, dt1)

            ' Streets with no matching address are skipped, so their Sugg_ columns keep whatever
            ' they held before.
            If dt1.Rows.Count > 0 Then

                strsql = " UPDATE STRD_StradarioDatiMetrici SET"
                strsql = strsql & "  Sugg_Sez=" & DBTarsu.fStr(RimuoviZeroIniziale(dt1.Rows(0).Item("SezioneUrbana").ToString, -1))
                strsql = strsql & " ,Sugg_Fog=" & DBTarsu.fStr(RimuoviZeroIniziale(dt1.Rows(0).Item("Foglio").ToString, -1))
                strsql = strsql & " ,Sugg_Num=" & DBTarsu.fStr(RimuoviZeroIniziale(dt1.Rows(0).Item("Numero").ToString, -1))
                strsql = strsql & " ,Sugg_Occorrenze=" & DBTarsu.fNum(dt1.Rows.Count.ToString)
                strsql = strsql & "  WHERE IDStrada=" & DBTarsu.fNum(dt.Rows(i).Item("IDStrada").ToString)
                DBTarsu.ExecQry(strsql)
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Rebuilds the street table from scratch: every existing row, with its mappings, similarity
    ''' counts, flags and codes, is deleted first, then one row is inserted per distinct
    ''' Toponimo/Denom pair of Indirizzo.
    ''' </summary>
    Public Sub DatiMetriciGeneraStradario()

        Try

            Dim strsql As String

            strsql = " DELETE FROM STRD_StradarioDatiMetrici "
            DBTarsu.ExecQry(strsql)

            strsql = "  INSERT INTO STRD_StradarioDatiMetrici(IDStrada,Specifica,Denominazione,fIDStradaUnione) "
            ' IDStrada is built from Uiu_Id as '1', the part before the first '-', '0', then the
            ' part after it: '12-345' gives '1120345'; MAX picks one per group. The same
            ' expression fills fIDStradaUnione, so each new street starts mapped to itself, which
            ' the self-joins in the search methods rely on.
            strsql = strsql & "    SELECT MAX('1' & MID(Uiu_Id,1,Instr(Uiu_Id,'-')-1) & '0' &  RIGHT(Uiu_Id,LEN(Uiu_id)- Instr(Uiu_Id,'-'))), Toponimo,Denom,MAX('1' & MID(Uiu_Id,1,Instr(Uiu_Id,'-')-1) & '0' &  RIGHT(Uiu_Id,LEN(Uiu_id)- Instr(Uiu_Id,'-'))) "
            strsql = strsql & "    FROM Indirizzo "
            strsql = strsql & "    GROUP BY Toponimo,Denom"
            DBTarsu.ExecQry(strsql)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes NumeroSomiglianze for each street listed by an unfiltered
    ''' DatiMetriciCercaStradario, raising the progress event after each update;
    ''' SomiglianzeAzzerateUtente is not touched, so a street cleared by
    ''' DatiMetriciEliminaSomiglianzeStrada gets a fresh count here but keeps its flag.
    ''' </summary>
    Public Sub DatiMetriciVerificaSomiglianze()

        Dim strSql As String

        ' The search function has no declared return type, hence the CType; empty filters and
        ' False flags leave no condition beyond the self-join.
        Dim dt As DataTable = CType(DatiMetriciCercaStradario("", "", False, False, "", False, "", "", "", "", False), DataTable)

        DatiMetriciVerificaSomiglianzeElementoCorrente = 0
        ' Counters go through the public properties, so a handler can read the same values between
        ' events.
        DatiMetriciVerificaSomiglianzeNumeroElementi = dt.Rows.Count
        For i As Integer = 0 To dt.Rows.Count - 1
            Dim denominazioneDaVerificare, idStradaDaVerificare As String

            DatiMetriciVerificaSomiglianzeElementoCorrente += 1

            idStradaDaVerificare = dt.Rows(i).Item("IDStrada").ToString
            denominazioneDaVerificare = dt.Rows(i).Item("Denominazione").ToString

            ' The stored value is the number of rows DatiMetriciCercaSomiglianze returns for this
            ' street, a count that excludes the street itself.
            strSql = " UPDATE STRD_StradarioDatiMetrici SET NumeroSomiglianze=" & DBTarsu.fNum(DatiMetriciCercaSomiglianze(idStradaDaVerificare, denominazioneDaVerificare, "", False).Rows.Count.ToString) & " WHERE IDStrada=" & DBTarsu.fNum(dt.Rows(i).Item("IDStrada").ToString)
            DBTarsu.ExecQry(strSql)
            RaiseEvent DatiMetriciVerificaSomiglianze_Progresso(DatiMetriciVerificaSomiglianzeElementoCorrente, DatiMetriciVerificaSomiglianzeNumeroElementi)

        Next i

    End Sub

    Public Property DatiMetriciVerificaSomiglianzeElementoCorrente As Integer
        Get
            Return mDatiMetriciVerificaSomiglianzeElementoCorrente
        End Get
        Set(ByVal value As Integer)
            mDatiMetriciVerificaSomiglianzeElementoCorrente = value
        End Set
    End Property

    Public Property DatiMetriciVerificaSomiglianzeNumeroElementi As Integer
        Get
            Return mDatiMetriciVerificaSomiglianzeNumeroElementi
        End Get
        Set(ByVal value As Integer)
            mDatiMetriciVerificaSomiglianzeNumeroElementi = value
        End Set
    End Property

    ''' <summary>
    ''' Raised inside the loop after each street; handlers run synchronously, so a slow handler
    ''' slows the whole recomputation.
    ''' </summary>
    Public Event DatiMetriciVerificaSomiglianze_Progresso As DatiMetriciVerificaSomiglianze_Progresso_Delego

    ''' <summary>
    ''' Merges IDStradaMappare into IDStradaUtilizzare by pointing its fIDStradaUnione there.
    ''' </summary>
    Public Sub DatiMetriciMappaStrade(ByVal IDStradaMappare As String, ByVal IDStradaUtilizzare As String)

        Dim strsql As String

        strsql = "  UPDATE STRD_StradarioDatiMetrici SET fIDStradaUnione=" & DBTarsu.fNum(IDStradaUtilizzare)
        strsql = strsql & " WHERE IDStrada=" & DBTarsu.fNum(IDStradaMappare)
        DBTarsu.ExecQry(strsql)

        ' Streets previously merged into IDStradaMappare are re-pointed too, keeping chains one
        ' step long: if C was mapped to B and B is now mapped to A, C ends up mapped to A as well.
        strsql = "  UPDATE STRD_StradarioDatiMetrici SET fIDStradaUnione=" & DBTarsu.fNum(IDStradaUtilizzare)
        strsql = strsql & " WHERE fIDStradaUnione=" & DBTarsu.fNum(IDStradaMappare)
        DBTarsu.ExecQry(strsql)

    End Sub

    ''' <summary>
    ''' Turns a comma-separated ID list into a digits-only list for an SQL IN clause: entries are
    ''' trimmed and kept only if they parse as a whole number with optional sign, then re-formatted,
    ''' so ' 007, abc,-3' becomes '7,-3' and '1.5' is dropped.
    ''' </summary>
    Private Shared Function ListaIDSicura(ByVal lista As String) As String

        Dim valori As New List(Of String)

        For Each parte As String In lista.Split(","c)
            Dim valore As String = parte.Trim
            Dim numero As Decimal
            If valore <> "" AndAlso Decimal.TryParse(valore, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, numero) Then
                valori.Add(numero.ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        Next

        ' With no valid entry the result is NULL, and IN (NULL) matches no row, so the query stays
        ' well-formed.
        If valori.Count = 0 Then Return "NULL"
        Return String.Join(",", valori)

    End Function

    ''' <summary>
    ''' Lists the streets that are merge targets, with optional filters; IDs in filtroIncludiID form
    ''' a first block with Priorita 1, unaffected by the other filters, and the filtered streets
    ''' follow with Priorita 2.
    ''' </summary>
    Public Function DatiMetriciCercaStradario(ByVal filtroSpecifica As String, ByVal filtroDenominazione As String, ByVal filtroStradeConSomiglianze As Boolean, ByVal filtroStradeConMappature As Boolean, ByVal filtroIncludiID As String, ByVal mostraSuggerimentiIdentificativo As Boolean, ByVal filtroSezione As String, ByVal filtroFoglio As String, ByVal filtroNumero As String, ByVal filtroCodStradaEnte As String, ByVal filtroConCodStradaEnte As Boolean)

        Dim strsql As String = ""
        Dim dt As DataTable = Nothing

        If filtroIncludiID.Trim <> "" Then
            strsql = strsql & " SELECT DISTINCT 1 AS Priorita,stp.IDStrada,stp.Specifica,stp.Denominazione,stp.NumeroSomiglianze,stp.SomiglianzeAzzerateUtente,stp.StradaPredefinita" & IIf(mostraSuggerimentiIdentificativo, ",stp.Sugg_Sez,stp.Sugg_Fog,stp.Sugg_Num,stp.Sugg_Occorrenze ", "") & ",stp.CodStradaEnte"
            strsql = strsql & " FROM STRD_StradarioDatiMetrici stp "
            ' The self-join on fIDStradaUnione keeps only streets that at least one row points to,
            ' such as themselves, so a street merged into another drops out of the list; DISTINCT
            ' removes the duplicates the join produces.
            strsql = strsql & "    INNER JOIN STRD_StradarioDatiMetrici sti ON stp.IDStrada=sti.fIDStradaUnione "
            strsql = strsql & " WHERE stp.IDStrada IN (" & ListaIDSicura(filtroIncludiID) & ")"
            strsql = strsql & " UNION "
        End If

        strsql = strsql & "  SELECT DISTINCT 2 AS Priorita,stp.IDStrada,stp.Specifica,stp.Denominazione,stp.NumeroSomiglianze,stp.SomiglianzeAzzerateUtente,stp.StradaPredefinita" & IIf(mostraSuggerimentiIdentificativo, ",stp.Sugg_Sez,stp.Sugg_Fog,stp.Sugg_Num,stp.Sugg_Occorrenze ", "") & ",stp.CodStradaEnte"
        strsql = strsql & " FROM STRD_StradarioDatiMetrici stp "
        strsql = strsql & "    INNER JOIN STRD_StradarioDatiMetrici sti ON stp.IDStrada=sti.fIDStradaUnione "
        ' 1=1 lets each optional filter below be appended with a leading AND.
        strsql = strsql & " WHERE 1=1 "

        If filtroSpecifica.Trim <> "" Then
            strsql = strsql & " AND stp.Specifica LIKE " & DBTarsu.fStr("%" & filtroSpecifica & "%")
        End If

        If filtroDenominazione.Trim <> "" Then
            strsql = strsql & " AND stp.Denominazione LIKE " & DBTarsu.fStr("%" & filtroDenominazione & "%")
        End If

        If filtroStradeConSomiglianze = True Then
            strsql = strsql & " AND stp.NumeroSomiglianze>0"
        End If

        ' More than one row pointing here means the street has absorbed at least one other street
        ' besides itself.
        If filtroStradeConMappature = True Then
            strsql = strsql & " AND (SELECT COUNT(*) FROM STRD_StradarioDatiMetrici stmp WHERE stmp.fIDStradaUnione=stp.IDStrada)>1 "
        End If

        ' Without this exclusion an included ID could appear twice, because the two blocks differ
        ' in Priorita and UNION would not merge them.
        If filtroIncludiID.Trim <> "" Then
            strsql = strsql & " AND stp.IDStrada NOT IN (" & ListaIDSicura(filtroIncludiID) & ")"
        End If

        ' The Sugg_ filters apply even when mostraSuggerimentiIdentificativo is False; that flag
        ' only adds the columns to the output.
        If filtroSezione.Trim <> "" Then
            strsql = strsql & " AND stp.Sugg_Sez=" & DBTarsu.fStr(filtroSezione)
        End If

        If filtroFoglio.Trim <> "" Then
            strsql = strsql & " AND stp.Sugg_Fog=" & DBTarsu.fStr(filtroFoglio)
        End If

        If filtroNumero.Trim <> "" Then
            strsql = strsql & " AND stp.Sugg_Num=" & DBTarsu.fStr(filtroNumero)
        End If

        If filtroCodStradaEnte.Trim <> "" Then
            strsql = strsql & " AND stp.CodStradaEnte=" & DBTarsu.fStr(filtroCodStradaEnte)
        End If

        If filtroConCodStradaEnte = True Then
            strsql = strsql & " AND stp.CodStradaEnte IS NOT NULL AND  stp.CodStradaEnte<>'' "
        End If

        ' ORDER BY 1 sorts on Priorita, putting the included IDs first, then by Specifica and
        ' Denominazione.
        strsql = strsql & " ORDER BY 1,stp.Specifica,stp.Denominazione"
        DBTarsu.ExecQry(strsql, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Finds streets whose Denominazione shares a significant word with the given one, excluding
    ''' idstrada itself; filtroIncludiID and the Priorita blocks work as in
    ''' DatiMetriciCercaStradario.
    ''' </summary>
    Public Function DatiMetriciCercaSomiglianze(ByVal idstrada As String, ByVal denominazione As String, ByVal filtroIncludiID As String, ByVal mostraSuggerimentiIdentificativo As Boolean) As DataTable

        Dim arrayDenominazione As String()
        Dim NumeroMinimoLettere As Integer
        Dim parolechiave() As String
        Dim strsql As String
        Dim dt As DataTable = Nothing

        strsql = String.Empty
        NumeroMinimoLettere = 4
        parolechiave = New String() {"DELLA", "BARI", "PARAL", "PARALL", "PARALLE", "PARALLEL", "PARALLELA", "PROV", "PRIV", "STRAD", "STRADA", "TRAV", "TRAVERSA", "VIALE"}

        ' The name is split on spaces and punctuation; each part of at least NumeroMinimoLettere
        ' characters that is not in parolechiave, compared case-insensitively, adds an OR LIKE
        ' condition. For 'VIA DEI MILLE' only 'MILLE' qualifies, giving LIKE '%MILLE%'.
        arrayDenominazione = denominazione.Split(New Char() {"-"c, " "c, "."c, ";"c, ","c, "'"c, "`"c, "/"c, "\"c, "("c, ")"c})

        If filtroIncludiID.Trim <> "" Then
            strsql = strsql & " SELECT DISTINCT 1 AS Priorita,stp.IDStrada,stp.Specifica,stp.Denominazione,stp.NumeroSomiglianze,stp.SomiglianzeAzzerateUtente,stp.StradaPredefinita " & IIf(mostraSuggerimentiIdentificativo, ",stp.Sugg_Sez,stp.Sugg_Fog,stp.Sugg_Num,stp.Sugg_Occorrenze", "") & ",stp.CodStradaEnte"
            strsql = strsql & " FROM STRD_StradarioDatiMetrici stp "
            strsql = strsql & "    INNER JOIN STRD_StradarioDatiMetrici sti ON stp.IDStrada=sti.fIDStradaUnione "
            strsql = strsql & " WHERE stp.IDStrada IN (" & ListaIDSicura(filtroIncludiID) & ")"
            strsql = strsql & " UNION "
        End If

        strsql = strsql & " SELECT DISTINCT 2 AS Priorita,stp.IDStrada,stp.Specifica,stp.Denominazione,stp.NumeroSomiglianze,stp.SomiglianzeAzzerateUtente,stp.StradaPredefinita " & IIf(mostraSuggerimentiIdentificativo, ",stp.Sugg_Sez,stp.Sugg_Fog,stp.Sugg_Num,stp.Sugg_Occorrenze", "") & ",stp.CodStradaEnte"
        strsql = strsql & " FROM STRD_StradarioDatiMetrici stp "
        strsql = strsql & "    INNER JOIN STRD_StradarioDatiMetrici sti ON stp.IDStrada=sti.fIDStradaUnione "
        ' Starting from 1=0 means a name with no qualifying word yields no Priorita 2 rows at all;
        ' 'STRADA PROV BARI' is such a case, each of its words being in parolechiave.
        strsql = strsql & " WHERE (1=0 "

        For Each parola As String In arrayDenominazione
            If parola.Trim = "" Then Continue For
            If parola.Trim.Length >= NumeroMinimoLettere Then
                Dim valida As Boolean = False
                For Each pk As String In parolechiave
                    If parola.Trim.ToLower = pk.Trim.ToLower Then valida = True
                Next
                If valida = True Then Continue For

                strsql = strsql & " OR stp.Denominazione LIKE  " & DBTarsu.fStr("%" & parola & "%")
            End If
        Next

        ' The parenthesis closes the OR group so the AND conditions that follow apply to the whole
        ' group.
        strsql = strsql & "         )"
        strsql = strsql & " AND stp.IDStrada<>" & DBTarsu.fNum(idstrada)

        If Trim(filtroIncludiID) <> "" Then
            strsql = strsql & " AND stp.IDStrada NOT IN (" & ListaIDSicura(filtroIncludiID) & ")"
        End If

        'Non joino con Indirizzo per evitare di visualizzare anche le vie non connesse all'identificativo
        strsql = strsql & " ORDER BY 1,stp.Specifica,stp.Denominazione"
        DBTarsu.ExecQry(strsql, dt)

        Return dt

    End Function

    ''' <summary>
    ''' Zeroes the count and marks the street with SomiglianzeAzzerateUtente='S', so it drops out of
    ''' the filtroStradeConSomiglianze filter until DatiMetriciVerificaSomiglianze recomputes the
    ''' count.
    ''' </summary>
    Public Sub DatiMetriciEliminaSomiglianzeStrada(ByVal idStrada As String)

        Dim strsql As String

        strsql = "  UPDATE STRD_StradarioDatiMetrici "
        strsql = strsql & "    SET NumeroSomiglianze=0"
        strsql = strsql & "       ,SomiglianzeAzzerateUtente='S' "
        strsql = strsql & " WHERE IDStrada=" & DBTarsu.fNum(idStrada)
        DBTarsu.ExecQry(strsql)

    End Sub

    Public Sub DatiMetriciStradaPredefinitaCambia(ByVal idStrada As String)

        Dim strsql As String

        strsql = "  UPDATE STRD_StradarioDatiMetrici "
        ' The condition treats NULL like 'N', so a flag never set becomes 'S' on the first call
        ' and a second call turns it back to 'N'.
        strsql = strsql & "    SET StradaPredefinita=" & DBTarsu.IIf("StradaPredefinita IS NULL OR StradaPredefinita='N'", "'S'", "'N'")
        strsql = strsql & " WHERE IDStrada=" & DBTarsu.fNum(idStrada)
        DBTarsu.ExecQry(strsql)

    End Sub

    ''' <summary>
    ''' Returns the streets merged into idstrada; the street points to itself as well, and the
    ''' second condition leaves it out.
    ''' </summary>
    Public Function DatiMetriciCercaMappature(ByVal idstrada As String) As DataTable

        Dim strsql As String
        Dim dt As DataTable = Nothing

        strsql = "  SELECT DISTINCT IDStrada,Specifica,Denominazione,Sugg_Sez,Sugg_Fog,Sugg_Num "
        strsql = strsql & " FROM STRD_StradarioDatiMetrici  "
        strsql = strsql & " WHERE fIDStradaUnione=" & DBTarsu.fNum(idstrada)
        strsql = strsql & "         AND IDStrada<>" & DBTarsu.fNum(idstrada)
        strsql = strsql & " ORDER BY Specifica,Denominazione "
        DBTarsu.ExecQry(strsql, dt)

        Return dt

    End Function

    Public Sub DatiMetriciEliminaMappatura(ByVal idstrada As String)

        Dim strsql As String

        ' Detaches a street by pointing it back to itself, the initial state set by
        ' DatiMetriciGeneraStradario; streets that were mapped to it keep pointing to it.
        strsql = " UPDATE STRD_StradarioDatiMetrici SET fIDStradaUnione=IDStrada WHERE IDStrada=" & DBTarsu.fNum(idstrada)
        DBTarsu.ExecQry(strsql)

    End Sub

    Public Sub DatiMetriciAssociaCodiceStradaInterna(ByVal idstrada As String, ByVal codiceStrada As String)

        Dim strsql As String

        ' The code stored here is what the filtroCodStradaEnte and filtroConCodStradaEnte filters
        ' of DatiMetriciCercaStradario test.
        strsql = " UPDATE STRD_StradarioDatiMetrici SET CodStradaEnte=" & DBTarsu.fStr(codiceStrada) & " WHERE IDStrada=" & DBTarsu.fNum(idstrada)
        DBTarsu.ExecQry(strsql)

    End Sub

    ''' <summary>
    ''' Applies the merges to the addresses: each Indirizzo row whose Toponimo and Denom match a
    ''' street row gets that row's fIDStradaUnione as fIDStrada, so addresses of a merged street
    ''' point to the target street. The values are copied, so mappings changed afterwards need
    ''' another run.
    ''' </summary>
    Public Sub DatiMetriciStradarioFinalizza()

        Dim strsql As String = Nothing
        Dim dt As DataTable = Nothing

        strsql = " SELECT * FROM STRD_StradarioDatiMetrici"
        DBTarsu.ExecQry(strsql, dt)

        DatiMetriciFinalizzazioneStradarioElementoCorrente = 0
        DatiMetriciFinalizzazioneStradarioNumeroElementi = dt.Rows.Count

        For i As Integer = 0 To dt.Rows.Count - 1

            DatiMetriciFinalizzazioneStradarioElementoCorrente += 1

            strsql = "  UPDATE Indirizzo SET fIDStrada=" & DBTarsu.fNum(dt.Rows(i).Item("fIDStradaUnione").ToString)
            strsql = strsql & " WHERE Toponimo=" & DBTarsu.fStr(dt.Rows(i).Item("Specifica").ToString)
            strsql = strsql & "   AND Denom=" & DBTarsu.fStr(dt.Rows(i).Item("Denominazione").ToString)
            DBTarsu.ExecQry(strsql)

            ' Raised once per street row, after its UPDATE, with the same counters the properties
            ' expose.
            RaiseEvent DatiMetriciFinalizzazioneStradario_Progresso(DatiMetriciFinalizzazioneStradarioElementoCorrente, DatiMetriciFinalizzazioneStradarioNumeroElementi)

        Next

    End Sub

    Public Property DatiMetriciFinalizzazioneStradarioElementoCorrente As Integer
        Get
            Return mDatiMetriciFinalizzazioneStradarioElementoCorrente
        End Get
        Set(ByVal value As Integer)
            mDatiMetriciFinalizzazioneStradarioElementoCorrente = value
        End Set
    End Property

    Public Property DatiMetriciFinalizzazioneStradarioNumeroElementi As Integer
        Get
            Return mDatiMetriciFinalizzazioneStradarioNumeroElementi
        End Get
        Set(ByVal value As Integer)
            mDatiMetriciFinalizzazioneStradarioNumeroElementi = value
        End Set
    End Property

    Public Event DatiMetriciFinalizzazioneStradario_Progresso As DatiMetriciFinalizzazioneStradario_Progresso_Delego

#End Region


End Class
