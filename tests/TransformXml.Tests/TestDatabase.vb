' Puts a test's own rows into the database that db/setup.sh made, values as parameters.
Module TestDatabase

    Public Sub Execute(sql As String, ParamArray values() As Object)
        Using connection As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("ConDB_APS").ToString())
            connection.Open()
            Using command As New Npgsql.NpgsqlCommand(sql, connection)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Replaces the sender's mapping rows with the given process_name / process_value pairs, in order.
    Public Sub SetMapping(sender As String, schemaType As String, action As String, ParamArray nameValuePairs() As String)
        Execute("DELETE FROM eai_transformation_mapping WHERE sender = @p0", sender)
        For i = 0 To nameValuePairs.Length - 1 Step 2
            Execute("INSERT INTO eai_transformation_mapping (sender, schema_type, action, process_name, process_value) VALUES (@p0, @p1, @p2, @p3, @p4)",
                    sender, schemaType, action, nameValuePairs(i), nameValuePairs(i + 1))
        Next
    End Sub

    ' Replaces the sender's process rules with the given action / process_name / process_value triples.
    Public Sub SetProcessRules(sender As String, ParamArray actionNameValueTriples() As String)
        Execute("DELETE FROM eai_transform_process_rule WHERE sender = @p0", sender)
        For i = 0 To actionNameValueTriples.Length - 1 Step 3
            Execute("INSERT INTO eai_transform_process_rule (sender, action, process_name, process_value) VALUES (@p0, @p1, @p2, @p3)",
                    sender, actionNameValueTriples(i), actionNameValueTriples(i + 1), actionNameValueTriples(i + 2))
        Next
    End Sub

    ' Maps the sender's rows for schema InboundXml and path Out, then runs the confirmation.
    Public Function Confirm(sender As String, source As String, ParamArray nameValuePairs() As String) As String
        SetMapping(sender, "InboundXml", "Out", nameValuePairs)
        Return New BusinessRules().TransformVendorConfirmationXml(source, sender, "Out", "1", "InboundXml")
    End Function

End Module
