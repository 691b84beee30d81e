''' <summary>
''' On load, applies InterfaceChanger's standard interface to every form derived from this one
''' except when the runtime type is exactly frmLogin; exceptions are swallowed so loading continues.
''' </summary>
Public Class TaresForm

    Private Sub TaresForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim tp As Type = Me.GetType()
            Select Case tp
                Case GetType(frmLogin)
                    Exit Sub
                Case Else
                    InterfaceChanger.SetInterface(Me, InterfaceChanger.FormTypes.Standard)

            End Select

        Catch ex As Exception

        End Try
    End Sub
End Class
