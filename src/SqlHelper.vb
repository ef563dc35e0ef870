Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration

''' <summary>
''' Data access helper used by every handler: runs a command text or stored procedure on the
''' given connection string through System.Data.SqlClient. Output and return-value parameters
''' come back in the caller's SqlParameter objects.
''' </summary>
Public NotInheritable Class SqlHelper
    ''' <summary>Connection string read from the appSettings key SqlHelper.ConnectionString.</summary>
    Public Shared m_CONNECTIONSTRING As String = ConfigurationSettings.AppSettings("SqlHelper.ConnectionString")

    ''' <summary>
    ''' The class holds only shared members, and the private constructor keeps it from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The command takes the caller's own SqlParameter objects, so output values are written back
    ''' into them. Nothing entries in the array are skipped. An Input or InputOutput parameter whose
    ''' Value is Nothing is set to DBNull.Value, because SqlClient does not send a parameter whose
    ''' value is Nothing.
    ''' </summary>
    Private Shared Function PrepareCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As SqlCommand
        Dim command As New SqlCommand(commandText, connection)
        command.CommandType = commandType
        ' A timeout of 0 removes the time limit, so a long procedure is never cut off by the
        ' client.
        command.CommandTimeout = 0
        If Not commandParameters Is Nothing Then
            For Each p As SqlParameter In commandParameters
                If Not p Is Nothing Then
                    If (p.Direction = ParameterDirection.Input Or p.Direction = ParameterDirection.InputOutput) And p.Value Is Nothing Then p.Value = DBNull.Value
                    command.Parameters.Add(p)
                End If
            Next
        End If
        Return command
    End Function

    Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim command As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters)
            Dim result As Integer = command.ExecuteNonQuery()
            ' Output values are already stored on the parameter objects. Clearing the collection
            ' detaches them from this command, because a SqlParameter can belong to only one
            ' collection and adding it to another command would throw.
            command.Parameters.Clear()
            Return result
        End Using
    End Function

    Public Shared Function ExecuteDataset(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As DataSet
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim command As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters)
            Dim ds As New DataSet
            Dim adapter As New SqlDataAdapter(command)
            ' Fill leaves the connection open because it was already open, and Using closes it;
            ' each result set becomes one table in the DataSet.
            adapter.Fill(ds)
            command.Parameters.Clear()
            Return ds
        End Using
    End Function

    Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As SqlDataReader
        ' The connection is not in a Using block because the returned reader still needs it after
        ' this method returns. CloseConnection closes the connection when the caller closes the
        ' reader, so the caller must close or dispose the reader. The parameters stay attached to
        ' this command.
        Dim connection As New SqlConnection(connectionString)
        Try
            connection.Open()
            Dim command As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters)
            Return command.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            ' If the method fails before a reader exists, no reader is left to close the
            ' connection, so it is closed here.
            connection.Close()
            Throw
        End Try
    End Function

    Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim command As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters)
            ' ExecuteScalar returns the first column of the first row, Nothing when there are no
            ' rows, and DBNull.Value when that value is NULL.
            Dim result As Object = command.ExecuteScalar()
            command.Parameters.Clear()
            Return result
        End Using
    End Function
End Class
