''' <summary>
''' Pairs a display text with two string values; toString returns Testo, so code that converts an
''' item to text shows Testo rather than Valore or Valore2.
''' </summary>
Public Class ElementoLista

    Private mTesto As String
    Public Property Testo() As String
        Get
            Return mTesto
        End Get
        Set(ByVal value As String)
            mTesto = value
        End Set
    End Property

    Private mValore As String
    Public Property Valore() As String
        Get
            Return mValore
        End Get
        Set(ByVal value As String)
            mValore = value
        End Set
    End Property

    Private mValore2 As String
    Public Property Valore2() As String
        Get
            Return mValore2
        End Get
        Set(ByVal value As String)
            mValore2 = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves Valore2 as Nothing; it can be set only through its property.
    ''' </summary>
    Public Sub New(ByVal testo As String, ByVal valore As String)
        Me.Testo = testo
        Me.Valore = valore
    End Sub

    ''' <summary>
    ''' Returns Nothing when Testo was never set, as after the parameterless constructor.
    ''' </summary>
    Public Overrides Function toString() As String
        Return Me.Testo
    End Function

End Class
