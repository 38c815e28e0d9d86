' Stand-in for SQL Server Compact (System.Data.SqlServerCe): no registry here serves it and its
' engine is Windows-only. It hands the work on to SQLite through Mono.Data.Sqlite, with only the
' members frmBraviTor calls, and maps the SQL Server Compact dialect of the form's statements onto
' SQLite: DATEADD and DATEDIFF by day with 0 as the base date, quoted 'yyyy-M-d' date literals, and
' Table.Column names in INSERT column lists. Dates are stored as ticks, so they compare as dates.

Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe
    Public Class SqlCeEngine
        Private ReadOnly _ConnectionString As String

        Public Sub New(ByVal ConnectionString As String)
            _ConnectionString = ConnectionString
        End Sub

        Public Sub CreateDatabase()
            ' Through SQLite's CreateFile, an existing file at this path is replaced by an empty
            ' one, whereas SQL Server Compact's CreateDatabase throws when the database file
            ' already exists.
            SqliteConnection.CreateFile(SqlCeConnection.DataSource(_ConnectionString))
        End Sub
    End Class

    Public Class SqlCeConnection
        Friend ReadOnly Inner As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(DateAddFunction))
            SqliteFunction.RegisterFunction(GetType(DateDiffFunction))
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            ' Only Data Source is kept from the given string, so keywords such as Password are
            ' dropped, whereas SQL Server Compact honors them.
            Dim Builder As New DbConnectionStringBuilder()
            Builder("Data Source") = DataSource(ConnectionString)
            Builder("DateTimeFormat") = "Ticks"
            Inner = New SqliteConnection(Builder.ConnectionString)
        End Sub

        Friend Shared Function DataSource(ByVal ConnectionString As String) As String
            Dim Builder As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
            Return CStr(Builder("Data Source"))
        End Function

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class SqlCeCommand
        Public Property CommandText As String
        Public Property Connection As SqlCeConnection
        Public ReadOnly Property Parameters As New SqlCeParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Using Command As SqliteCommand = ToSqlite()
                Return Command.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' The SQLite command for CommandText, with the parameters that it names.
        ''' </summary>
        Friend Function ToSqlite() As SqliteCommand
            Dim Text As String = Regex.Replace(CommandText, "(INSERT\s+INTO\s+[\w\[\]]+\s*\()([^)]*)", Function(M) M.Groups(1).Value & Regex.Replace(M.Groups(2).Value, "\w+\.", ""), RegexOptions.IgnoreCase)
            Text = Regex.Replace(Text, "\b(DATEADD|DATEDIFF)\s*\(\s*day\s*,", "$1('day',", RegexOptions.IgnoreCase)
            Text = Regex.Replace(Text, "'(\d{4})-(\d{1,2})-(\d{1,2})'", Function(M) New DateTime(CInt(M.Groups(1).Value), CInt(M.Groups(2).Value), CInt(M.Groups(3).Value)).Ticks.ToString())
            Dim Command As New SqliteCommand(Text, Connection.Inner)
            For Each P As SqlCeParameter In Parameters.Items
                If Regex.IsMatch(Text, Regex.Escape(P.ParameterName) & "\b") Then
                    Command.Parameters.Add(New SqliteParameter(P.ParameterName, New SqlClient.SqlParameter() With {.SqlDbType = P.SqlDbType}.DbType) With {.Value = If(P.Value, DBNull.Value)})
                End If
            Next
            Return Command
        End Function
    End Class

    Public Class SqlCeParameter
        Public Property ParameterName As String
        Public Property SqlDbType As SqlDbType
        Public Property Value As Object
    End Class

    Public Class SqlCeParameterCollection
        Friend ReadOnly Items As New List(Of SqlCeParameter)

        Public Function Add(ByVal ParameterName As String, ByVal Type As SqlDbType) As SqlCeParameter
            Dim P As New SqlCeParameter With {.ParameterName = ParameterName, .SqlDbType = Type}
            Items.Add(P)
            Return P
        End Function

        Public Function Contains(ByVal ParameterName As String) As Boolean
            Return IndexOf(ParameterName) > -1
        End Function

        Public Function IndexOf(ByVal ParameterName As String) As Integer
            Return Items.FindIndex(Function(P) P.ParameterName = ParameterName)
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Integer) As SqlCeParameter
            Get
                Return Items(Index)
            End Get
        End Property
    End Class

    Public Class SqlCeDataAdapter
        Public Property SelectCommand As SqlCeCommand

        Public Function Fill(ByVal Table As DataTable) As Integer
            Using Command As SqliteCommand = SelectCommand.ToSqlite(), Adapter As New SqliteDataAdapter(Command)
                Return Adapter.Fill(Table)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' A date argument is stored ticks; the number 0 stands for the base date, 1 January 1900.
    ''' </summary>
    Friend Module DateArguments
        Public ReadOnly BaseDate As Long = New DateTime(1900, 1, 1).Ticks

        Public Function Ticks(ByVal Value As Object) As Long
            Dim T As Long = Convert.ToInt64(Value)
            Return If(T = 0, BaseDate, T)
        End Function
    End Module

    <SqliteFunction(Name:="DATEADD", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class DateAddFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal Args As Object()) As Object
            Return Ticks(Args(2)) + Convert.ToInt64(Args(1)) * TimeSpan.TicksPerDay
        End Function
    End Class

    <SqliteFunction(Name:="DATEDIFF", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class DateDiffFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal Args As Object()) As Object
            Return Ticks(Args(2)) \ TimeSpan.TicksPerDay - Ticks(Args(1)) \ TimeSpan.TicksPerDay
        End Function
    End Class
End Namespace
