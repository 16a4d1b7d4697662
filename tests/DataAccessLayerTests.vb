Imports System.Data.OleDb

Public Class DataAccessLayerTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own freshly built databases
    ''' and none sees another's changes.
    ''' </summary>
    Private ReadOnly Folder As String = MakeFolder()
    ''' <summary>
    ''' The string holds Windows backslashes; OleDbConnection.Open turns them into "/" so that the
    ''' file resolves to Folder/Data/P.mdb.
    ''' </summary>
    Private ReadOnly Ratings As String = Jet(Folder, "P")

    <Fact>
    Public Sub ReadsAndChangesTheRatingsDatabase()
        ' The stub appends COLLATE NOCASE to the '744' literal, and ORDER BY fixes the order of
        ' the two models asserted below.
        Dim models As DataTable = clsDataAccessLayer.GetDatatable(Ratings, CommandType.Text, "SELECT FC_Model, FC_Frequency FROM CompressorList WHERE FC_Refrigerant = '744' ORDER BY FC_Model")
        Assert.Equal({"ZO34K3E-TFD", "ZTI36KCE-TFD"}, models.Rows.Cast(Of DataRow).Select(Function(r) r("FC_Model").ToString))
        ' The value is a Long, not an Integer, because Fill types each column from the SQLite
        ' reader, which gives integer columns as Int64.
        Assert.Equal(60L, models.Rows(0)("FC_Frequency"))
        Assert.Equal(6, clsDataAccessLayer.ExecuteDataset(Ratings, CommandType.Text, "SELECT * FROM dbo_Rating").Tables(0).Rows.Count)
        Assert.Equal(3.48, clsDataAccessLayer.ExecuteScalar(Ratings, CommandType.Text, "SELECT FC_CuInPerRev FROM dbo_FlatCompressors WHERE FC_RatingRefNo = 'S1001'"))

        ' The update must run before the reader below, which checks that 40 was stored; 2 is the
        ' number of shipped rows whose reference starts with C.
        Assert.Equal(2, clsDataAccessLayer.ExecuteNonQuery(Ratings, CommandType.Text, "UPDATE dbo_FlatCompressors SET FC_InitOilCharge = 40 WHERE FC_RatingRefNo LIKE 'C%'"))
        Dim reader As OleDbDataReader = clsDataAccessLayer.ExecuteReader(Ratings, CommandType.Text, "SELECT FC_InitOilCharge FROM dbo_FlatCompressors WHERE FC_RatingRefNo = 'C4002'")
        Assert.True(reader.Read())
        ' The expected value is the Double 40.0, although the update wrote the integer literal 40.
        Assert.Equal(40.0, reader("FC_InitOilCharge"))
        reader.Close()

        ' Unlike the other helpers, this one takes the SQL first and the connection string second.
        Dim applications As DataTable = clsDataAccessLayer.GetRefrigerantTable("SELECT ApplicationCode FROM Application WHERE EvapTemp < 0", Ratings)
        Assert.Equal({"L1", "L2"}, applications.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Sub

    <Fact>
    Public Sub PassesParametersByPositionAndKeepsACommittedTransaction()
        ' The lower-case value still matches because parameters are not given COLLATE NOCASE, but
        ' the stub replaces the default BINARY collation with a case-insensitive comparison.
        Dim model As New OleDbParameter With {.Value = "zf18kve-tfd"}
        Dim frequency As New OleDbParameter With {.Value = 60}
        ' ToSqlite numbers the two "?" as ?1 and ?2 and binds model and frequency in list order.
        Assert.Equal("V2001", CStr(clsDataAccessLayer.ExecuteScalar(Ratings, CommandType.Text, "SELECT FC_RatingRefNo FROM CompressorList WHERE FC_Model = ? AND FC_Frequency = ?", model, frequency)))

        Dim connection As New OleDbConnection(Ratings)
        connection.Open()
        Dim transaction As OleDbTransaction = connection.BeginTransaction()
        Assert.Equal(1, clsDataAccessLayer.ExecuteNonQuery(transaction, CommandType.Text, "DELETE FROM dbo_RatingVapor"))
        transaction.Commit()
        connection.Close()
        ' The count is read through a new connection after Close, so zero shows that the delete
        ' was committed; COUNT gives an Int64, hence 0L.
        Assert.Equal(0L, clsDataAccessLayer.ExecuteScalar(Ratings, CommandType.Text, "SELECT COUNT(*) FROM dbo_RatingVapor"))
    End Sub

    <Fact>
    Public Sub ReportsMissingFilesBadQueriesAndMissingRows()
        ' MakeFolder never creates X.mdb, and Open uses ReadWrite mode, so the file is not created
        ' and the calls below fail.
        Dim missing As String = Jet(Folder, "X")
        Assert.ThrowsAny(Of Exception)(Function() clsDataAccessLayer.GetDatatable(missing, CommandType.Text, "SELECT 1"))
        Assert.ThrowsAny(Of Exception)(Function() clsDataAccessLayer.ExecuteNonQuery(missing, CommandType.Text, "DELETE FROM CompressorList"))
        Dim connection As New OleDbConnection(Ratings)
        connection.Open()
        Assert.ThrowsAny(Of Exception)(Function() clsDataAccessLayer.ExecuteNonQuery(connection, CommandType.Text, "DELETE FROM Nowhere"))
        Dim transaction As OleDbTransaction = connection.BeginTransaction()
        Assert.ThrowsAny(Of Exception)(Function() clsDataAccessLayer.ExecuteNonQuery(transaction, CommandType.Text, "DELETE FROM Nowhere"))
        connection.Close()
        ' Where the other helpers throw on a bad query, this one is expected to return Nothing.
        Assert.Null(clsDataAccessLayer.GetRefrigerantTable("SELECT Nothing FROM Nowhere", Ratings))
        ' ExecuteScalar gives Nothing when no row matches, not DBNull.
        Assert.Null(clsDataAccessLayer.ExecuteScalar(Ratings, CommandType.Text, "SELECT FC_Model FROM CompressorList WHERE FC_Model = 'none'"))
    End Sub

    <Fact>
    Public Sub ClosesTheConnectionsItOpens()
        ' The test uses its own folder so that no other test can hold this file open.
        Dim folder As String = MakeFolder()
        Dim ratings As String = Jet(folder, "P")
        clsDataAccessLayer.ExecuteScalar(ratings, CommandType.Text, "SELECT 1")
        clsDataAccessLayer.ExecuteDataset(ratings, CommandType.Text, "SELECT 1")
        ' Pooled SQLite connections can keep the file open after Close; clearing the pools leaves
        ' only handles that were never closed.
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
        ' Each entry under /proc/self/fd is a link to a file this process has open, so the check
        ' only works on Linux.
        Dim opened = Directory.GetFiles("/proc/self/fd").Select(Function(fd) New FileInfo(fd).LinkTarget)
        Assert.DoesNotContain(Path.Combine(folder, "Data", "P.mdb"), opened)
    End Sub
End Class
