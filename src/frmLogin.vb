' Login window that fills a municipality-licence list and a licence label on load, then on first
' show may log in automatically from the "/U_", "/P_" and "/L_" values read through
' LicenseManager.ProductLink.GetParams. A login attempt first activates the selected licence and
' initialises the database connections when licences exist, then checks the credentials with
' ControllaUsername and, on success, opens frmMain and hides this form. The form can be dragged by
' the mouse from itself, PictureBox1, Label1 or Label2, using the cliccato and primospostamento
' flags shared by the mouse handlers.
Imports System.Windows.Forms
Public Class frmLogin
    Private esci As Boolean = False
    ''' <summary>
    ''' True between MouseDown and MouseUp; MouseMove moves the form only while this is set.
    ''' </summary>
    Private cliccato As Boolean = False

    ''' <summary>
    ''' True until the first move of a drag captures the cursor-to-form offset; MouseUp sets it back
    ''' for the next drag.
    ''' </summary>
    Private primospostamento = True
    Private offsetControllo As New Point

    Public Sub New()
        InitializeComponent()
        ' MouseMove is attached by hand because frmLogin_MouseMove has no Handles clause; one
        ' handler serves the form and three controls so a drag can start on any of them.
        AddHandler Me.MouseMove, AddressOf frmLogin_MouseMove
        AddHandler PictureBox1.MouseMove, AddressOf frmLogin_MouseMove
        AddHandler Label2.MouseMove, AddressOf frmLogin_MouseMove
        AddHandler Label1.MouseMove, AddressOf frmLogin_MouseMove
    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            InizializzaLicenzeComuni()
            InizializzaInformazioniLicenza()
            ' The form is stored in RisorseGlobali only after both initialisers succeed; any
            ' exception shows the message and exits the application.
            RisorseGlobali.frmLogIn = Me
        Catch ex As Exception
            MessageBox.Show("Si è verificato il seguente errore:" & vbCrLf & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub

    Private Sub frmLogin_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        ' Running on Shown rather than Load means the combo and labels are already filled when an
        ' automatic login uses them.
        AutoLogin()
    End Sub

    Public Sub AutoLogin()
        Dim comuneUtilizzo As String = LicenseManager.ProductLink.GetParams("/L_")
        Dim uname As String
        uname = LicenseManager.ProductLink.GetParams("/U_")
        Dim pwd As String = LicenseManager.ProductLink.GetParams("/P_")
        ' Only a password value starts auto-login; the username is copied as returned, and the
        ' licence is chosen by text only when "/L_" was given.
        If pwd IsNot Nothing Then
            txtUsername.Text = uname
            txtPassword.Text = pwd
            If comuneUtilizzo IsNot Nothing Then
                cmbLicenzaComune.Text = comuneUtilizzo
            End If
            ' Calling the click handler directly gives the same flow as a real click, including
            ' the button disabling.
            btnLogIn_Click(btnLogIn, New EventArgs)
        End If
    End Sub

    Public Sub InizializzaInformazioniLicenza()
        ' With a licence list the label shows the municipality in upper case alone; without one it
        ' is prefixed with "Comune di ".
        If (LicenseManager.ProductConfiguration.Current.ElencoLicenzeComune.Count > 0) Then
            lblInfoLicenza.Text = LicenseManager.License.CurrentSerialInfo.Comune.ToUpper
        Else
            lblInfoLicenza.Text = "Comune di " & LicenseManager.License.CurrentSerialInfo.Comune.ToUpper
        End If

        ' The literals concatenate to "v. 1.5 Build 7".
        lblVersione.Text = "v. " & 1 & "." & 5 & " Build " & 7
    End Sub

    Public Sub InizializzaLicenzeComuni()
        If (LicenseManager.ProductConfiguration.Current.ElencoLicenzeComune.Count > 0) Then
            ' The form grows by 20 pixels only in this branch, where the licence combo and its
            ' label stay visible.
            Me.Height += 20
            For Each comune In LicenseManager.ProductConfiguration.Current.ElencoLicenzeComune
                cmbLicenzaComune.Items.Add(comune)
                ' Set on every pass, so after the loop the first licence is selected and
                ' SelectedItem is not empty at login.
                cmbLicenzaComune.SelectedIndex = 0
            Next
        Else
            cmbLicenzaComune.Visible = False
            lblNomeComune.Visible = False
        End If

    End Sub

    Private Sub btnLogOut_Click(sender As System.Object, e As System.EventArgs) Handles btnLogOut.Click
        Me.Close()
    End Sub

    Private Sub btnLogIn_Click(sender As System.Object, e As System.EventArgs) Handles btnLogIn.Click
        ' Both buttons stay disabled for the whole attempt and are re-enabled afterwards on every
        ' outcome, because the Catch handles any exception.
        btnLogIn.Enabled = False
        btnLogOut.Enabled = False

        Try
            If (LicenseManager.ProductConfiguration.Current.ElencoLicenzeComune.Count > 0) Then
                ' SelectedItem must be a LicenzaComune; Utilizza runs before both database
                ' initialisers.
                DirectCast(cmbLicenzaComune.SelectedItem, LicenseManager.ProductConfiguration.LicenzaComune).Utilizza()
                InizializzaConnessioneDatabase()
                InizializzaConnessioneDatabaseProdotti()
            End If
            ' Both fields are trimmed, so surrounding spaces never reach ControllaUsername.
            If (ControllaUsername(txtUsername.Text.Trim, txtPassword.Text.Trim)) Then
                txtPassword.Clear()
                Dim fMain = New frmMain
                fMain.Show()
                ' The login form is hidden, not closed, once frmMain is shown.
                Me.Visible = False
            Else
                MessageBox.Show("Impossibile effettuare l'accesso" & " Username o Password non validi", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("Si è verificato il seguente errore:" & ex.Message, "Attenzione")
        End Try

        btnLogIn.Enabled = True
        btnLogOut.Enabled = True
    End Sub

    Private Sub frmLogin_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, PictureBox1.MouseDown, Label2.MouseDown, Label1.MouseDown
        cliccato = True
    End Sub

    Private Sub frmLogin_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, PictureBox1.MouseUp, Label2.MouseUp, Label1.MouseUp
        cliccato = False
        primospostamento = True
    End Sub

    Private Sub frmLogin_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs)
        If Not cliccato Then Exit Sub
        If primospostamento Then
            ' Example: with the form at Left 100, Top 50 and the cursor at (130, 60) the offset is
            ' (30, 10); a later cursor at (200, 90) puts the form at (170, 80).
            offsetControllo = New Point(Cursor.Position.X - Me.Left, Cursor.Position.Y - Me.Top)
            primospostamento = False
        End If
        Me.Location = New Point(Cursor.Position.X - offsetControllo.X, Cursor.Position.Y - offsetControllo.Y)
    End Sub

    Private Sub txtPassword_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs)
        If e.KeyData = Keys.Enter Then
            ' Enter reuses the login handler, passing the key event arguments as e.
            btnLogIn_Click(sender, e)
        End If
    End Sub


End Class
