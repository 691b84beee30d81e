' Shared helper routines for a Windows Forms data application. They count file lines, reshape date
' and amount strings, and test text as numbers or dates. They scan and edit DataTable rows, fill
' and read ComboBox items wrapped in ElementoLista, load DataGridView controls, export a grid to
' an HTML file, and quote CSV values. The methods are independent of each other: IsDate calls
' IsLong for its six-digit check, and the combo helpers expect every item to be an ElementoLista,
' as ComboRiempi adds them. DataLeggi asks the database for the current time through
' Dichiarazioni.DB, so that connection must be ready first.
Imports System.IO
Imports System.Text
Imports System.Reflection
Public Class Fn

#Region "Riferimenti a funzioni"

    ''' <summary>
    ''' Counts lines by reading them one at a time until end of stream, so an empty file gives 0 and
    ''' a final newline adds no extra empty line; the return type is left undeclared, so callers
    ''' receive an Object.
    ''' </summary>
    Public Shared Function FileOttieniNumeroRighe(fileName As String)
        Dim file As IO.StreamReader
        Dim numerorighe As Integer
        file = New StreamReader(fileName)


        numerorighe = 0
        While Not file.EndOfStream

            file.ReadLine()
            numerorighe = numerorighe + 1
        End While

        file.Close()

        Return numerorighe
    End Function
    ''' <summary>
    ''' Strips the slashes and underscore placeholders of a masked date input, so a partly filled
    ''' mask like "12/__/____" becomes "12".
    ''' </summary>
    Public Shared Function MaskDataRimuovi(ByVal str As String) As String
		Return str.Replace("/", "").Replace("_", "").Trim()
	End Function

	''' <summary>
	''' With ingleseItaliano set, a text of at least 10 characters in dd/mm/yyyy form is rebuilt as
	''' mm/dd/yyyy and anything after the year is dropped; otherwise text longer than 10 characters
	''' is cut to its first 10, which removes a trailing time part.
	''' </summary>
	Public Shared Function FormattaData(val As String, Optional ingleseItaliano As Boolean = False)

		Dim data As String
		If ingleseItaliano Then

			If val.Length >= 10 Then
				data = val.Substring(3, 2) & "/" & val.Substring(0, 2) & "/" & val.Substring(6, 4)
			Else
				data = val
			End If
		Else
			If val.Length > 10 Then
				data = val.Substring(0, 10)
			Else

				data = val
			End If

		End If


		Return data
	End Function
#End Region
#Region "Controllo esistenza elementi"

    ''' <summary>
    ''' Any exception from Long.Parse (empty text, letters, Nothing, or a value beyond the Long
    ''' range) yields False instead of propagating.
    ''' </summary>
    Public Shared Function IsLong(num As String) As Boolean
        Dim ris As Boolean

        Try
            Long.Parse(num)
            ris = True
        Catch ex As Exception
            ris = False
        End Try

        Return ris
    End Function

    ''' <summary>
    ''' Same pattern as IsLong, using Double.Parse under the current culture, so the accepted
    ''' decimal separator depends on that culture.
    ''' </summary>
    Public Shared Function isDouble(valore As String) As Boolean
        Dim ris As Boolean

        Try
            Double.Parse(valore)
            ris = True
        Catch ex As Exception
            ris = False
        End Try

        Return ris

    End Function


    ''' <summary>
    ''' Reads the clock of the database server rather than the local machine, formatted as
    ''' dd/mm/yyyy hh:mm:ss; Breve keeps the first 10 characters, which is the date part.
    ''' </summary>
    Public Shared Function DataLeggi(tipo As TipoData) As String

        Dim tbl As New DataTable
        Dim valore As String

        Dichiarazioni.DB.ExecQry("SELECT DATE_FORMAT(NOW(),'%d/%m/%Y %H:%i:%s')", tbl, Nothing, Nothing)

        valore = tbl.Rows(0)(0).ToString

        If tipo = TipoData.Breve Then Return valore.Substring(0, 10)
        If tipo = TipoData.Completa Then Return valore
        ' Reached only for a TipoData value other than Breve or Completa, and then returns the
        ' local machine time in the default format.
        Return DateTime.Now.ToString

    End Function


    Public Enum TipoData
        Breve = 0
        Completa = 1
    End Enum

    ''' <summary>
    ''' CInt rounds to the nearest integer, and "#,0" inserts the current culture's group separator,
    ''' so "1234" becomes "1.234 €" or "1,234 €" depending on culture; non-numeric text is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function FormattaImporto(importo As String) As String
        If IsNumeric(importo) Then
            Return String.Format("{0:#,0}", CInt(importo)) & " €"
        Else
            Return importo
        End If

    End Function


#End Region

#Region "Datatable"

    ''' <summary>
    ''' Matching is case-insensitive. Indexes are collected first and removed from the highest down,
    ''' so each removal leaves the lower indexes still to be removed in place; matches at 1 and 3
    ''' remove row 3, then row 1.
    ''' </summary>
    Public Shared Sub DatatableEliminaRighe(ByRef tbl As DataTable, colonna As String, valore As String)
        Dim righe As New List(Of Integer)
        Dim i As Integer

        For i = 0 To tbl.Rows.Count - 1
            If tbl.Rows(i)(colonna).ToString.ToUpper = valore.ToUpper Then
                righe.Add(i)
            End If
        Next

        For i = righe.Count - 1 To 0 Step -1
            tbl.Rows.RemoveAt(righe(i))
        Next
    End Sub

    ''' <summary>
    ''' Compares the column as integers, so a non-numeric or null cell makes Integer.Parse throw; an
    ''' empty table returns an empty string instead of a number.
    ''' </summary>
    Public Shared Function DatatableMaxColonna(tbl As DataTable, colonna As String) As String
        If tbl.Rows.Count > 0 Then
            Dim maggiore As Integer
            maggiore = Integer.Parse(tbl.Rows(0)(colonna).ToString)
            For i As Integer = 1 To tbl.Rows.Count - 1
                If Integer.Parse(tbl.Rows(i)(colonna).ToString) > maggiore Then
                    maggiore = Integer.Parse(tbl.Rows(i)(colonna).ToString)
                End If
            Next
            Return maggiore.ToString
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Case-sensitive, exact text match on the column; stops at the first matching row.
    ''' </summary>
    Public Shared Function DatatableRicerca(tbl As DataTable, valoreRic As String, nomeCampo As String)

        For Each riga As DataRow In tbl.Rows
            If riga(nomeCampo).ToString = valoreRic Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Every row whose colonna matches valore (ignoring case) gets nuovovalore written into
    ''' nuovacolonna.
    ''' </summary>
    Public Shared Sub DatatableAggiornaColonne(ByRef tbl As DataTable, colonna As String, valore As String, _
                                               ByVal nuovacolonna As String, nuovovalore As String)
        Dim righe As New List(Of Integer)
        Dim i As Integer
        For i = 0 To tbl.Rows.Count - 1
            If tbl.Rows(i)(colonna).ToString.ToUpper = valore.ToUpper Then
                tbl.Rows(i)(nuovacolonna) = nuovovalore
            End If
        Next

    End Sub

    Public Shared Sub EliminaRighe(ByRef tbl As DataTable, campo As String, valore As String)
        For Each riga As DataRow In tbl.Rows

        Next
    End Sub

    ''' <summary>
    ''' Builds dest from the source table's schema but does not add it to any table; each field is
    ''' assigned as its ToString text, so null values arrive as empty strings.
    ''' </summary>
    Public Shared Sub CopiaRiga(sorg As DataRow, ByRef dest As DataRow)
        Dim i As Integer

        dest = sorg.Table.NewRow
        For i = 0 To sorg.ItemArray.Length - 1
            dest(i) = sorg(i).ToString
        Next
    End Sub

#End Region

#Region "Combo"

    ''' <summary>
    ''' BeginUpdate/EndUpdate suspend redrawing while items are added. When svuota is False, rows
    ''' are appended to the existing items and primovuoto has no effect.
    ''' </summary>
    Public Shared Sub ComboRiempi(combo As ComboBox, tbl As DataTable, NomeItem As String, NomeValue As String, Optional primovuoto As Boolean = False, Optional svuota As Boolean = True)

        combo.BeginUpdate()
        If svuota Then
            combo.Text = ""
            combo.Items.Clear()
            If primovuoto Then
                combo.Items.Add(New ElementoLista("", ""))
            End If

        End If

        For Each riga As DataRow In tbl.Rows
            combo.Items.Add(New ElementoLista(riga(NomeItem).ToString, riga(NomeValue).ToString))
        Next
        combo.EndUpdate()

    End Sub
    ''' <summary>
    ''' Returns the Valore of the selected ElementoLista, or an empty string when nothing is
    ''' selected.
    ''' </summary>
    Public Shared Function ComboOttieniValore(combo As ComboBox)
        If combo.SelectedIndex < 0 Then Return ""
        Return CType(combo.SelectedItem, ElementoLista).Valore
    End Function

    ''' <summary>
    ''' Selects the first item whose Valore matches exactly; if none matches, the current selection
    ''' is left as it was.
    ''' </summary>
    Public Shared Sub ComboSelezionaValore(combo As ComboBox, valore As String)
        Dim el As ElementoLista
        For Each el In combo.Items
            If el.Valore = valore Then
                combo.SelectedItem = el
                Exit Sub
            End If
        Next

    End Sub

    Public Shared Sub ComboSelezionaTesto(combo As ComboBox, testo As String)
        Dim el As ElementoLista
        For Each el In combo.Items
            If el.Testo = testo Then
                combo.SelectedItem = el
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks whether the typed text, ignoring case, equals the Testo of any item, for example to
    ''' tell a free-typed entry from a listed one.
    ''' </summary>
    Public Shared Function ComboTestoEsiste(combo As ComboBox) As Boolean
        Dim testo As String = combo.Text.ToUpper
        Dim el As ElementoLista
        For Each el In combo.Items
            If el.Testo.ToUpper = testo Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Griglia"
    ''' <summary>
    ''' Clearing DataSource first forces a full rebind even when the same table is passed again; the
    ''' loop then clears the selection the grid applies after binding.
    ''' </summary>
    Public Shared Sub GrigliaRiempi(griglia As DataGridView, tbl As DataTable)
        griglia.DataSource = Nothing
        griglia.DataSource = tbl

        Dim riga As DataGridViewRow

        For Each riga In griglia.SelectedRows
            riga.Selected = False
        Next
    End Sub


    ''' <summary>
    ''' A minimum of -1 strips every leading zero, so "0000" becomes ""; otherwise stripping stops
    ''' once the length reaches the minimum, so "000123" with 4 gives "0123".
    ''' </summary>
    Public Shared Function RimuoviZeroIniziale(ByVal str As String, Optional lunghezzaMinRimenere As Integer = -1) As String
        While str.StartsWith("0") And ((lunghezzaMinRimenere <> -1 And str.Length > lunghezzaMinRimenere) Or
                                       lunghezzaMinRimenere = -1)
            str = str.Substring(1)
        End While
        Return str

    End Function

	''' <summary>
	''' Trailing zeros and spaces are removed in any mix until another character is last, so "12,500
	''' " becomes "12,5".
	''' </summary>
	Public Shared Function RimuoviZeroSpazioFinale(ByVal str As String) As String
		While str.EndsWith("0") Or str.EndsWith(" ")
			str = str.Substring(0, str.Length - 1)
		End While
		Return str

	End Function


    ''' <summary>
    ''' Fills the grid without binding: only columns missing by name are created, as read-only text
    ''' columns, while existing columns and their settings are kept.
    ''' </summary>
    Public Shared Sub GrigliaRiempiDisconnesso(griglia As DataGridView, tbl As DataTable)
        Dim col As DataColumn
        Dim colGrid As DataGridViewColumn
        Dim riga As DataRow
        Dim rigaagg As String
        Dim c As DataColumn

        'Pulisco le righe della griglia
        griglia.Rows.Clear()

        'aggiungo le colonne necessarie
        For Each col In tbl.Columns
            If griglia.Columns(col.ColumnName) Is Nothing Then
                colGrid = New DataGridViewColumn()
                colGrid.CellTemplate = New DataGridViewTextBoxCell()
                colGrid.Name = col.ColumnName
                colGrid.HeaderText = col.ColumnName
                colGrid.ReadOnly = True
                griglia.Columns.Add(colGrid)
            End If
        Next

        'creo le righe della grigliadal datatable
        For Each riga In tbl.Rows
            ' Rows.Add returns the index of the new row, which is then used to address its cells
            ' by column name.
            rigaagg = griglia.Rows.Add()
            For Each c In tbl.Columns
                griglia.Rows(rigaagg).Cells(c.ColumnName).Value = riga(c.ColumnName).ToString
            Next
        Next
    End Sub
#End Region

#Region "Formato Data"

    Public Shared Function IsDate(data As Object, Optional formato As FormatoData = FormatoData.Completo) As Boolean

        Try
            Dim dt As DateTime

            ' The six-character form only checks ranges: day up to 31 and month up to 12 pass
            ' whatever the month, and anything past the sixth character is ignored.
            If formato = FormatoData.GGMMAA Then
                'Formato GGMMAA
                If data.ToString.Length < 6 Then
                    Return False
                End If
                Dim gg As String
                Dim mm As String
                Dim aa As String

                gg = data.ToString.Substring(0, 2)
                mm = data.ToString.Substring(2, 2)
                aa = data.ToString.Substring(4, 2)

                If Not IsLong(gg) OrElse CLng(gg) > 31 Then
                    Return False
                End If
                If Not IsLong(mm) OrElse CLng(mm) > 12 Then
                    Return False
                End If
                If Not IsLong(aa) OrElse CLng(aa) > 99 Then
                    Return False
                End If
                Return True

            Else
                'FormatoCompleto
                If data.ToString = "" Then Return False
                ' Parsed under the current culture; any parse failure reaches the Catch and
                ' returns False, and years before 1850 are also rejected.
                dt = Date.Parse(data)
                If dt.Year < 1850 Then Return False
                Return True


            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared Function DataSenzaSlash(data As String) As String
        Return data.Replace("/", "")
    End Function


    Public Enum FormatoData
        GGMMAA
        Completo
    End Enum

#End Region

    ''' <summary>
    ''' Normalises the decimal separator to a comma and pads to at least two decimals: "5" gives
    ''' "5,00", "5.5" gives "5,50" and "5," gives "5,00"; three or more decimals are left as they
    ''' are.
    ''' </summary>
    Public Shared Function FormattaVirgola(str As String)
        str = str.Replace(".", ",")
        If Not str.Contains(",") Then Return str & ",00"
        Dim vet() As String
        vet = str.Split(",")
        If vet(1).Length = 0 Then Return str & "00"
        If vet(1).Length = 1 Then Return str & "0"
        Return str
    End Function

    ''' <summary>
    ''' Case-insensitive membership test over the list.
    ''' </summary>
    Public Shared Function ListaRicerca(lista As List(Of String), valorecerca As String) As Boolean
        For Each stringa As String In lista
            If valorecerca.ToUpper = stringa.ToUpper Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes an HTML table of the grid's visible columns and rows to a Temp folder beside the
    ''' entry assembly, overwriting any file with the same name, and returns the full path of that
    ''' file.
    ''' </summary>
    Public Shared Function EsportaGrigliaHtml(grd As DataGridView, nome As String, intestazione As String, Optional fontsize As Integer = 8) As String

        If Not Directory.Exists(Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Temp\") Then
            Directory.CreateDirectory(Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Temp\")
        End If
        ' Encoding.Default is the system ANSI code page, which the iso-8859-1 meta tag below
        ' declares to the browser.
        Dim file As New StreamWriter(Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Temp\" & nome, False, Encoding.Default)
        Dim col As DataGridViewColumn
        Dim riga As DataGridViewRow

        file.WriteLine("<html>")
        file.WriteLine("<head>")
        file.WriteLine("<style>")
        file.WriteLine("body")
        file.WriteLine("{")
        file.WriteLine("margin: 0; ")
        file.WriteLine("padding: 0;")
        file.WriteLine("}")
        file.WriteLine("</style>")
        file.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=iso-8859-1"" />")
        file.WriteLine("<meta http-equiv=""Content-Language"" content=""it"" />")
        file.WriteLine("</head>")

        file.WriteLine("<body>")
        file.WriteLine("<h1 align='center'>" & intestazione & "</h1>")
        file.WriteLine("<table cellspacing=""0"" cellpadding=""0"" style='font-size:" & fontsize.ToString & "px;width:720;' align='center'>")
        file.WriteLine("<tr>")
        For Each col In grd.Columns
            If col.Visible Then file.WriteLine("<td><b>" & col.HeaderText & "</b></td>")
        Next
        file.WriteLine("</tr>")
        For Each riga In grd.Rows
            file.WriteLine("<tr>")
            For Each col In grd.Columns
                If col.Visible Then file.WriteLine("<td>" & Convert.ToString(riga.Cells(col.Name).Value) & "</td>")

            Next
            file.WriteLine("</tr>")
        Next

        file.WriteLine("</table>")
        file.WriteLine("</body>")
        file.WriteLine("</html>")
        file.Close()

        Return Path.GetDirectoryName(Assembly.GetEntryAssembly.Location) & "\Temp\" & nome

    End Function

    ''' <summary>
    ''' CInt rounds half values to the even integer and throws on text that is not numeric.
    ''' </summary>
    Public Shared Function cnInt(val As Object) As Integer
        Return CInt(val)
    End Function

    ''' <summary>
    ''' Text containing € loses the symbol, the dots used as thousands separators and the spaces, so
    ''' "1.234,50 €" becomes "1234,50", which is then converted to Double under the current culture
    ''' on return.
    ''' </summary>
    Public Shared Function cnDbl(val As Object) As Double
        If val.ToString.Contains("€") Then
            val = val.Replace("€", "").Replace(".", "").Replace(" ", "")
        End If
        Return val.ToString
    End Function

    ''' <summary>
    ''' Parses the text form of the value under the current culture, throwing if it is not a date.
    ''' </summary>
    Public Shared Function cnDate(ByVal val As Object) As DateTime
        Return Date.Parse(CStr(val))
    End Function

    ''' <summary>
    ''' Trims the value, doubles any inner quotes and wraps the result in quotes, so He said "hi"
    ''' becomes "He said ""hi"""; Nothing gives an empty string.
    ''' </summary>
    Public Shared Function FormattaValoreCsv(valore As String) As String
        If valore Is Nothing Then Return ""
        Return """" & valore.replace("""", """""").trim & """"
    End Function

End Class
