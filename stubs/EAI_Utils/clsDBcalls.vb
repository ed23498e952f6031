' Replacement for the database helper of the EAI_Utils library, which can't be had. The callers
' pass SQL Server's procedure-call shorthand ("name 'a' , 'b'"); here the first word names a
' PostgreSQL set-returning function and the rest is its argument list.
Public Class clsDBcalls

    ' Uses the application's connection string ConDB_APS.
    Public Function funReturnDataSet(ByVal strSql As String) As DataSet
        Return funReturnDataSet(Configuration.ConfigurationManager.ConnectionStrings("ConDB_APS").ToString(), strSql)
    End Function

    ' Returns the filled DataSet, or Nothing after logging the error.
    Public Function funReturnDataSet(ByVal strConnection As String, ByVal strSql As String) As DataSet
        Try
            Dim procedureCall As String = strSql.Trim()
            Dim nameEnd As Integer = procedureCall.IndexOf(" "c)
            If nameEnd < 0 Then nameEnd = procedureCall.Length
            Dim query As String = "SELECT * FROM " & procedureCall.Substring(0, nameEnd) & "(" & procedureCall.Substring(nameEnd) & ")"
            Dim ds As New DataSet
            Using connection As New Npgsql.NpgsqlConnection(strConnection)
                Dim adapter As New Npgsql.NpgsqlDataAdapter(query, connection)
                adapter.Fill(ds)
            End Using
            Return ds
        Catch ex As Exception
            Dim log As New clsLog4Net
            log.LogInfo("funReturnDataSet ~ " & strSql & " - " & ex.Message)
            Return Nothing
        End Try
    End Function

End Class
