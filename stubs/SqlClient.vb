' Stand-in for System.Data.SqlClient and SQL Server LocalDB, compiled into the parts off Windows only
' (stubs/stubs.props). It holds only the members that the parts call and hands each call on to Npgsql.
' Where LocalDB attaches the file that AttachDbFilename names, this opens the PostgreSQL database named
' after that file's base name, on the server that PGHOST, PGPORT and PGUSER name (127.0.0.1, 5432 and
' postgres by default). The given SQL goes to PostgreSQL unchanged; stubs/start.sh readies the server.
Imports Npgsql

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend Connection As NpgsqlConnection

        Public Sub Open()
            Dim given As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim target As New NpgsqlConnectionStringBuilder With {
                .Host = If(Environment.GetEnvironmentVariable("PGHOST"), "127.0.0.1"),
                .Port = CInt(If(Environment.GetEnvironmentVariable("PGPORT"), "5432")),
                .Username = If(Environment.GetEnvironmentVariable("PGUSER"), "postgres"),
                .Database = IO.Path.GetFileNameWithoutExtension(CStr(given("AttachDbFilename")))}
            Connection = New NpgsqlConnection(target.ConnectionString)
            Connection.Open()
        End Sub

        Public Sub Close()
            If Connection IsNot Nothing Then Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
        End Sub

        Public Function CreateCommand() As SqlCommand
            Return New SqlCommand(Me)
        End Function
    End Class

    Public Class SqlCommand
        Implements IDisposable

        Private ReadOnly Owner As SqlConnection
        Private Command As NpgsqlCommand
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New SqlParameterCollection

        Friend Sub New(owner As SqlConnection)
            Me.Owner = owner
        End Sub

        ' Like SqlClient's, a disposed command runs again: each run takes a new Npgsql command.
        Public Function ExecuteReader() As SqlDataReader
            Command = New NpgsqlCommand(CommandText, Owner.Connection)
            For Each parameter In Parameters.Items
                Command.Parameters.Add(parameter.Clone())
            Next
            Return New SqlDataReader(Command.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Command IsNot Nothing Then Command.Dispose()
        End Sub
    End Class

    Public Class SqlParameterCollection
        Friend ReadOnly Items As New List(Of NpgsqlParameter)

        ' The type is left to Npgsql, which takes it from the value.
        Public Function Add(parameterName As String, sqlDbType As SqlDbType) As NpgsqlParameter
            Return AddWithValue(parameterName, Nothing)
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As NpgsqlParameter
            Dim parameter As New NpgsqlParameter(parameterName, value)
            Items.Add(parameter)
            Return parameter
        End Function
    End Class

    Public Class SqlDataReader
        Private ReadOnly Reader As NpgsqlDataReader

        Friend Sub New(reader As NpgsqlDataReader)
            Me.Reader = reader
        End Sub

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return Reader(name)
            End Get
        End Property

        Public Sub Close()
            Reader.Close()
        End Sub
    End Class

End Namespace
