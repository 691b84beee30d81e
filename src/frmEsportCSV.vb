Public Class frmEsportCSV
    Inherits TaresForm

    Public Property DatiExport As DataGridView

End Class
