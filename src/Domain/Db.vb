Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Runs SQL on PostgreSQL. The connection string is the application's "CAS" one, or the one
    ''' named by conn when it is not empty. Parameters are named @p0, @p1, ... in order.
    ''' </summary>
    Friend Module Db
        ''' <summary>
        ''' Used whenever a caller passes Nothing or "" as the connection name.
        ''' </summary>
        Public Const DefaultConnection As String = "CAS"

        ''' <summary>
        ''' Returns an already opened connection that the caller must dispose, as every function
        ''' below does with Using.
        ''' </summary>
        Public Function Connect(Optional ByVal conn As String = "") As NpgsqlConnection
            Dim setting = ConfigurationManager.ConnectionStrings(If(String.IsNullOrEmpty(conn), DefaultConnection, conn))
            ' The message names the key that was looked up, for example "No connection string
            ' named CAS" for the default.
            If setting Is Nothing Then Throw New ConfigurationErrorsException("No connection string named " & If(String.IsNullOrEmpty(conn), DefaultConnection, conn))
            Dim connection As New NpgsqlConnection(setting.ConnectionString)
            connection.Open()
            Return connection
        End Function

        Public Function Command(ByVal connection As NpgsqlConnection, ByVal sql As String, ByVal values As Object()) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, connection)
            ' Parameter i is named "p" & i, so values(0) fills @p0; a Nothing value is sent as SQL
            ' NULL through DBNull, and every value is added even if the SQL never refers to it.
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function Fill(ByVal cmd As NpgsqlCommand) As DataTable
            Dim dt As New DataTable
            Using adapter As New NpgsqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        Public Function Query(ByVal sql As String, ParamArray values As Object()) As DataTable
            Return QueryOn("", sql, values)
        End Function

        ''' <summary>
        ''' The connection is disposed as Return leaves the Using block, after Fill has copied every
        ''' row into the DataTable, so the table can be used without the connection.
        ''' </summary>
        Public Function QueryOn(ByVal conn As String, ByVal sql As String, ParamArray values As Object()) As DataTable
            Using connection = Connect(conn)
                Return Fill(Command(connection, sql, values))
            End Using
        End Function

        ''' <summary>
        ''' Scalar and Execute always use the default "CAS" connection string, because they take no
        ''' connection name.
        ''' </summary>
        Public Function Scalar(ByVal sql As String, ParamArray values As Object()) As Object
            Using connection = Connect()
                ' ExecuteScalar gives the first column of the first row, or Nothing when there is
                ' no row.
                Return Command(connection, sql, values).ExecuteScalar()
            End Using
        End Function

        Public Function Execute(ByVal sql As String, ParamArray values As Object()) As Integer
            Using connection = Connect()
                ' Returns the number of rows the statement affected.
                Return Command(connection, sql, values).ExecuteNonQuery()
            End Using
        End Function
    End Module

End Namespace
