Namespace My

    Partial Friend Class MyApplication

        ''' <summary>Loads the configuration and opens the five connections, then shows frmLogin.</summary>
        Protected Overrides Sub OnCreateMainForm()
            LicenseManager.ProductConfiguration.Init()
            Dichiarazioni.InizializzaConnessioneDatabase()
            Dichiarazioni.InizializzaConnessioneDatabaseProdotti()
            Me.MainForm = Global.Tares.My.MyProject.Forms.frmLogin
        End Sub

    End Class

End Namespace
