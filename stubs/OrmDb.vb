' Stand-in for the maker's data-access library Orm.Data (class OrmDb), working on SQLite files
' through Mono.Data.Sqlite. The program's SQL is Access (Jet) SQL: before running it, ExecQry
' rewrites the forms SQLite cannot parse (SELECT TOP n, & joining text, parenthesised UNION
' branches, multi-column ADD COLUMN, ALTER COLUMN) and every connection gets the Access/MySQL
' functions the SQL calls (Now, Len, Mid, Right, Instr, IsNumeric, CLng, CInt, DATE_FORMAT).
' The f... helpers return SQLite fragments.
Imports System.Data.Common
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Orm.Data

    Public Class OrmDb

        Public Enum SqlDialetto
            Sqlite
        End Enum

        Public Property TipoDialettoSQL As SqlDialetto = SqlDialetto.Sqlite
        Public Property NomeDataBase As String = ""
        Public Property Password As String = ""

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Shared Sub New()
            For Each t As Type In New Type() {GetType(FnNow), GetType(FnLen), GetType(FnMid), GetType(FnRight), GetType(FnInstr),
                                              GetType(FnIsNumeric), GetType(FnCLng), GetType(FnCInt), GetType(FnDateFormat)}
                SqliteFunction.RegisterFunction(t)
            Next
        End Sub

#Region "Connessione ed esecuzione"

        ''' <summary>Opens a new connection to NomeDataBase; the caller closes it.</summary>
        Public Function OttieniConnesione() As DbConnection
            Dim cn As New SqliteConnection("Data Source=" & NomeDataBase & If(String.IsNullOrEmpty(Password), "", ";Password=" & Password))
            Try
                cn.Open()
            Catch ex As EntryPointNotFoundException
                ' The system SQLite library has no encryption (sqlite3_key): the file is opened without the password.
                cn.Dispose()
                cn = New SqliteConnection("Data Source=" & NomeDataBase)
                cn.Open()
            End Try
            Return cn
        End Function

        ''' <summary>Runs any statement; throws on error.</summary>
        Public Sub ExecQry(ByVal sql As String, Optional ByVal conn As DbConnection = Nothing, Optional ByVal trans As DbTransaction = Nothing)
            Dim testo As String = RiscriviSql(sql)
            If testo = "" Then Return
            If conn Is Nothing AndAlso trans IsNot Nothing Then conn = trans.Connection
            Dim cn As DbConnection = If(conn, OttieniConnesione())
            Try
                Using cmd As DbCommand = cn.CreateCommand()
                    cmd.CommandText = testo
                    cmd.Transaction = trans
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                If conn Is Nothing Then cn.Dispose()
            End Try
        End Sub

        ''' <summary>Runs a query and puts its rows in a new DataTable; throws on error.</summary>
        Public Sub ExecQry(ByVal sql As String, ByRef dt As DataTable, Optional ByVal conn As DbConnection = Nothing, Optional ByVal trans As DbTransaction = Nothing)
            Dim testo As String = RiscriviSql(sql)
            If conn Is Nothing AndAlso trans IsNot Nothing Then conn = trans.Connection
            Dim cn As DbConnection = If(conn, OttieniConnesione())
            Try
                Using cmd As DbCommand = cn.CreateCommand()
                    cmd.CommandText = testo
                    cmd.Transaction = trans
                    Using rd As DbDataReader = cmd.ExecuteReader()
                        dt = Riempi(rd)
                    End Using
                End Using
            Finally
                If conn Is Nothing Then cn.Dispose()
            End Try
        End Sub

        ''' <summary>Next free id of a table: the largest value of the field plus one.</summary>
        Public Function ProssimoID(ByVal campo As String, ByVal tabella As String, Optional ByVal conn As DbConnection = Nothing, Optional ByVal trans As DbTransaction = Nothing) As Long
            Dim dt As DataTable = Nothing
            ExecQry("SELECT MAX(" & campo & ") FROM " & tabella, dt, conn, trans)
            Dim v As Object = dt.Rows(0)(0)
            If v Is DBNull.Value OrElse Not Information.IsNumeric(v) Then Return 1
            Return CLng(Math.Floor(Convert.ToDouble(v, Inv))) + 1
        End Function

        ' Builds the DataTable from the reader. SQLite is typeless: a column takes the type of its
        ' values (Long and Double together give Double, anything else mixed gives String); with no
        ' values it takes the declared type. A value that does not fit its declared type (text in
        ' an INTEGER or DATE column) is read as the text stored.
        Private Shared Function Riempi(ByVal rd As DbDataReader) As DataTable
            Dim dt As New DataTable
            Dim n As Integer = rd.FieldCount
            Dim righe As New List(Of Object())
            While rd.Read()
                Dim v(n - 1) As Object
                For i As Integer = 0 To n - 1
                    v(i) = Valore(rd, i)
                Next
                righe.Add(v)
            End While
            For i As Integer = 0 To n - 1
                Dim tipo As Type = Nothing
                For Each r As Object() In righe
                    If r(i) Is DBNull.Value Then Continue For
                    Dim t As Type = r(i).GetType()
                    If tipo Is Nothing Then
                        tipo = t
                    ElseIf tipo IsNot t Then
                        If Numerico(tipo) AndAlso Numerico(t) Then tipo = GetType(Double) Else tipo = GetType(String)
                    End If
                Next
                If tipo Is Nothing Then
                    Try
                        tipo = rd.GetFieldType(i)
                    Catch
                    End Try
                    If tipo Is Nothing OrElse tipo Is GetType(Object) Then tipo = GetType(String)
                End If
                Dim nome As String = rd.GetName(i)
                If String.IsNullOrEmpty(nome) Then nome = "Expr" & i
                ' SQLite 3.40 names a column of a parenthesised join "Nome:1": the suffix is dropped.
                nome = System.Text.RegularExpressions.Regex.Replace(nome, ":\d+$", "")
                Dim nomeUnico As String = nome, k As Integer = 0
                While dt.Columns.Contains(nomeUnico)
                    k += 1
                    nomeUnico = nome & k
                End While
                dt.Columns.Add(nomeUnico, tipo)
                For Each r As Object() In righe
                    If r(i) IsNot DBNull.Value AndAlso r(i).GetType() IsNot tipo Then
                        r(i) = If(tipo Is GetType(String), Convert.ToString(r(i)), Convert.ChangeType(r(i), tipo, Inv))
                    End If
                Next
            Next
            dt.BeginLoadData()
            For Each r As Object() In righe
                dt.Rows.Add(r)
            Next
            dt.EndLoadData()
            dt.AcceptChanges()
            Return dt
        End Function

        Private Shared Function Valore(ByVal rd As DbDataReader, ByVal i As Integer) As Object
            If rd.IsDBNull(i) Then Return DBNull.Value
            Dim v As Object = Nothing
            Try
                v = rd.GetValue(i)
            Catch
            End Try
            ' Mono.Data.Sqlite reads text held in a numeric column as 0: GetString gives it back
            ' (and throws when the value really is a number).
            If v Is Nothing OrElse (Numerico(v.GetType()) AndAlso Convert.ToDouble(v) = 0) Then
                Try
                    Return rd.GetString(i)
                Catch
                End Try
            End If
            ' Mono.Data.Sqlite reads a REAL column as Single: the stored double is read again whole.
            If TypeOf v Is Single OrElse v Is Nothing Then
                Try
                    v = rd.GetDouble(i)
                Catch
                    v = DBNull.Value
                End Try
            End If
            Return v
        End Function

        Private Shared Function Numerico(ByVal t As Type) As Boolean
            Return t Is GetType(Long) OrElse t Is GetType(Integer) OrElse t Is GetType(Short) OrElse t Is GetType(Byte) OrElse
                   t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(Decimal)
        End Function

#End Region

#Region "Frammenti SQL"

        ''' <summary>Text literal with ' doubled; Nothing or DBNull give NULL.</summary>
        Public Function fStr(ByVal valore As Object) As String
            If valore Is Nothing OrElse valore Is DBNull.Value Then Return "NULL"
            Return "'" & Convert.ToString(valore).Replace("'", "''") & "'"
        End Function

        ''' <summary>Number literal (decimal comma becomes a point); "", Nothing or non-numbers give NULL.</summary>
        Public Function fNum(ByVal valore As Object) As String
            If valore Is Nothing OrElse valore Is DBNull.Value Then Return "NULL"
            If TypeOf valore Is Boolean Then Return If(CBool(valore), "-1", "0")
            If Numerico(valore.GetType()) Then Return Convert.ToString(valore, Inv)
            Dim s As String = Convert.ToString(valore).Trim()
            If s.Contains(",") AndAlso Not s.Contains(".") Then s = s.Replace(",", ".")
            Dim d As Double
            If s = "" OrElse Not Double.TryParse(s, NumberStyles.Float, Inv, d) OrElse
               s.Any(Function(c) Char.IsLetter(c) AndAlso c <> "e"c AndAlso c <> "E"c) Then Return "NULL"
            Return s
        End Function

        Public Function fDbl(ByVal valore As Object) As String
            Return fNum(valore)
        End Function

        ''' <summary>ISO date literal 'yyyy-mm-dd' from a Date or dd/mm/yyyy text; empty or invalid give NULL.</summary>
        Public Function fDate(ByVal valore As Object) As String
            If valore Is Nothing OrElse valore Is DBNull.Value Then Return "NULL"
            Dim d As Date
            If TypeOf valore Is Date Then
                d = CDate(valore)
            Else
                Dim s As String = Convert.ToString(valore).Trim()
                If s = "" Then Return "NULL"
                Dim formati() As String = {"d/M/yyyy", "d/M/yyyy H:m:s", "d/M/yyyy H:m", "d-M-yyyy", "d.M.yyyy", "yyyy-M-d", "yyyy-M-d H:m:s", "yyyy-M-dTH:m:s", "yyyyMMdd"}
                If Not Date.TryParseExact(s, formati, Inv, DateTimeStyles.AllowWhiteSpaces, d) AndAlso
                   Not Date.TryParse(s, CultureInfo.GetCultureInfo("it-IT"), DateTimeStyles.AllowWhiteSpaces, d) Then Return "NULL"
            End If
            If d.TimeOfDay = TimeSpan.Zero Then Return "'" & d.ToString("yyyy-MM-dd", Inv) & "'"
            Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", Inv) & "'"
        End Function

        ''' <summary>Date literal for comparisons: the same ISO text as fDate.</summary>
        Public Function fDateCmp(ByVal valore As Object) As String
            Return fDate(valore)
        End Function

        ''' <summary>The date column as dd/mm/yyyy text (text not in ISO form is left as it is).</summary>
        Public Function fDateR(ByVal campo As String) As String
            Return "COALESCE(strftime('%d/%m/%Y'," & campo & ")," & campo & ")"
        End Function

        Public Function FormattaDataGGMMAAAA(ByVal campo As String) As String
            Return fDateR(campo)
        End Function

        Public Function fCnStr(ByVal campo As String) As String
            Return "CAST(" & campo & " AS TEXT)"
        End Function

        Public Function fCnLng(ByVal campo As String) As String
            Return "CAST(" & campo & " AS INTEGER)"
        End Function

        Public Function fCnDbl(ByVal campo As String) As String
            Return "CAST(" & campo & " AS REAL)"
        End Function

        ''' <summary>A ratio as a percentage rounded to two decimals ("a/b" gives 100*a/b).</summary>
        Public Function fPercR(ByVal espressione As String) As String
            Return "ROUND(100.0*" & espressione & ",2)"
        End Function

        ''' <summary>An amount rounded to two decimals.</summary>
        Public Function fImpR(ByVal espressione As String) As String
            Return "ROUND(" & espressione & ",2)"
        End Function

        ''' <summary>The field padded with carattere to lunghezza, on the left when aSinistra; longer values stay as they are.</summary>
        Public Function fPad(ByVal campo As String, ByVal carattere As String, ByVal aSinistra As Boolean, ByVal lunghezza As Integer) As String
            Dim riempi As String = fStr(New String(CChar(carattere), lunghezza))
            Dim pad As String = If(aSinistra, "SUBSTR(" & riempi & "||" & campo & ",-" & lunghezza & ")", "SUBSTR(" & campo & "||" & riempi & ",1," & lunghezza & ")")
            Return "(CASE WHEN LENGTH(" & campo & ")>=" & lunghezza & " THEN " & campo & " ELSE " & pad & " END)"
        End Function

        Public Function fStrRimuoviZeroIniziali(ByVal campo As String) As String
            Return "LTRIM(" & campo & ",'0')"
        End Function

        Public Function IIf(ByVal condizione As String, ByVal seVero As String, ByVal seFalso As String) As String
            Return "(CASE WHEN " & condizione & " THEN " & seVero & " ELSE " & seFalso & " END)"
        End Function

        Public Function IsNULL(ByVal campo As String, ByVal valore As String) As String
            Return "IFNULL(" & campo & "," & valore & ")"
        End Function

        ''' <summary>The field, or valore when it is null (or also when it is empty text, with vuotoComeNullo).</summary>
        Public Function ValoreSeNullo(ByVal campo As String, ByVal valore As String, Optional ByVal vuotoComeNullo As Boolean = False) As String
            If vuotoComeNullo Then Return "IFNULL(NULLIF(" & campo & ",'')," & valore & ")"
            Return "IFNULL(" & campo & "," & valore & ")"
        End Function

        Public Function Concat(ByVal ParamArray parti() As String) As String
            Return "(" & String.Join(" || ", parti) & ")"
        End Function

        Public Function Trim(ByVal campo As String) As String
            Return "TRIM(" & campo & ")"
        End Function

        ''' <summary>SQL test true when the field holds a number (the registered ISNUMERIC function).</summary>
        Public Function IsNumeric(ByVal campo As String) As String
            Return "ISNUMERIC(" & campo & ")"
        End Function

        ''' <summary>"campo IN ('a','b',...)" for the values of the list (numbers unquoted with valoriNumerici,
        ''' NOT IN with escludi); an empty list matches nothing (everything with escludi).</summary>
        Public Function PreparaFiltroIn(ByVal valori As List(Of String), ByVal campo As String, Optional ByVal valoriNumerici As Boolean = False, Optional ByVal escludi As Boolean = False) As String
            Dim elenco As New List(Of String)
            If valori IsNot Nothing Then
                For Each v As String In valori.Distinct()
                    elenco.Add(If(valoriNumerici, fNum(v), fStr(v)))
                Next
            End If
            If elenco.Count = 0 Then Return If(escludi, "(1=1)", "(1=0)")
            Return "(" & campo & If(escludi, " NOT IN (", " IN (") & String.Join(",", elenco) & "))"
        End Function

        ''' <summary>The values of the first column of tbl as a list "v1,v2,..." (in parentheses with
        ''' conParentesi); numbers unquoted, text quoted; no rows give NULL.</summary>
        Public Function ElencaRisultati(ByVal tbl As DataTable, Optional ByVal conParentesi As Boolean = True) As String
            Dim elenco As New List(Of String)
            If tbl IsNot Nothing AndAlso tbl.Columns.Count > 0 Then
                For Each r As DataRow In tbl.Rows
                    Dim v As Object = r(0)
                    elenco.Add(If(v IsNot DBNull.Value AndAlso Numerico(v.GetType()), fNum(v), fStr(v)))
                Next
            End If
            If elenco.Count = 0 Then elenco.Add("NULL")
            Dim testo As String = String.Join(",", elenco.Distinct())
            Return If(conParentesi, "(" & testo & ")", testo)
        End Function

#End Region

#Region "Riscrittura Access -> SQLite"

        Private Shared ReadOnly Fine As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "DISTINCT", "ALL", "AS", "FROM", "WHERE", "AND", "OR", "NOT", "ON", "THEN", "ELSE", "WHEN", "CASE", "END",
            "BY", "IN", "LIKE", "IS", "BETWEEN", "HAVING", "SET", "VALUES", "UNION", "INTERSECT", "EXCEPT", "ORDER", "GROUP",
            "ASC", "DESC", "LIMIT", "JOIN", "INNER", "OUTER", "EXISTS", "TOP", "INTO", "UPDATE", "DELETE", "INSERT"}

        Private Shared ReadOnly Composti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"UNION", "INTERSECT", "EXCEPT"}

        ' Access SQL to SQLite: ALTER COLUMN (a type change, meaningless in SQLite) is dropped,
        ' ADD COLUMN a, b becomes one ALTER per column, RIGHT( becomes "RIGHT"(, parenthesised UNION branches become
        ' SELECT * FROM (...), SELECT TOP n becomes LIMIT n, and a & b becomes text joined with ||.
        Friend Shared Function RiscriviSql(ByVal sql As String) As String
            Dim t As List(Of String) = Tokenizza(sql)
            Dim p As List(Of Integer) = Enumerable.Range(0, t.Count).Where(Function(i) Not Spazio(t(i))).ToList()
            If p.Count >= 5 AndAlso Uguale(t(p(0)), "ALTER") AndAlso Uguale(t(p(1)), "TABLE") Then
                If Uguale(t(p(3)), "ALTER") Then Return ""
                If Uguale(t(p(3)), "ADD") Then
                    Dim inizio As Integer = If(Uguale(t(p(4)), "COLUMN"), p(4), p(3)) + 1
                    Dim colonne As New List(Of String), pezzo As String = "", livello As Integer = 0
                    For i As Integer = inizio To t.Count - 1
                        If t(i) = "(" Then livello += 1
                        If t(i) = ")" Then livello -= 1
                        If t(i) = "," AndAlso livello = 0 Then
                            colonne.Add(pezzo) : pezzo = ""
                        Else
                            pezzo &= t(i)
                        End If
                    Next
                    colonne.Add(pezzo)
                    Return String.Join("; ", colonne.Select(Function(c) "ALTER TABLE " & t(p(2)) & " ADD COLUMN " & c.Trim()))
                End If
            End If
            ' RIGHT is a keyword in SQLite: the function call is written with the name quoted.
            For i As Integer = 0 To t.Count - 1
                If Uguale(t(i), "RIGHT") AndAlso Tok(t, Avanti(t, i + 1)) = "(" Then t(i) = """RIGHT"""
            Next
            RiscriviIIfNumerico(t)
            RiscriviUnion(t)
            RiscriviTop(t)
            Return RiscriviAmp(String.Concat(t))
        End Function

        Private Shared Function Tokenizza(ByVal s As String) As List(Of String)
            Dim r As New List(Of String)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Dim j As Integer = i + 1
                If c = "'"c Then
                    While j < s.Length
                        If s(j) = "'"c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then
                                j += 2
                            Else
                                j += 1
                                Exit While
                            End If
                        Else
                            j += 1
                        End If
                    End While
                ElseIf c = "["c OrElse c = "`"c OrElse c = """"c Then
                    j = s.IndexOf(If(c = "["c, "]"c, c), i + 1) + 1
                    If j = 0 Then j = s.Length
                ElseIf Char.IsWhiteSpace(c) Then
                    While j < s.Length AndAlso Char.IsWhiteSpace(s(j))
                        j += 1
                    End While
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                End If
                r.Add(s.Substring(i, j - i))
                i = j
            End While
            Return r
        End Function

        Private Shared Function Spazio(ByVal tok As String) As Boolean
            Return tok.Length > 0 AndAlso Char.IsWhiteSpace(tok(0))
        End Function

        Private Shared Function Uguale(ByVal tok As String, ByVal parola As String) As Boolean
            Return String.Equals(tok, parola, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Avanti(ByVal t As List(Of String), ByVal i As Integer) As Integer
            While i < t.Count AndAlso Spazio(t(i))
                i += 1
            End While
            Return i
        End Function

        Private Shared Function Indietro(ByVal t As List(Of String), ByVal i As Integer) As Integer
            While i >= 0 AndAlso Spazio(t(i))
                i -= 1
            End While
            Return i
        End Function

        Private Shared Function Tok(ByVal t As List(Of String), ByVal i As Integer) As String
            If i < 0 OrElse i >= t.Count Then Return ""
            Return t(i)
        End Function

        ' Index of the ")" closing the "(" at i.
        Private Shared Function Chiusa(ByVal t As List(Of String), ByVal i As Integer) As Integer
            Dim livello As Integer = 0
            For j As Integer = i To t.Count - 1
                If t(j) = "(" Then livello += 1
                If t(j) = ")" Then
                    livello -= 1
                    If livello = 0 Then Return j
                End If
            Next
            Return t.Count - 1
        End Function

        ' IIf(IsNumeric(x),CLng(x),x)='text': Access compares the number with numeric text as numbers;
        ' the literal gets the same IIf(IsNumeric(..),CLng(..),..), so '0012' matches 12 and 'A' stays 'A'.
        Private Shared Sub RiscriviIIfNumerico(ByVal t As List(Of String))
            For i As Integer = 0 To t.Count - 1
                Dim a As Integer = Avanti(t, i + 1)
                If Uguale(t(i), "IIF") AndAlso Tok(t, a) = "(" AndAlso Uguale(Tok(t, Avanti(t, a + 1)), "ISNUMERIC") Then
                    Dim segno As Integer = Avanti(t, Chiusa(t, a) + 1), lit As Integer = Avanti(t, segno + 1)
                    If Tok(t, segno) = "=" AndAlso Tok(t, lit).StartsWith("'") Then t(lit) = "IIf(IsNumeric(" & t(lit) & "),CLng(" & t(lit) & ")," & t(lit) & ")"
                End If
            Next
        End Sub

        ' (SELECT ...) UNION (SELECT ...): each branch becomes SELECT * FROM (SELECT ...), which
        ' keeps a branch's own ORDER BY or TOP.
        Private Shared Sub RiscriviUnion(ByVal t As List(Of String))
            Dim i As Integer = 0
            While i < t.Count
                If t(i) = "(" AndAlso Uguale(Tok(t, Avanti(t, i + 1)), "SELECT") Then
                    Dim prima As String = Tok(t, Indietro(t, i - 1))
                    Dim dopo As String = Tok(t, Avanti(t, Chiusa(t, i) + 1))
                    Dim dopoUnion As Boolean = Composti.Contains(prima) OrElse Uguale(prima, "ALL")
                    If dopoUnion OrElse ((prima = "" OrElse prima = "(") AndAlso Composti.Contains(dopo)) Then
                        t.InsertRange(i, {"SELECT", " ", "*", " ", "FROM", " "})
                        i += 6
                    End If
                End If
                i += 1
            End While
        End Sub

        ' SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n, the LIMIT going at the
        ' end of that select (before the ")" closing a subquery). A union branch is wrapped in
        ' SELECT * FROM (...) so that the LIMIT stays its own.
        Private Shared Sub RiscriviTop(ByVal t As List(Of String))
            Dim i As Integer = 0
            While i < t.Count
                If Uguale(t(i), "SELECT") Then
                    Dim j As Integer = Avanti(t, i + 1)
                    If Uguale(Tok(t, j), "DISTINCT") OrElse Uguale(Tok(t, j), "ALL") Then j = Avanti(t, j + 1)
                    Dim k As Integer = Avanti(t, j + 1)
                    If Uguale(Tok(t, j), "TOP") AndAlso Tok(t, k) <> "" AndAlso Char.IsDigit(t(k)(0)) Then
                        Dim n As String = t(k)
                        t.RemoveRange(j, k - j + 1)
                        Dim fineSel As Integer = j, livello As Integer = 0
                        While fineSel < t.Count
                            Dim x As String = t(fineSel)
                            If x = "(" Then livello += 1
                            If x = ")" Then
                                If livello = 0 Then Exit While
                                livello -= 1
                            End If
                            If livello = 0 AndAlso (x = ";" OrElse Composti.Contains(x)) Then Exit While
                            fineSel += 1
                        End While
                        Dim prima As String = Tok(t, Indietro(t, i - 1))
                        Dim ramo As Boolean = Composti.Contains(Tok(t, fineSel)) OrElse Composti.Contains(prima) OrElse Uguale(prima, "ALL")
                        If ramo Then t.Insert(fineSel, ")")
                        t.InsertRange(fineSel, {" ", "LIMIT", " ", n, " "})
                        If ramo Then t.InsertRange(i, {"SELECT", " ", "*", " ", "FROM", " ", "("})
                    End If
                End If
                i += 1
            End While
        End Sub

        ' a & b & c becomes (COALESCE(a,'') || COALESCE(b,'') || COALESCE(c,'')): Access joins a
        ' null part as empty text, and & binds looser than arithmetic.
        Private Shared Function RiscriviAmp(ByVal sql As String) As String
            If Not sql.Contains("&") Then Return sql
            Dim t As List(Of String) = Tokenizza(sql)
            Dim i As Integer = 0
            While i < t.Count
                If t(i) = "&" Then
                    Dim a As Integer = InizioOperando(t, i)
                    Dim parti As New List(Of String) From {String.Concat(t.GetRange(a, i - a))}
                    Dim k As Integer = i, b As Integer
                    Do
                        b = FineOperando(t, k)
                        parti.Add(String.Concat(t.GetRange(k + 1, b - k)))
                        Dim x As Integer = Avanti(t, b + 1)
                        If Tok(t, x) <> "&" Then Exit Do
                        k = x
                    Loop
                    Dim testo As String = "(" & String.Join(" || ", parti.Select(Function(o) "COALESCE(" & RiscriviAmp(o.Trim()) & ",'')")) & ")"
                    t.RemoveRange(a, b - a + 1)
                    t.Insert(a, testo)
                    i = a
                End If
                i += 1
            End While
            Return String.Concat(t)
        End Function

        Private Shared Function Termina(ByVal t As List(Of String), ByVal i As Integer) As Boolean
            Dim x As String = t(i)
            If x = "," OrElse x = ";" OrElse x = "=" OrElse x = "<" OrElse x = ">" OrElse x = "!" OrElse x = "&" Then Return True
            If Uguale(x, "LEFT") OrElse Uguale(x, "RIGHT") Then Return Tok(t, Avanti(t, i + 1)) <> "("
            Return Fine.Contains(x)
        End Function

        Private Shared Function InizioOperando(ByVal t As List(Of String), ByVal i As Integer) As Integer
            Dim inizio As Integer = i, livello As Integer = 0
            For j As Integer = i - 1 To 0 Step -1
                If t(j) = ")" Then
                    livello += 1
                ElseIf t(j) = "(" Then
                    If livello = 0 Then Exit For
                    livello -= 1
                ElseIf livello = 0 AndAlso Termina(t, j) Then
                    Exit For
                End If
                If Not Spazio(t(j)) Then inizio = j
            Next
            Return inizio
        End Function

        Private Shared Function FineOperando(ByVal t As List(Of String), ByVal i As Integer) As Integer
            Dim fineOp As Integer = i, livello As Integer = 0
            For j As Integer = i + 1 To t.Count - 1
                If t(j) = "(" Then
                    livello += 1
                ElseIf t(j) = ")" Then
                    If livello = 0 Then Exit For
                    livello -= 1
                ElseIf livello = 0 AndAlso Termina(t, j) Then
                    Exit For
                End If
                If Not Spazio(t(j)) Then fineOp = j
            Next
            Return fineOp
        End Function

#End Region

    End Class

#Region "Funzioni Access/MySQL registrate su ogni connessione"

    Friend Module FunzioniAccess
        Friend Function Nullo(ByVal v As Object) As Boolean
            Return v Is Nothing OrElse v Is DBNull.Value
        End Function

        Friend Function Testo(ByVal v As Object) As String
            If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        ' Access IsNumeric: a number, or text reading as one (decimal point or comma).
        Friend Function Numero(ByVal v As Object, ByRef d As Double) As Boolean
            If Nullo(v) Then Return False
            If TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer Then
                d = Convert.ToDouble(v)
                Return True
            End If
            Dim s As String = Convert.ToString(v).Trim()
            If s.Contains(",") AndAlso Not s.Contains(".") Then s = s.Replace(",", ".")
            Return s <> "" AndAlso Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d)
        End Function

        Friend Function DataDa(ByVal v As Object, ByRef d As Date) As Boolean
            If Nullo(v) Then Return False
            If TypeOf v Is Date Then
                d = CDate(v)
                Return True
            End If
            Dim formati() As String = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss"}
            Return Date.TryParseExact(Convert.ToString(v).Trim(), formati, CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        End Function
    End Module

    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class FnNow
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Access Now() gives a Date/Time value, but here the result is text in 'yyyy-MM-dd
            ' HH:mm:ss' form in local time, so it compares as text.
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnLen
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If Nullo(args(0)) Then Return DBNull.Value
            Return CLng(Testo(args(0)).Length)
        End Function
    End Class

    ' Mid(s, inizio [, lunghezza]), 1-based.
    <SqliteFunction(Name:="MID", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class FnMid
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args.Length < 2 OrElse Nullo(args(0)) OrElse Nullo(args(1)) Then Return DBNull.Value
            Dim s As String = Testo(args(0))
            ' Access raises an error for a start below 1, but here such a start is taken as 1. For
            ' example, Mid('abc',0) gives inizio 1, lung 3 and so 'abc'.
            Dim inizio As Integer = Math.Max(1, CInt(Convert.ToDouble(args(1))))
            If inizio > s.Length Then Return ""
            Dim lung As Integer = s.Length - inizio + 1
            ' Access raises an error for a negative length, but here it is clamped to 0, which
            ' gives empty text. A null length is ignored, so the rest of the text is returned.
            If args.Length > 2 AndAlso Not Nullo(args(2)) Then lung = Math.Max(0, Math.Min(lung, CInt(Convert.ToDouble(args(2)))))
            Return s.Substring(inizio - 1, lung)
        End Function
    End Class

    <SqliteFunction(Name:="RIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnRight
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If Nullo(args(0)) OrElse Nullo(args(1)) Then Return DBNull.Value
            Dim s As String = Testo(args(0))
            ' Access raises an error for a negative length, but here it is clamped to 0, which
            ' gives empty text. A length beyond the text gives the whole text, as in Access.
            Dim n As Integer = Math.Max(0, Math.Min(s.Length, CInt(Convert.ToDouble(args(1)))))
            Return s.Substring(s.Length - n)
        End Function
    End Class

    ' Instr([inizio,] s1, s2): 1-based position of s2 in s1, 0 when absent; case is ignored.
    <SqliteFunction(Name:="INSTR", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend Class FnInstr
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim inizio As Integer = 1, k As Integer = 0
            If args.Length = 3 Then
                If Nullo(args(0)) Then Return DBNull.Value
                ' Access raises an error for a start below 1, but here the start is clamped to 1.
                inizio = Math.Max(1, CInt(Convert.ToDouble(args(0))))
                k = 1
            End If
            If args.Length < 2 OrElse Nullo(args(k)) OrElse Nullo(args(k + 1)) Then Return DBNull.Value
            Dim s1 As String = Testo(args(k)), s2 As String = Testo(args(k + 1))
            If inizio > s1.Length Then Return 0L
            Return CLng(s1.IndexOf(s2, inizio - 1, StringComparison.OrdinalIgnoreCase) + 1)
        End Function
    End Class

    ' True is -1 as in Access.
    <SqliteFunction(Name:="ISNUMERIC", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnIsNumeric
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Double
            ' Numero reads text only through Double.TryParse in the invariant Float style, after
            ' turning a lone decimal comma into a point. So text that Access treats as numeric,
            ' such as &H hex or a currency symbol, gives 0 here.
            Return If(Numero(args(0), d), -1L, 0L)
        End Function
    End Class

    ' CLng: the number rounded (half to even, as Access); null or not a number give null.
    <SqliteFunction(Name:="CLNG", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnCLng
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Double
            ' Access raises an error for a null or non-numeric argument, but here both give null.
            ' Rounding half to even makes '2,5' become 2.5 and then 2, while '3,5' becomes 4.
            If Not Numero(args(0), d) Then Return DBNull.Value
            Return CLng(Math.Round(d))
        End Function
    End Class

    <SqliteFunction(Name:="CINT", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class FnCInt
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Double
            If Not Numero(args(0), d) Then Return DBNull.Value
            ' Access CInt gives a 16-bit Integer and overflows outside -32768..32767. Here the
            ' value is rounded exactly as in CLNG and returned as a Long with no such limit, so
            ' CInt(40000) gives 40000. Null or non-numeric input gives null rather than an error.
            Return CLng(Math.Round(d))
        End Function
    End Class

    ' MySQL DATE_FORMAT(data, formato): %d %e %m %c %Y %y %H %h %I %i %s %S %p %%.
    <SqliteFunction(Name:="DATE_FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FnDateFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Date
            ' MySQL gives null for dd/mm/yyyy text, which it does not read as a date. DataDa also
            ' accepts dd/MM/yyyy text, so such text is formatted here.
            If Nullo(args(1)) OrElse Not DataDa(args(0), d) Then Return DBNull.Value
            Dim f As String = Testo(args(1)), r As New System.Text.StringBuilder
            Dim i As Integer = 0
            While i < f.Length
                If f(i) = "%"c AndAlso i + 1 < f.Length Then
                    i += 1
                    Select Case f(i)
                        Case "d"c : r.Append(d.ToString("dd"))
                        Case "e"c : r.Append(d.Day)
                        Case "m"c : r.Append(d.ToString("MM"))
                        Case "c"c : r.Append(d.Month)
                        Case "Y"c : r.Append(d.ToString("yyyy"))
                        Case "y"c : r.Append(d.ToString("yy"))
                        Case "H"c : r.Append(d.ToString("HH"))
                        Case "h"c, "I"c : r.Append(d.ToString("hh"))
                        Case "i"c : r.Append(d.ToString("mm"))
                        Case "s"c, "S"c : r.Append(d.ToString("ss"))
                        Case "p"c : r.Append(If(d.Hour < 12, "AM", "PM"))
                        ' Specifiers not listed above, such as %M (month name), %W (weekday name)
                        ' or %j (day of year), are expanded by MySQL. Here they come out as the
                        ' bare letter, so '%M' gives 'M'.
                        Case Else : r.Append(f(i))
                    End Select
                Else
                    r.Append(f(i))
                End If
                i += 1
            End While
            Return r.ToString()
        End Function
    End Class

#End Region

End Namespace
