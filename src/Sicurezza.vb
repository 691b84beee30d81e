Imports Orm.Data
Imports System.Data.Common

Public Class Sicurezza

    ''' <summary>
    ''' Shared, so one pair of credentials is kept for the whole process.
    ''' </summary>
    Private Shared _Username As String
    Private Shared _Password As String

    ''' <summary>
    ''' True when any Utenti row matches both values; only then are they stored in Username and
    ''' Password, so a failed check keeps the previous pair.
    ''' </summary>
    Public Shared Function ControllaUsername(ByVal user As String, ByVal psw As String) As Boolean

        Dim dt1 As New DataTable

        DB.ExecQry("SELECT * FROM Utenti WHERE Username=" & DB.fStr(user) & " AND Password=" & DB.fStr(psw), dt1)

        If dt1.Rows.Count > 0 Then
            Username = user
            Password = psw
            Return True
        End If

        Return False

    End Function

    Public Shared Property Username() As String
        Get
            Return _Username
        End Get
        Set(ByVal value As String)
            _Username = value
        End Set
    End Property


    Public Shared Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property


    ''' <summary>
    ''' The UPDATE changes a row only if pwd is the current password; otherwise nothing changes and
    ''' nothing reports it.
    ''' </summary>
    Public Shared Sub CambiaPassword(ByVal user As String, ByVal pwd As String, ByVal nuovapwd As String)

        Dim strSQL As String

        strSQL = "UPDATE Utenti SET Password=" & DB.fStr(nuovapwd) & " WHERE Username=" & DB.fStr(user) & " AND Password=" & DB.fStr(pwd)
        DB.ExecQry(strSQL)

    End Sub
End Class
