' Stand-in for System.Data.SqlServerCe (SQL Server Compact 4.0), which runs only on Windows and
' which no registry serves. It holds only the members that LoanShark calls and hands each call on
' to SQLite through Microsoft.Data.Sqlite, so the database file (LS.sdf) is in SQLite's format.

Public Class SqlCeConnection
    Friend ReadOnly Sqlite As SqliteConnection

    Public Sub New(ConnectionString As String)
        Dim Builder As New SqliteConnectionStringBuilder(ConnectionString)
        ' The path may be built with backslashes, which name folders on Windows alone.
        Builder.DataSource = Builder.DataSource.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' As in SQL Server Compact, a missing file fails at Open rather than being made.
        Builder.Mode = SqliteOpenMode.ReadWrite
        Sqlite = New SqliteConnection(Builder.ToString)
    End Sub

    Public Sub Open()
        Sqlite.Open()
    End Sub

    Public Sub Close()
        Sqlite.Close()
    End Sub
End Class

Public Class SqlCeCommand
    Private ReadOnly Command As SqliteCommand

    Public Sub New(CommandText As String, Connection As SqlCeConnection)
        ' SQLite keeps the identity last inserted on a connection as last_insert_rowid().
        Command = New SqliteCommand(Regex.Replace(CommandText, "@@Identity", "last_insert_rowid()", RegexOptions.IgnoreCase), Connection.Sqlite)
    End Sub

    Public ReadOnly Property Parameters As SqliteParameterCollection
        Get
            Return Command.Parameters
        End Get
    End Property

    Public Function ExecuteReader() As SqlCeDataReader
        Return New SqlCeDataReader(Command.ExecuteReader)
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery
    End Function

    Public Function ExecuteScalar() As Object
        Return Command.ExecuteScalar
    End Function
End Class

Public Class SqlCeDataReader
    Private ReadOnly Reader As SqliteDataReader

    Friend Sub New(Reader As SqliteDataReader)
        Me.Reader = Reader
    End Sub

    Public Function Read() As Boolean
        Return Reader.Read
    End Function

    Default Public ReadOnly Property Item(Name As String) As Object
        Get
            Dim Ordinal As Integer = Reader.GetOrdinal(Name)
            ' SQLite keeps dates as text; SQL Server Compact hands a datetime column back as a Date.
            If Not Reader.IsDBNull(Ordinal) AndAlso String.Equals(Reader.GetDataTypeName(Ordinal), "datetime", StringComparison.OrdinalIgnoreCase) Then Return Reader.GetDateTime(Ordinal)
            Return Reader.GetValue(Ordinal)
        End Get
    End Property

    Public Sub Close()
        Reader.Close()
    End Sub
End Class
