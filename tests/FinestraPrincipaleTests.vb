''' <summary>
''' Tests the main window, the password form and start-up from the command line, each starting from
''' a fresh environment built by Ambiente.Prepara and checking the results through database reads or
''' the forms' own controls. One test changes the password and checks old and new credentials
''' against the database. Others switch the license, which moves the shared Dichiarazioni.DB
''' connection and runs the upgrade there, and dispatch commands through EvadiComando, which opens
''' the explorer form asynchronously. The last ones check how closing differs between exit and
''' logout, and run the real executable as a child process to test the /U_ /P_ /L_ switches.
''' </summary>
Public Class FinestraPrincipaleTests

    <Fact>
    Public Sub CambioPasswordAccettatoERifiutato()
        Ambiente.Prepara()
        ' The result of this check is not asserted here; it is asserted only later, once the two
        ' rejected attempts have been made.
        ControllaUsername("admin", "admin")
        Using frm As New frmModificaPassword
            ' A non-empty return is an error message: here the current password is wrong.
            Assert.NotEqual("", frm.ModificaPassword("sbagliata", "nuova", "nuova"))
            ' Correct current password, but the new one and its confirmation differ, so the change
            ' is also refused.
            Assert.NotEqual("", frm.ModificaPassword("admin", "nuova", "diversa"))
            ' Neither refusal touched the stored password, so the old credentials still work.
            Assert.True(ControllaUsername("admin", "admin"))
            ' An empty string is the only accepted outcome.
            Assert.Equal("", frm.ModificaPassword("admin", "nuova", "nuova"))
        End Using
        ' After the change the old password fails and only the new one logs in.
        Assert.False(ControllaUsername("admin", "admin"))
        Assert.True(ControllaUsername("admin", "nuova"))
    End Sub

    <Fact>
    Public Sub CambioLicenzaSpostaLeConnessioni()
        ' Each Licenza entry is a name and a database path joined by a pipe; Prepara returns the
        ' test folder used in those paths.
        Dim cartella = Ambiente.Prepara("Licenza=Primo|{cartella}/Tares.db" & vbLf & "Licenza=Secondo|{cartella}/Secondo.db")
        Dim secondo = Path.Combine(cartella, "Secondo.db")
        ' The second municipality's database starts as a copy of the first, so it has the same
        ' tables and the same users.
        File.Copy(Path.Combine(cartella, "Tares.db"), secondo)
        Using frm As New frmMain
            ' One menu item per Licenza entry, with the first one checked as the current license.
            frm.InizializzaLicenzeComuni()
            Assert.Equal(2, frm.tlsiLicenza.DropDownItems.Count)
            Assert.True(CType(frm.tlsiLicenza.DropDownItems(0), ToolStripMenuItem).Checked)
            frm.tlsiLicenza.DropDownItems(1).PerformClick()
            ' The connection path is compared in absolute form, so the expected value goes through
            ' GetFullPath too.
            Assert.Equal(Path.GetFullPath(secondo), Dichiarazioni.DB.NomeDataBase)
            Assert.True(CType(frm.tlsiLicenza.DropDownItems(1), ToolStripMenuItem).Checked)
            ' Only one license is checked at a time: selecting the second unchecks the first.
            Assert.False(CType(frm.tlsiLicenza.DropDownItems(0), ToolStripMenuItem).Checked)
            ' The label shows the license name in upper case.
            Assert.Contains("SECONDO", frm.lblLicenzaSelezionata.Text)
        End Using
        ' The upgrade ran on the newly chosen database.
        Assert.Equal(1, Ambiente.Leggi("Secondo", "SELECT * FROM DatabaseInfo").Rows.Count)
    End Sub

    <Fact>
    Public Sub ComandoEsploraDatiApreLaRicercaGiaFatta()
        Ambiente.Prepara()
        ' One taxpayer whose tax code is the one the command will search for.
        Dichiarazioni.DB.ExecQry("INSERT INTO ENT_TARSUAnagraficheContribuenti (CodiceContribuente, CodiceFiscale, Cognome, Nome) VALUES (1, 'RSSMRA80A01H501U', 'ROSSI', 'MARIO')")
        Using frm As New frmMain
            ' Reading Handle creates the window without showing it, so the form can own other
            ' forms and process queued messages.
            Dim h = frm.Handle
            frm.EvadiComando("EsploraDati_CF", "RSSMRA80A01H501U")
            Dim fine = Date.Now.AddSeconds(20)
            ' The explorer opens through the message loop, not inside EvadiComando, so messages
            ' are pumped for up to 20 seconds until an owned form appears.
            While frm.OwnedForms.Length = 0 AndAlso Date.Now < fine
                Application.DoEvents()
            End While
            ' Single fails both when nothing opened in time and when more than one form opened.
            Dim esplora = Assert.IsType(Of frmEsploraGestionaleTarsu)(frm.OwnedForms.Single)
            ' The explorer's tax-code filter is prefilled with the command's argument.
            Assert.Equal("RSSMRA80A01H501U", esplora.txtRIFiltroCodFiscale.Text)
            ' The search ran on the taxpayer tab.
            Assert.Equal("1 elementi visualizzati", esplora.lblRINumeroRisultati.Text)
            ' An unknown or missing command opens nothing.
            frm.EvadiComando(Nothing, Nothing)
            frm.EvadiComando("ALTRO", "x")
            Application.DoEvents()
            ' Still only the explorer opened by the first command.
            Assert.Single(frm.OwnedForms)
            ' The explorer is closed here, since the Using block disposes only the main window.
            esplora.Close()
        End Using
    End Sub

    <Fact>
    Public Sub EsciChiudeLaFinestraELogoutTornaAlLogin()
        Ambiente.Prepara()
        Dim login As New frmLogin
        ' Registered globally so that logout can show the login window again.
        RisorseGlobali.frmLogIn = login
        Dim esci As New frmMain
        ' Load's start-up steps are not under test; showing the window puts it among the open forms.
        RemoveHandler esci.Load, CType([Delegate].CreateDelegate(GetType(EventHandler), esci, "frmMain_Load"), EventHandler)
        esci.Show()
        ' Esci and the close box: Application.Exit closes the window again, which must not call it again.
        esci.Close()
        ' Closing a shown, non-modal window disposes it.
        Assert.True(esci.IsDisposed)
        Dim logout As New frmMain
        ' Close acts only on a form whose handle exists, so the handle is created without showing
        ' the window.
        Dim h = logout.Handle
        ' Hidden first, so that its being visible afterwards proves that logout showed it.
        login.Visible = False
        ' What the logout confirmation sets.
        GetType(frmMain).GetField("Disconnetti", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(logout, True)
        logout.Close()
        Assert.True(login.Visible)
        ' The test disposes the login window itself, since nothing else does.
        login.Dispose()
    End Sub

    <Fact>
    Public Sub AccessoAutomaticoUsaIlComuneDiL()
        Dim cartella = Ambiente.Prepara("Licenza=Primo|{cartella}/Tares.db" & vbLf & "Licenza=Secondo|{cartella}/Secondo.db")
        File.Copy(Path.Combine(cartella, "Tares.db"), Path.Combine(cartella, "Secondo.db"))
        ' Only the second database gets the password seconda, so admin/seconda is a valid login
        ' there alone.
        Ambiente.Leggi("Secondo", "UPDATE Utenti SET Password='seconda'")
        ' Started as a linked product starts it: the login is accepted only on the second municipality's database.
        Dim info As New Diagnostics.ProcessStartInfo("mono", "Tares.exe /U_admin /P_seconda /L_Secondo") With {.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False}
        Using programma = Diagnostics.Process.Start(info)
            Dim fine = Date.Now.AddSeconds(60)
            ' The DatabaseInfo table appears in the second database only after login and upgrade;
            ' the test polls every half second, for up to 60 seconds.
            While Ambiente.Leggi("Secondo", "SELECT name FROM sqlite_master WHERE name='DatabaseInfo'").Rows.Count = 0 AndAlso Date.Now < fine
                Threading.Thread.Sleep(500)
            End While
            ' The program stays open after login, so it is killed once the check is done or time
            ' is up.
            programma.Kill()
        End Using
        Assert.Equal(1, Ambiente.Leggi("Secondo", "SELECT * FROM DatabaseInfo").Rows.Count)
    End Sub

End Class
