Public Class frmImportCatasto
    Inherits TaresForm

End Class
