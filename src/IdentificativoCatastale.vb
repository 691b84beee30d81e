''' <summary>
''' Supplies a database password by querying the current product settings on every read, and holds
''' an identifier made of five string parts that the constructor sets in one call; only the
''' Subalterno part is changed on the way out, passing through Fn.RimuoviZeroIniziale with -1.
''' </summary>
Public Class Gallarex
    ' Read from the settings (Password.Gallarex), not written into the program.
    Public Shared ReadOnly Property PasswordDB As String
        Get
            Return LicenseManager.ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Gallarex).DatabasePassword
        End Get
    End Property
End Class
Public Class IdentificativoCatastale
    Public Property Sezione As String
    Public Property Foglio As String
    Public Property Numero As String
    Public Property Denominatore As String
    Public Property Subalterno As String
        Get
            Return Fn.RimuoviZeroIniziale(CStr(mSubalterno), -1)
        End Get
        Set(value As String)
            mSubalterno = value
        End Set
    End Property
    ''' <summary>
    ''' Declared as Object but only written by the Subalterno setter, so it holds a String or
    ''' Nothing.
    ''' </summary>
    Private mSubalterno As Object

    Public Sub New(ByVal sez As String, ByVal fog As String, ByVal num As String, ByVal den As String, ByVal suba As String)
        Sezione = sez
        Foglio = fog
        Numero = num
        Denominatore = den
        Subalterno = suba
    End Sub
 
End Class
