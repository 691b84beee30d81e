' Stand-in for the maker's backup dialog: it copies the product's database file into a folder
' that the user picks, under a name carrying the date.
Imports System.IO

Namespace Backup

    Public Class frmBackup
        Inherits Form

        Private _tipo As LicenseManager.ProductInfo.ProductType
        Private ReadOnly txtCartella As New TextBox With {.Left = 12, .Top = 30, .Width = 360}

        Public Sub New()
            Text = "Backup Database"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(470, 100)
            Dim sfoglia As New Button With {.Text = "Sfoglia...", .Left = 380, .Top = 28}
            Dim btnEsegui As New Button With {.Text = "Esegui backup", .Left = 280, .Top = 62, .Width = 100}
            AddHandler sfoglia.Click, Sub()
                                          Using dlg As New FolderBrowserDialog
                                              If dlg.ShowDialog(Me) = DialogResult.OK Then txtCartella.Text = dlg.SelectedPath
                                          End Using
                                      End Sub
            AddHandler btnEsegui.Click, Sub()
                                         Try
                                             MessageBox.Show("Backup eseguito in:" & vbCrLf & Esegui(txtCartella.Text), "Backup", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                             Close()
                                         Catch ex As Exception
                                             MessageBox.Show(ex.Message, "Backup", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                         End Try
                                     End Sub
            Controls.AddRange({New Label With {.Text = "Cartella di destinazione:", .Left = 12, .Top = 8, .Width = 300, .Height = 18}, txtCartella, sfoglia, btnEsegui})
        End Sub

        Public Sub Init(ByVal tipo As LicenseManager.ProductInfo.ProductType)
            _tipo = tipo
        End Sub

        ''' <summary>Copies the database file into the folder and returns the copy's path.</summary>
        Public Function Esegui(ByVal cartella As String) As String
            If cartella = "" OrElse Not Directory.Exists(cartella) Then Throw New DirectoryNotFoundException("Scegliere una cartella esistente.")
            Dim origine = LicenseManager.ProductConnection.GetProductConnection(_tipo)
            Dim copia = Path.Combine(cartella, Path.GetFileNameWithoutExtension(origine) & "_" & Date.Now.ToString("yyyyMMdd_HHmmss") & Path.GetExtension(origine))
            File.Copy(origine, copia)
            Return copia
        End Function
    End Class

End Namespace
