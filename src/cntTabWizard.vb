Public Class cntTabWizard
    Protected Overrides Sub OnKeyDown(ByVal ke As System.Windows.Forms.KeyEventArgs)
        ' Ctrl+Tab, Ctrl+PageDown and Ctrl+PageUp are swallowed. The base handler is never called,
        ' so KeyDown subscribers see no keys.
        If ke.KeyCode = Keys.Tab AndAlso (ke.KeyData And Keys.Control) <> 0 Then
            ke.Handled = True
        End If
        If ke.KeyCode = Keys.Next AndAlso (ke.KeyData And Keys.Control) <> 0 Then
            ke.Handled = True
        End If
        If ke.KeyCode = Keys.Prior AndAlso (ke.KeyData And Keys.Control) <> 0 Then
            ke.Handled = True
        End If
    End Sub

End Class
