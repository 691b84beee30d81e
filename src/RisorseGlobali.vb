Public Class RisorseGlobali

    Public Const ID_PRODOTTO As String = "9"
    'Info
    Public Const TELEFONO_ASSISTENZA As String = "0123456789"
    Public Const NOME_ASSISTENZA As String = "MISANOR"

    'Contatore release
    Public Const RELEASE As Integer = 1
    ''' <summary>
    ''' Read together with RELEASE and BUILD, giving 1.5.7 here. The schema level written to
    ''' DatabaseInfo is a separate literal.
    ''' </summary>
    Public Const VERSIONE As Integer = 5
    Public Const BUILD As Integer = 7

    Public Const MAIL_ASSISTENZA As String = "segreteria@assistenza.example"

    Public Const URL_SUGGERIMENTI As String = "http://assistenza.example/index.php?option=com_resource&view=article&article=19143&Itemid=353"

    '''''Uniformiamo tutte le form autenticate del prodotto al form di identificazione principale
    Public Shared Property frmLogIn As Form

End Class
