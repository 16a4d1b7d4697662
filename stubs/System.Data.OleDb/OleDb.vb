' STAND-IN: this is not the OLE DB provider. It replaces the Windows-only System.Data.OleDb and the
' Jet engine behind it with SQLite (Microsoft.Data.Sqlite): the file that a Jet connection string
' names is opened as a SQLite database. Only the members that PSSManager calls are here.
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class OleDbConnection
    Implements IDisposable

    Friend Sqlite As SqliteConnection
    Public Property ConnectionString As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            If Sqlite Is Nothing Then Return ConnectionState.Closed
            Return Sqlite.State
        End Get
    End Property

    ''' <summary>
    ''' Opens the file named by Data Source ("\" is a folder separator there); a missing file is an
    ''' error, as with Jet, and the password parts are ignored.
    ''' </summary>
    Public Sub Open()
        If Sqlite Is Nothing Then
            Dim file As String = ""
            For Each part As String In ConnectionString.Split(";"c)
                Dim pair() As String = part.Split("="c, 2)
                If pair(0).Trim.ToLower = "data source" Then file = pair(1).Trim.Replace("\", "/")
            Next
            Sqlite = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = file, .Mode = SqliteOpenMode.ReadWrite}.ToString)
            ' Jet compares text regardless of case and has VBA's Left and Mid.
            Sqlite.CreateCollation("BINARY", Function(a As String, b As String) String.Compare(a, b, StringComparison.OrdinalIgnoreCase))
            Sqlite.CreateFunction("JetLeft", Function(text As String, length As Integer) Left(text, length))
            Sqlite.CreateFunction("Mid", Function(text As String, start As Integer, length As Integer) Mid(text, start, length))
        End If
        Sqlite.Open()
    End Sub

    Public Sub Close()
        If Sqlite IsNot Nothing Then Sqlite.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Sqlite IsNot Nothing Then Sqlite.Dispose()
    End Sub

    Public Function BeginTransaction() As OleDbTransaction
        Return New OleDbTransaction With {.Connection = Me, .Sqlite = Sqlite.BeginTransaction()}
    End Function
End Class

Public Class OleDbTransaction
    Implements IDisposable

    Friend Sqlite As SqliteTransaction
    Public Property Connection As OleDbConnection

    Public Sub Commit()
        Sqlite.Commit()
    End Sub

    ''' <summary>
    ''' Rolls back what was not committed, as OLE DB does.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Sqlite.Dispose()
    End Sub
End Class

Public Class OleDbParameter
    Public Property Direction As ParameterDirection = ParameterDirection.Input
    Public Property Value As Object
End Class

Public Class OleDbCommand
    Implements IDisposable

    Public Property Connection As OleDbConnection
    Public Property CommandText As String
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Transaction As OleDbTransaction
    Public ReadOnly Property Parameters As New List(Of OleDbParameter)

    ''' <summary>
    ''' Writes the Jet SQL for SQLite outside its string literals: a literal compares regardless of
    ''' case, Left( (a keyword in SQLite) becomes JetLeft(, and each positional "?" is numbered and
    ''' bound to the parameter at that place.
    ''' </summary>
    Friend Function ToSqlite() As SqliteCommand
        Dim command As SqliteCommand = Connection.Sqlite.CreateCommand()
        Dim marker As Integer = 0
        command.CommandText = Regex.Replace(CommandText, "'(?:[^']|'')*'|\bLeft\s*\(|\?", Function(m As Match)
                                                                                       If m.Value.StartsWith("'") Then Return m.Value & " COLLATE NOCASE"
                                                                                       If m.Value = "?" Then
                                                                                           marker += 1
                                                                                           Return "?" & marker
                                                                                       End If
                                                                                       Return "JetLeft("
                                                                                   End Function, RegexOptions.IgnoreCase)
        If Transaction IsNot Nothing Then command.Transaction = Transaction.Sqlite
        For i As Integer = 0 To Parameters.Count - 1
            command.Parameters.AddWithValue("?" & (i + 1), If(Parameters(i).Value, DBNull.Value))
        Next
        Return command
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return ToSqlite().ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' The first column of the first row: Nothing when there is no row, DBNull for a null value.
    ''' </summary>
    Public Function ExecuteScalar() As Object
        Return ToSqlite().ExecuteScalar()
    End Function

    Public Function ExecuteReader() As OleDbDataReader
        Return ExecuteReader(CommandBehavior.Default)
    End Function

    ''' <summary>
    ''' With CommandBehavior.CloseConnection, closing the reader closes the connection.
    ''' </summary>
    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
        Return New OleDbDataReader With {.Sqlite = ToSqlite().ExecuteReader(behavior)}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbDataReader
    Implements IDisposable

    Friend Sqlite As SqliteDataReader

    Public Function Read() As Boolean
        Return Sqlite.Read()
    End Function

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return Sqlite(name)
        End Get
    End Property

    Public Sub Close()
        Sqlite.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sqlite.Dispose()
    End Sub
End Class

Public Class OleDbDataAdapter
    Implements IDisposable

    Public Property SelectCommand As OleDbCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectCommand As OleDbCommand)
        Me.SelectCommand = selectCommand
    End Sub

    Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
        SelectCommand = New OleDbCommand With {.CommandText = selectCommandText, .Connection = selectConnection}
    End Sub

    ''' <summary>
    ''' Adds the rows, with their columns, to the table. A closed connection is opened for the
    ''' query and closed again; an open one stays open.
    ''' </summary>
    Public Function Fill(ByVal dataTable As DataTable) As Integer
        Dim connection As OleDbConnection = SelectCommand.Connection
        Dim opened As Boolean = connection.State <> ConnectionState.Open
        If opened Then connection.Open()
        Try
            Using reader As SqliteDataReader = SelectCommand.ToSqlite().ExecuteReader()
                For i As Integer = 0 To reader.FieldCount - 1
                    If Not dataTable.Columns.Contains(reader.GetName(i)) Then dataTable.Columns.Add(reader.GetName(i), reader.GetFieldType(i))
                Next
                Dim count As Integer = 0
                While reader.Read()
                    Dim row As DataRow = dataTable.NewRow()
                    For i As Integer = 0 To reader.FieldCount - 1
                        row(reader.GetName(i)) = reader.GetValue(i)
                    Next
                    dataTable.Rows.Add(row)
                    count += 1
                End While
                Return count
            End Using
        Finally
            If opened Then connection.Close()
        End Try
    End Function

    Public Function Fill(ByVal dataSet As DataSet) As Integer
        Return Fill(dataSet, "Table")
    End Function

    Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
        If Not dataSet.Tables.Contains(srcTable) Then dataSet.Tables.Add(srcTable)
        Return Fill(dataSet.Tables(srcTable))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbCommandBuilder

    Public Sub New(ByVal adapter As OleDbDataAdapter)
    End Sub

    ''' <summary>
    ''' Drops the insert, update and delete commands made from the adapter's select; none is made
    ''' here, so there is nothing to drop.
    ''' </summary>
    Public Sub RefreshSchema()
    End Sub
End Class
