Public Class frmImportDatiMetriciTarsu
    Inherits TaresForm

End Class
