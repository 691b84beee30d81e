''' <summary>
''' Pairs a masked text box with a DateTimePicker. Picking a date or closing the dropdown writes its
''' short date string into the text box, and Text reads and writes the text box, giving an empty
''' string when the trimmed text is just "/  /". Focus on the control moves into the text box, and
''' where the Windows major version is below 6 the picker is narrowed by 15 pixels.
''' </summary>
Public Class cntMaskedDateTimePicker


    Private Sub DateTimePicker1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker1.ValueChanged
        Me.MaskedTextBox1.Text = Me.DateTimePicker1.Value.ToShortDateString

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property Text() As String
        Get
            Dim s As String
            s = Me.MaskedTextBox1.Text.Trim
            If s = "/  /" Then
                Return ""
            End If

            Return Me.MaskedTextBox1.Text
        End Get

        Set(ByVal value As String)
            Me.MaskedTextBox1.Text = value
        End Set

    End Property

    Private Sub MaskedDateTimePicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        If System.Environment.OSVersion.Version.Major < 6 Then
            Me.DateTimePicker1.Width -= 15
        End If


    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)

        MyBase.OnGotFocus(e)
        Me.MaskedTextBox1.Focus()

    End Sub


    Private Sub DateTimePicker1_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePicker1.CloseUp
        Me.MaskedTextBox1.Text = Me.DateTimePicker1.Value.ToShortDateString

    End Sub
End Class
