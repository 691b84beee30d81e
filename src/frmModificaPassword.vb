Public Class frmModificaPassword
    Inherits TaresForm

End Class
