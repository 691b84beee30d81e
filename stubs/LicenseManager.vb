' Stand-in for the maker's product configuration library (LicenseManager). It keeps the settings
' in one file beside the program, Tares.ini (lines "Chiave=Valore"), and checks no licence key.
' Keys: Comune, NomeDatabase, PathFile, CartellaAggiornamenti, Licenza (NomeComune|file, one line
' each), Connessione.<prodotto>, Password.<prodotto>, Collegamento.<prodotto>.
Imports System.IO

Namespace LicenseManager

    Public Class ProductInfo
        Public Enum ProductType
            Tares
            Tarsu
            Catasto
            Docfa
            Gallarex
            Civilia
            LeggiTarsu
            LeggiCatasto
            LeggiDocfa
            GePra
            DATIMETRICI ' the metric-data product, Tarsu under another name
        End Enum

        Public Property Tipo As ProductType

        Public ReadOnly Property DatabasePassword As String
            Get
                Return ProductConfiguration.Current.Valore("Password." & Tipo.ToString)
            End Get
        End Property
    End Class

    Public Class SerialInfo
        Public ReadOnly Property Comune As String
            Get
                Return ProductConfiguration.Current.Valore("Comune")
            End Get
        End Property
    End Class

    Public Class License
        Public Shared ReadOnly Property CurrentSerialInfo As New SerialInfo
        Public Shared ReadOnly Property CurrentProductInfo As New ProductInfo With {.Tipo = ProductInfo.ProductType.Tares}
    End Class

    Public Class ProductSettings
        Public Shared ReadOnly Property Current As New ProductSettings

        Public Function GetProductInfo(ByVal tipo As ProductInfo.ProductType) As ProductInfo
            Return New ProductInfo With {.Tipo = tipo}
        End Function
    End Class

    Public Class ProductConfiguration

        Public Class LicenzaComune
            Public Property NomeComune As String
            Public Property NomeDataBase As String

            ''' <summary>Makes this municipality's database the main one for the connections set up next.</summary>
            Public Sub Utilizza()
                Current.LicenzaUtilizzata = Me
                Current.NomeDatabase = NomeDataBase
            End Sub

            Public Overrides Function ToString() As String
                Return NomeComune
            End Function
        End Class

        Private Shared _Current As ProductConfiguration
        Private ReadOnly _valori As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Property NomeDatabase As String
        Public Property LicenzaUtilizzata As LicenzaComune
        Public ReadOnly Property ElencoLicenzeComune As New List(Of LicenzaComune)

        Public Shared ReadOnly Property NomeFile As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tares.ini")
            End Get
        End Property

        Public Shared ReadOnly Property Current As ProductConfiguration
            Get
                If _Current Is Nothing Then Init()
                Return _Current
            End Get
        End Property

        ''' <summary>(Re)reads the settings file.</summary>
        Public Shared Sub Init()
            Dim cfg As New ProductConfiguration
            If File.Exists(NomeFile) Then
                For Each riga In File.ReadAllLines(NomeFile)
                    Dim p = riga.IndexOf("="c)
                    If p <= 0 OrElse riga.TrimStart.StartsWith(";") Then Continue For
                    Dim chiave = riga.Substring(0, p).Trim, valore = riga.Substring(p + 1).Trim
                    If chiave.Equals("Licenza", StringComparison.OrdinalIgnoreCase) Then
                        Dim parti = valore.Split("|"c)
                        cfg.ElencoLicenzeComune.Add(New LicenzaComune With {.NomeComune = parti(0), .NomeDataBase = PercorsoCompleto(parti(parti.Length - 1))})
                    Else
                        cfg._valori(chiave) = valore
                    End If
                Next
            End If
            cfg.NomeDatabase = PercorsoCompleto(cfg.Valore("NomeDatabase"))
            _Current = cfg
        End Sub

        ''' <summary>A relative path in the settings is taken from the program's folder.</summary>
        Public Shared Function PercorsoCompleto(ByVal percorso As String) As String
            If percorso = "" Then Return ""
            Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, percorso))
        End Function

        Public Function Valore(ByVal chiave As String) As String
            Dim v As String = Nothing
            If _valori.TryGetValue(chiave, v) Then Return v
            Return ""
        End Function

        Public Sub Imposta(ByVal chiave As String, ByVal valore As String)
            _valori(chiave) = valore
        End Sub

        Public ReadOnly Property PathFile As String
            Get
                Return PercorsoCompleto(Valore("PathFile"))
            End Get
        End Property

        ''' <summary>Writes the settings back to the file; the licence lines are kept as they are.</summary>
        Public Sub Salva()
            Dim righe As New List(Of String)
            For Each kv In _valori
                righe.Add(kv.Key & "=" & kv.Value)
            Next
            For Each lic In ElencoLicenzeComune
                righe.Add("Licenza=" & lic.NomeComune & "|" & lic.NomeDataBase)
            Next
            File.WriteAllLines(NomeFile, righe)
        End Sub
    End Class

    Public Class ProductConnection
        Public Shared Function GetProductConnection(ByVal tipo As ProductInfo.ProductType) As String
            If tipo = ProductInfo.ProductType.Tares Then Return ProductConfiguration.Current.NomeDatabase
            If tipo = ProductInfo.ProductType.DATIMETRICI Then tipo = ProductInfo.ProductType.Tarsu
            Return ProductConfiguration.PercorsoCompleto(ProductConfiguration.Current.Valore("Connessione." & tipo.ToString))
        End Function

        ''' <summary>A product is connected when its database file exists.</summary>
        Public Shared Function ProductConnectionIsValid(ByVal tipo As ProductInfo.ProductType) As Boolean
            Dim nome = GetProductConnection(tipo)
            Return nome <> "" AndAlso File.Exists(nome)
        End Function
    End Class

    Public Class ProductLink

        Public Class Azione
            Public Property Comando As String
            Public ReadOnly Property Parametri As New List(Of String)
        End Class

        ''' <summary>The value of the command-line argument that starts with the prefix, or Nothing.</summary>
        Public Shared Function GetParams(ByVal prefisso As String) As String
            For Each arg In Environment.GetCommandLineArgs().Skip(1)
                If arg.StartsWith(prefisso, StringComparison.OrdinalIgnoreCase) Then Return arg.Substring(prefisso.Length)
            Next
            Return Nothing
        End Function

        Public Shared Function GetProductLink(ByVal tipo As ProductInfo.ProductType) As String
            Return ProductConfiguration.PercorsoCompleto(ProductConfiguration.Current.Valore("Collegamento." & tipo.ToString))
        End Function

        ''' <summary>
        ''' Starts the linked product's program with the user, the password and the action:
        ''' /U_user /P_password /C_comando /A_param1|param2|...
        ''' </summary>
        Public Shared Sub SendAction(ByVal tipo As ProductInfo.ProductType, ByVal azione As Azione, ByVal utente As String, ByVal password As String)
            Dim args = {"/U_" & utente, "/P_" & password, "/C_" & azione.Comando, "/A_" & String.Join("|", azione.Parametri)}
            Process.Start(GetProductLink(tipo), String.Join(" ", args.Select(Function(a) """" & a & """")))
        End Sub
    End Class

    ''' <summary>A plain dialog that edits some settings keys and saves them on OK.</summary>
    Public Class frmImpostazioni
        Inherits Form

        Private ReadOnly _campi As New Dictionary(Of String, TextBox)

        Protected Sub New(ByVal titolo As String, ByVal chiavi As IEnumerable(Of String))
            Text = titolo
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Dim y = 12
            For Each chiave In chiavi
                Controls.Add(New Label With {.Text = chiave, .Left = 12, .Top = y + 3, .Width = 190})
                Dim txt As New TextBox With {.Left = 205, .Top = y, .Width = 380, .Text = ProductConfiguration.Current.Valore(chiave)}
                Controls.Add(txt)
                _campi(chiave) = txt
                y += 28
            Next
            Dim ok As New Button With {.Text = "OK", .Left = 420, .Top = y + 8, .DialogResult = DialogResult.OK}
            Dim annulla As New Button With {.Text = "Annulla", .Left = 505, .Top = y + 8, .DialogResult = DialogResult.Cancel}
            AddHandler ok.Click, Sub()
                                     For Each kv In _campi
                                         ProductConfiguration.Current.Imposta(kv.Key, kv.Value.Text.Trim)
                                     Next
                                     ProductConfiguration.Current.Salva()
                                 End Sub
            Controls.AddRange({ok, annulla})
            AcceptButton = ok
            CancelButton = annulla
            ClientSize = New Size(600, y + 45)
        End Sub
    End Class

    Public Class frmConfigurazione
        Inherits frmImpostazioni
        Public Sub New()
            MyBase.New("Configurazione iniziale", {"Comune", "NomeDatabase", "PathFile", "CartellaAggiornamenti"})
        End Sub
    End Class

    Public Class frmConfigureConnection
        Inherits frmImpostazioni
        Public Sub New()
            MyBase.New("Configurazione connessione prodotti", {"Connessione.Tarsu", "Connessione.Catasto", "Connessione.Docfa", "Connessione.Gallarex"})
        End Sub
    End Class

    Public Class frmConfigureLink
        Inherits frmImpostazioni
        Public Sub New()
            MyBase.New("Configurazione collegamento prodotti", {"Collegamento.LeggiTarsu", "Collegamento.LeggiCatasto", "Collegamento.LeggiDocfa", "Collegamento.GePra"})
        End Sub
    End Class

End Namespace
