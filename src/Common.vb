Imports System.Configuration
Imports Npgsql

Namespace Passwordstate

    Public Class SystemSetting

        ' The system-wide policy; no rows when no policy text is set.
        Public Shared Function QueryUserAcceptancePolicy() As DataTable
            Dim dt As New DataTable
            Using conn = Common.OpenConnection(), cmd As New NpgsqlCommand("SELECT UserAcceptancePolicy FROM SystemSettings WHERE COALESCE(UserAcceptancePolicy, '') <> ''", conn)
                dt.Load(cmd.ExecuteReader())
            End Using
            Return dt
        End Function

    End Class

    Public Class Common

        Friend Shared Function OpenConnection() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
            conn.Open()
            Return conn
        End Function

        ' The stored CSS styling as a style element for the page's head; empty when none is stored.
        Public Shared Function ReturnCSSStyling() As String
            Using conn = OpenConnection(), cmd As New NpgsqlCommand("SELECT CSSStyling FROM SystemSettings", conn)
                Dim css As String = TryCast(cmd.ExecuteScalar(), String)
                If String.IsNullOrEmpty(css) Then Return ""
                Return "<style type=""text/css"">" & css & "</style>"
            End Using
        End Function

        ' Records that the signed-in user accepted the policy.
        Public Shared Sub UAPAccepted()
            Using conn = OpenConnection(), cmd As New NpgsqlCommand("INSERT INTO UAPAcceptances (UserName, AcceptedDate) VALUES (@UserName, @AcceptedDate)", conn)
                cmd.Parameters.AddWithValue("UserName", If(HttpContext.Current.User?.Identity.Name, ""))
                cmd.Parameters.AddWithValue("AcceptedDate", DateTime.Now)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
