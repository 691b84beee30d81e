Public Class cntTabWizard
    Protected Overrides Sub OnKeyDown(ByVal ke As System.Windows.Forms.KeyEventArgs)
        ' Ctrl+Tab, Ctrl+PageDown and Ctrl+PageUp are swallowed. All other keys are passed
        ' to the base handler, so KeyDown subscribers still see them.
        If ke.KeyCode = Keys.Tab AndAlso (ke.KeyData And Keys.Control) <> 0 Then
            ke.Handled = True
        End If
        If ke.KeyCode = Keys.Next AndAlso (ke.KeyData And Keys.Control) <> 0 Then
            ke.Handled = True
        End If
        If ke.KeyCode = Keys.Prior AndAlso (ke.KeyData And Keys.Control) <> 0 Then
            ke.Handled = True
        End If
        If Not ke.Handled Then
            MyBase.OnKeyDown(ke)
        End If
    End Sub

End Class
