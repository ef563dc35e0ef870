''' <summary>
''' Deploys src/Database on an empty database, as to a real server: drops and creates the database
''' named in the connection string (through master), then runs each *.sql file in name order,
''' batch by batch (batches end at lines that read GO).
''' Usage: mono Deploy.exe "connection string" path/to/src/Database
''' </summary>
Public Module Program
    ''' <summary>
    ''' Returns 0 on success and 1 after writing only the exception message to standard error; a
    ''' missing argument throws IndexOutOfRangeException inside the Try, so it also gives 1.
    ''' </summary>
    Public Function Main(ByVal args() As String) As Integer
        Try
            DeployDatabase(args(0), args(1))
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    Public Sub DeployDatabase(ByVal connectionString As String, ByVal folder As String)
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        Dim database As String = builder.InitialCatalog
        ' Switching the catalog to master lets the target database be dropped and recreated, since
        ' the session cannot be using the database it drops; the name goes into the SQL unquoted.
        builder.InitialCatalog = "master"
        Execute(builder.ConnectionString, "DROP DATABASE IF EXISTS " & database)
        Execute(builder.ConnectionString, "CREATE DATABASE " & database)
        ' The scripts run on the original connection string, so they run inside the freshly
        ' created database.
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The sort is ordinal on the file name alone, so "10_a.sql" runs before "2_b.sql";
            ' numeric prefixes need equal width to run in numeric order.
            For Each file As String In Directory.GetFiles(folder, "*.sql").OrderBy(Function(f) Path.GetFileName(f), StringComparer.Ordinal)
                Dim batch As New System.Text.StringBuilder
                Dim startLine As Integer = 1
                Dim lines() As String = System.IO.File.ReadAllLines(file)
                ' The loop goes one past the last line so that i = lines.Length flushes a final
                ' batch that has no closing GO.
                For i As Integer = 0 To lines.Length
                    ' Only a line that is exactly GO after trimming, in any letter case, ends a
                    ' batch; a line such as "GO 2" or GO followed by a comment is sent to the
                    ' server as part of the batch.
                    If i = lines.Length OrElse lines(i).Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                        If batch.ToString().Trim() <> "" Then
                            Try
                                Using command As New SqlCommand(batch.ToString(), connection)
                                    command.CommandTimeout = 0
                                    command.ExecuteNonQuery()
                                End Using
                            Catch ex As SqlException
                                Throw New Exception(Path.GetFileName(file) & " line " & startLine & ": " & ex.Message, ex)
                            End Try
                        End If
                        batch.Clear()
                        startLine = i + 2
                    Else
                        batch.AppendLine(lines(i))
                    End If
                Next
            Next
        End Using
    End Sub

    Private Sub Execute(ByVal connectionString As String, ByVal sql As String)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module
