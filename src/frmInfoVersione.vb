Public Class frmInfoVersione
    Inherits TaresForm

End Class
