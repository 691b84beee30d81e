Public Class frmInfo
    Inherits TaresForm

End Class
