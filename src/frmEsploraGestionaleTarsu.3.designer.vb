Partial Class frmEsploraGestionaleTarsu
    Inherits TaresForm

End Class
