' Stand-in for the NExcel library (reading .xls workbooks): the reading is handed on to the
' ExcelDataReader package; only the members the program calls are here.
Imports System.IO
Imports ExcelDataReader

Namespace NExcel

    Public Class Cell
        Public Sub New(ByVal valore As Object)
            Value = If(valore Is Nothing OrElse valore Is DBNull.Value, "", valore)
        End Sub

        Public ReadOnly Property Value As Object

        Public ReadOnly Property Contents As String
            Get
                Return Value.ToString
            End Get
        End Property
    End Class

    Public Class Sheet
        Private ReadOnly _tabella As DataTable

        Public Sub New(ByVal tabella As DataTable)
            _tabella = tabella
        End Sub

        Public ReadOnly Property Rows As Integer
            Get
                Return _tabella.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Columns As Integer
            Get
                Return _tabella.Columns.Count
            End Get
        End Property

        ''' <summary>The cell at column and row (both from 0); outside the sheet it is empty.</summary>
        Public Function getCell(ByVal colonna As Integer, ByVal riga As Integer) As Cell
            If riga >= Rows OrElse colonna >= Columns Then Return New Cell(Nothing)
            Return New Cell(_tabella.Rows(riga)(colonna))
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New List(Of Sheet)

        Public Shared Function getWorkbook(ByVal percorso As String) As Workbook
            Dim wb As New Workbook
            Using fs = File.Open(percorso, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using reader = ExcelReaderFactory.CreateReader(fs)
                    Do
                        Dim t As New DataTable
                        For c = 1 To reader.FieldCount
                            t.Columns.Add()
                        Next
                        While reader.Read()
                            Dim valori(reader.FieldCount - 1) As Object
                            For c = 0 To reader.FieldCount - 1
                                valori(c) = reader.GetValue(c)
                            Next
                            t.Rows.Add(valori)
                        End While
                        wb.Sheets.Add(New Sheet(t))
                    Loop While reader.NextResult()
                End Using
            End Using
            Return wb
        End Function

        ''' <summary>Releases the sheets read; the file itself is already closed after reading.</summary>
        Public Sub close()
            Sheets.Clear()
        End Sub
    End Class

End Namespace
