' Stand-in for the maker's form-restyling helper: it applies one plain standard look.
Public Class InterfaceChanger

    Public Enum FormTypes
        Standard
    End Enum

    Public Shared Sub SetInterface(ByVal form As Form, ByVal tipo As FormTypes)
        form.BackColor = SystemColors.Control
        ' Mono draws no cell text in grid rows lower than 18 pixels, and it makes a bound grid's
        ' columns anew when the grid's window is made (a grid on a tab page shown later), losing the
        ' column set-up: every grid gets its window at once.
        For Each grd In Controlli(form).OfType(Of DataGridView)()
            grd.RowTemplate.Height = Math.Max(grd.RowTemplate.Height, 18)
            Dim finestra As IntPtr = grd.Handle
        Next
    End Sub

    Private Shared Iterator Function Controlli(ByVal padre As Control) As IEnumerable(Of Control)
        For Each c As Control In padre.Controls
            Yield c
            For Each figlio In Controlli(c)
                Yield figlio
            Next
        Next
    End Function

End Class
