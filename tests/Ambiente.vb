Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the five SQLite databases from the shipped schema in a new temp folder, writes the
''' settings file beside the tests and opens the connections the way the program's start does.
''' </summary>
Public Module Ambiente

    Public ReadOnly CartellaSchema As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "Database"))

    Public Property Cartella As String

    Public Function Prepara(Optional ByVal altreImpostazioni As String = "") As String
        Cartella = Path.Combine(Path.GetTempPath(), "tares-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        Dim ini As New List(Of String) From {"Comune=Comune di Prova", "NomeDatabase=" & CreaDatabase("Tares"), "PathFile=" & Cartella}
        For Each prodotto In {"Tarsu", "Catasto", "Docfa", "Gallarex"}
            ini.Add("Connessione." & prodotto & "=" & CreaDatabase(prodotto))
        Next
        If altreImpostazioni <> "" Then ini.AddRange(altreImpostazioni.Replace("{cartella}", Cartella).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        File.WriteAllLines(LicenseManager.ProductConfiguration.NomeFile, ini)
        LicenseManager.ProductConfiguration.Init()
        Dichiarazioni.InizializzaConnessioneDatabase()
        Dichiarazioni.InizializzaConnessioneDatabaseProdotti()
        Return Cartella
    End Function

    ''' <summary>Creates a database file from src/Database/&lt;nome&gt;.sql and returns its path.</summary>
    Public Function CreaDatabase(ByVal nome As String) As String
        Dim file = Path.Combine(Cartella, nome & ".db")
        Using conn As New SqliteConnection("Data Source=" & file)
            conn.Open()
            Using cmd = conn.CreateCommand()
                cmd.CommandText = IO.File.ReadAllText(Path.Combine(CartellaSchema, nome & ".sql"))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return file
    End Function

    ''' <summary>Runs a query on a test database file directly, outside the program's classes.</summary>
    Public Function Leggi(ByVal nome As String, ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using conn As New SqliteConnection("Data Source=" & Path.Combine(Cartella, nome & ".db"))
            conn.Open()
            Using da As New SqliteDataAdapter(sql, conn)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

End Module
