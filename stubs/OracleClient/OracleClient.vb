' Stand-in for System.Data.OracleClient: no Oracle server or client library can be had here, so
' these classes hand every call on to Npgsql against a local PostgreSQL database. Only the members
' the program calls are here. The Oracle-style connection string "Data Source=host[:port]/database;
' User Id=user;Password=pass" is turned into Npgsql's form.

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable

        Friend mcnn As New NpgsqlConnection()
        Private mstrConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return mstrConnectionString
            End Get
            Set(ByVal value As String)
                mstrConnectionString = value
                ' Only Data Source, User Id and Password reach Npgsql. Any other key in the
                ' Oracle-style string, such as pooling or timeout options that the real
                ' OracleConnection honours, has no effect in this stub, and a part without "=" is
                ' skipped.
                Dim b As New NpgsqlConnectionStringBuilder()
                For Each part As String In value.Split(";"c)
                    Dim kv() As String = part.Split(New Char() {"="c}, 2)
                    If kv.Length < 2 Then Continue For
                    Select Case kv(0).Trim().ToUpperInvariant()
                        Case "DATA SOURCE"
                            Dim src() As String = kv(1).Trim().Split("/"c)
                            Dim host() As String = src(0).Split(":"c)
                            b.Host = host(0)
                            If host.Length > 1 Then b.Port = CInt(host(1))
                            If src.Length > 1 Then b.Database = src(1)
                        Case "USER ID"
                            b.Username = kv(1).Trim()
                        Case "PASSWORD"
                            b.Password = kv(1).Trim()
                    End Select
                Next
                mcnn.ConnectionString = b.ConnectionString
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnn.State
            End Get
        End Property

        Public Sub Open()
            mcnn.Open()
        End Sub

        Public Sub Close()
            mcnn.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mcnn.Dispose()
        End Sub
    End Class

    Public Class OracleCommand

        Friend mcmd As New NpgsqlCommand()

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection)
            mcmd.CommandText = cmdText
            mcmd.Connection = connection.mcnn
        End Sub

        ''' <summary>
        ''' Returns Npgsql's parameter collection, not the OracleParameterCollection that the real
        ''' OracleCommand exposes.
        ''' </summary>
        Public ReadOnly Property Parameters As NpgsqlParameterCollection
            Get
                Return mcmd.Parameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return mcmd.ExecuteNonQuery()
        End Function

    End Class

    Public Class OracleDataAdapter
        Private mda As NpgsqlDataAdapter

        Public Sub New(ByVal selectCommand As OracleCommand)
            mda = New NpgsqlDataAdapter(selectCommand.mcmd)
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return mda.Fill(dataTable)
        End Function
    End Class

End Namespace
