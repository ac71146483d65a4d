' Stands in for Oracle's client (Oracle.DataAccess.Client), which can't be had here.
' The server is MariaDB in sql_mode ORACLE; the work is handed on to MySqlConnector.
' Only the members that the program and its in-house classes call are here.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Implements IDisposable

        Private mcnn As MySqlConnection
        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If mcnn Is Nothing Then Return ConnectionState.Closed
                Return mcnn.State
            End Get
        End Property

        ''' <summary>The MariaDB connection under this one (for the command and the adapter).</summary>
        Friend ReadOnly Property Inner As MySqlConnection
            Get
                If mcnn Is Nothing OrElse mcnn.State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection is not open.")
                Return mcnn
            End Get
        End Property

        ''' <summary>Oracle's "User Id=..;Password=..;Data Source=host[:port]/service" as MySqlConnector's string.</summary>
        Friend Shared Function ToMySql(oracle As String) As String
            Dim b As New MySqlConnectionStringBuilder()
            For Each part As String In oracle.Split(";"c)
                Dim i As Integer = part.IndexOf("="c)
                If i < 0 Then Continue For
                Dim key As String = part.Substring(0, i).Trim().ToUpperInvariant().Replace(" ", "")
                Dim value As String = part.Substring(i + 1).Trim()
                Select Case key
                    Case "USERID", "USER" : b.UserID = value
                    Case "PASSWORD" : b.Password = value
                    Case "DATASOURCE"
                        Dim m As Match = Regex.Match(value, "^/*([^:/]+)(?::(\d+))?(?:/(.+))?$")
                        If Not m.Success Then Throw New ArgumentException("Data Source: " & value)
                        b.Server = m.Groups(1).Value
                        If m.Groups(2).Success Then b.Port = CUInt(m.Groups(2).Value)
                        If m.Groups(3).Success Then b.Database = m.Groups(3).Value
                End Select
            Next
            b.CharacterSet = "utf8mb4"
            ' Oracle's client runs every command of a connection inside its open transaction.
            b.IgnoreCommandTransaction = True
            Return b.ConnectionString
        End Function

        Public Sub Open()
            mcnn = New MySqlConnection(ToMySql(ConnectionString))
            mcnn.Open()
            Using cmd As New MySqlCommand("SET SESSION sql_mode='ORACLE'", mcnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(Inner.BeginTransaction())
        End Function

        Public Sub Close()
            If mcnn IsNot Nothing Then mcnn.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mcnn IsNot Nothing Then mcnn.Dispose()
            mcnn = Nothing
        End Sub
    End Class

    Public Class OracleTransaction
        Implements IDisposable

        Private ReadOnly mtrn As MySqlTransaction

        Friend Sub New(trn As MySqlTransaction)
            mtrn = trn
        End Sub

        Public Sub Commit()
            mtrn.Commit()
        End Sub

        Public Sub Rollback()
            mtrn.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mtrn.Dispose()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits System.Collections.ObjectModel.Collection(Of OracleParameter)

        Public Overloads Function Add(name As String, value As Object) As OracleParameter
            Dim p As New OracleParameter(name, value)
            Add(p)
            Return p
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection()

        Public Sub New(sql As String, cnn As OracleConnection)
            CommandText = sql
            Connection = cnn
        End Sub

        ''' <summary>Oracle's :NAME bind variables become MySqlConnector's @NAME; quoted text stays as it is.</summary>
        Friend Function ToMySql() As MySqlCommand
            ' The real client sends the SQL text unchanged, but this stub rewrites it. Quoted
            ' literals are matched first and put back as they were, so a colon inside quotes is
            ' never taken for a bind variable.
            Dim sql As String = Regex.Replace(CommandText, "'[^']*'|:([A-Za-z_][A-Za-z0-9_]*)",
                Function(m As Match) If(m.Groups(1).Success, "@" & m.Groups(1).Value, m.Value))
            Dim cmd As New MySqlCommand(sql, Connection.Inner)
            For Each p As OracleParameter In Parameters
                ' Parameters are bound here by name, in whatever order they were added. ODP.NET
                ' binds them by position unless BindByName is set.
                cmd.Parameters.AddWithValue("@" & p.ParameterName.TrimStart(":"c), If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As MySqlCommand = ToMySql()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' This body is empty, unlike the real command, which releases its resources here. In this
        ''' stub each call builds and disposes its own MySqlCommand instead.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OracleDataAdapter
        Implements IDisposable

        Private ReadOnly mcmd As OracleCommand

        Public Sub New(cmd As OracleCommand)
            mcmd = cmd
        End Sub

        Public Function Fill(dt As DataTable) As Integer
            Using cmd As MySqlCommand = mcmd.ToMySql(), da As New MySqlDataAdapter(cmd)
                Return da.Fill(dt)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
