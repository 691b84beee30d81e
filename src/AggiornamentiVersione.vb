' Brings database schemas up to date using version numbers kept in the one-row table DatabaseInfo,
' which GetDatabaseVersionInfo creates with both columns at 1 whenever reading it fails. Applica
' runs the older release steps only for Versione 1 or lower, and ApplicaPrimaLogin creates
' WriteTest only for VersionePrimaLogin 6 or lower; each then stamps its own column as 7. The
' release steps change the schema only when a probe query throws.
Imports System.Data.Common

Public Class AggiornamentiVersione

    Public Shared Sub Applica()
        Dim VersioneDB As Integer = GetDatabaseVersionInfo()

        ' A database whose DatabaseInfo row was just created reads as 1, so it gets the old
        ' release steps; a stored 5, for instance, skips them and is only restamped below.
        If VersioneDB <= 1 Then
            ApplicaVecchieRelease()
        End If

        ' Stamps the current level so the next run skips this work; a stored 7 causes no write at
        ' all.
        If VersioneDB <> 7 Then
            Dichiarazioni.DB.ExecQry("UPDATE DatabaseInfo SET Versione=" & Dichiarazioni.DB.fNum(7))
        End If
    End Sub

    Public Shared Sub ApplicaPrimaLogin()

        Dim VersionePrimaLogin As Integer = GetDatabaseVersionInfo(True)
        ' Reads the separate VersionePrimaLogin counter, so this step advances independently of
        ' Applica; a fresh database reads 1 here and gets the write-test table.
        If VersionePrimaLogin <= 6 Then
            ApplicaControlloScritturaDatabase()
        End If

        If VersionePrimaLogin <> 7 Then
            Dichiarazioni.DB.ExecQry("UPDATE DatabaseInfo SET VersionePrimaLogin=" & Dichiarazioni.DB.fNum(7))
        End If


    End Sub

    ''' <summary>
    ''' Returns the chosen column from the first row of DatabaseInfo. Any exception, such as a
    ''' missing table or no row, falls into the handler, which builds the table and reports version
    ''' 1 to either caller.
    ''' </summary>
    Public Shared Function GetDatabaseVersionInfo(Optional ByVal PrimaLogin As Boolean = False) As Integer
        Try

            Dim tbl As DataTable = Nothing


            Dichiarazioni.DB.ExecQry("SELECT Versione,VersionePrimaLogin FROM DatabaseInfo", tbl)

            If PrimaLogin Then
                Return tbl.Rows(0)("VersionePrimaLogin")
            Else
                Return tbl.Rows(0)("Versione")

            End If


        Catch ex As Exception
            CreateDatabaseVersionInfo()
            Return 1
        End Try
    End Function

    Public Shared Sub CreateDatabaseVersionInfo()
        Dim Qry As String
        Qry = "CREATE TABLE `DatabaseInfo`("
        Qry &= " `Versione` INTEGER, "
        Qry &= " `VersionePrimaLogin` INTEGER "
        Qry &= " )"
        Dichiarazioni.DB.ExecQry(Qry)

        Qry = " INSERT INTO DatabaseInfo(Versione,VersionePrimaLogin)  VALUES (1,1) "
        Dichiarazioni.DB.ExecQry(Qry)
    End Sub

    Public Shared Sub ApplicaControlloScritturaDatabase()

        Dim Qry As String

        Qry = " CREATE TABLE `WriteTest` ( "
        Qry &= " `WriteHere` INTEGER "
        Qry &= " ) "
        Dichiarazioni.DB.ExecQry(Qry)

        Qry = " INSERT INTO WriteTest(WriteHere) VALUES(1)"
        Dichiarazioni.DB.ExecQry(Qry)

    End Sub

    ''' <summary>
    ''' Runs the release steps in date order, then the DatiNuovi changes; each step decides by its
    ''' own probe query whether to act, so a partly upgraded database receives only the missing
    ''' parts.
    ''' </summary>
    Public Shared Sub ApplicaVecchieRelease()
        ApplicaRelease201301()
        ApplicaRelease201302()
        ApplicaDatiNuovi()

    End Sub

    Public Shared Sub ApplicaDatiNuovi()
        Dim Qry As String
        Dim Tbl As New DataTable
        ' Uses the DatiNuovi table on DBTarsu as the marker: if selecting from it throws, the
        ' whole group runs, widening two Repertorio columns, creating three tables and adding the
        ' atto identifier columns.
        Try
            Qry = " SELECT *  FROM  DatiNuovi"
            Dichiarazioni.DBTarsu.ExecQry(Qry, Tbl)
        Catch ex As Exception

            Qry = "ALTER TABLE Repertorio ALTER COLUMN Numero varchar(12) NULL"
            Dichiarazioni.DBTarsu.ExecQry(Qry)


            Qry = "ALTER TABLE Repertorio ALTER COLUMN Raccolta varchar(12) NULL"
            Dichiarazioni.DBTarsu.ExecQry(Qry)

            Qry = " CREATE TABLE `DatiNuovi` ("
            Qry &= " `IDImport` long, "
            Qry &= " `SuperficieTotale` long, "
            Qry &= " `SuperficieConvenzionale` long, "
            Qry &= " `DataInizioValidita` varchar(8), "
            Qry &= " `DataFineValidita` varchar(8), "
            Qry &= " `DataCertificazione` varchar(8), "
            Qry &= " `CodiceStradaComunale` varchar(255), "
            Qry &= " `DatiNuovi_Id` varchar(255), "
            Qry &= " `Uiu_Id` varchar(255) "
            Qry &= " )"
            Dichiarazioni.DBTarsu.ExecQry(Qry)

            Qry = " CREATE TABLE `Provvedimento` ("
            Qry &= " `IDImport` long, "
            Qry &= " `Data` varchar(8), "
            Qry &= " `Protocollo` varchar(255), "
            Qry &= " `DatiNuovi_Id` varchar(255) "
            Qry &= " )"
            Dichiarazioni.DBTarsu.ExecQry(Qry)

            Qry = " CREATE TABLE `CodiceStradaNazionale` ("
            Qry &= " `IDImport` long, "
            Qry &= " `Comune` varchar(4), "
            Qry &= " `ProgStrada` varchar(20), "
            Qry &= " `DatiNuovi_Id` varchar(255) "
            Qry &= " )"
            Dichiarazioni.DBTarsu.ExecQry(Qry)

            Qry = " ALTER TABLE DatiAtto ADD COLUMN DatiAtto_Id VarChar(255),Pf_id VarChar(255),Pnf_Id VarChar(255) "
            Dichiarazioni.DBTarsu.ExecQry(Qry)

            Qry = " ALTER TABLE Repertorio ADD COLUMN DatiAtto_Id VarChar(255) "
            Dichiarazioni.DBTarsu.ExecQry(Qry)

        End Try
    End Sub

    Public Shared Sub ApplicaRelease201302()
        Dim Qry As String

        ' Probe on the main DB rather than DBTarsu: the SELECT throws when the column is absent,
        ' and only then is it added.
        Try
            Qry = "SELECT CodiceStradario FROM ENT_TARSUOggetti"
            Dichiarazioni.DB.ExecQry(Qry)
        Catch ex As Exception
            Qry = "ALTER TABLE ENT_TARSUOggetti ADD COLUMN [CodiceStradario] VARCHAR(50) "
            Dichiarazioni.DB.ExecQry(Qry)
        End Try
    End Sub

    Public Shared Sub ApplicaRelease201301()
        Dim Qry As String

        ' A missing fIDStrada column on DBTarsu means this release was never applied, so the
        ' column and the stradario metrics table are created together.
        Try
            Qry = "SELECT fIDStrada FROM Indirizzo"
            Dichiarazioni.DBTarsu.ExecQry(Qry)
        Catch ex As Exception
            Qry = "ALTER TABLE Indirizzo ADD COLUMN [fIDStrada] INTEGER "
            Dichiarazioni.DBTarsu.ExecQry(Qry)

            Qry = "CREATE TABLE `STRD_StradarioDatiMetrici` ( " & _
            "         `IDStrada` INTEGER  ," & _
            "         `Specifica` VARCHAR(50)  ," & _
            "         `Denominazione` VARCHAR(255)  ," & _
            "         `fIDStradaUnione` INTEGER  ," & _
            "         `NumeroSomiglianze` INTEGER  ," & _
            "         `SomiglianzeAzzerateUtente` VARCHAR(1)  ," & _
            "         `StradaPredefinita` VARCHAR(1)  ," & _
            "         `Sugg_Sez` VARCHAR(50)  ," & _
            "         `Sugg_Fog` VARCHAR(50)  ," & _
            "         `Sugg_Num` VARCHAR(50)  ," & _
            "         `Sugg_Occorrenze` INTEGER  ," & _
            "         `CodStradaEnte` VARCHAR(50))"
            Dichiarazioni.DBTarsu.ExecQry(Qry)

        End Try
    End Sub
End Class
