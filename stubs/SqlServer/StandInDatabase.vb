''' <summary>
''' SQL Server stand-in. These machines cannot have the SQL Server that the sample report's
''' adapter connects to, so this gives an adapter that runs the report adapter's own command text
''' and table mappings on an in-memory SQLite database (Mono.Data.Sqlite), loaded from
''' AdventureWorksT.sql with made-up products in an attached database named Production.
''' </summary>
Public NotInheritable Class StandInDatabase
    Private Sub New()
    End Sub

    ''' <summary>
    ''' An adapter over a new in-memory copy of the sample database that runs the given adapter's
    ''' select command text and table mappings.
    ''' </summary>
    Public Shared Function CreateAdapter(adapter As SqlDataAdapter) As DbDataAdapter
        Dim connection As New SqliteConnection("Data Source=:memory:")
        connection.Open()
        Using command As SqliteCommand = connection.CreateCommand()
            command.CommandText = ReadScript()
            command.ExecuteNonQuery()
        End Using
        Dim result As New SqliteDataAdapter(adapter.SelectCommand.CommandText, connection)
        For Each mapping As DataTableMapping In adapter.TableMappings
            result.TableMappings.Add(CType(CType(mapping, ICloneable).Clone(), DataTableMapping))
        Next
        Return result
    End Function

    Private Shared Function ReadScript() As String
        Using reader As New StreamReader(GetType(StandInDatabase).Assembly.GetManifestResourceStream("AdventureWorksT.sql"))
            Return reader.ReadToEnd()
        End Using
    End Function
End Class
