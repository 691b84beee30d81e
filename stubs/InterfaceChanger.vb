' Stand-in for the maker's form-restyling helper: it applies one plain standard look.
Public Class InterfaceChanger

    Public Enum FormTypes
        Standard
    End Enum

    Public Shared Sub SetInterface(ByVal form As Form, ByVal tipo As FormTypes)
        form.BackColor = SystemColors.Control
    End Sub

End Class
