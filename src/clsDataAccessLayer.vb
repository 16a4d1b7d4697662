' Wraps OLE DB access in shared helpers that run command text or a stored procedure and return a
' row count, a DataSet, a single value, a DataTable or an open reader. Each family has overloads
' that take a connection string, a caller's connection or a transaction. The string overloads open
' their own connection and hand it to the connection overload, and the transaction overloads use
' the transaction's connection. The Execute families go through PrepareCommand, which opens the
' connection if needed, sets up the command and attaches parameters; afterwards the parameter
' collection is cleared so the same parameter objects can be attached again later.
Imports System.Data.OleDb

Public NotInheritable Class clsDataAccessLayer
#Region " Private methods, variables, and constructors "
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds the given parameters to the command in array order. OLE DB binds parameters by position
    ''' rather than by name, so the array must follow the order of the placeholders in the command
    ''' text.
    ''' </summary>
    Private Shared Sub AttachParameters(ByVal oledbcmdCommand As OleDbCommand, ByVal prmCommandParameters() As OleDbParameter)
        For Each prmParameter As OleDbParameter In prmCommandParameters
            ' Only an InputOutput parameter whose Value is Nothing is changed, to DBNull, so it
            ' goes to the database as a null; input and output parameters are added exactly as
            ' given.
            If prmParameter.Direction = ParameterDirection.InputOutput And prmParameter.Value Is Nothing Then
                prmParameter.Value = DBNull.Value
            End If
            oledbcmdCommand.Parameters.Add(prmParameter)
        Next
    End Sub

    ''' <summary>
    ''' Copies values into parameters by index, so value i goes to parameter i. For example, three
    ''' parameters with two values throw ArgumentException before any value is assigned.
    ''' </summary>
    Private Shared Sub AssignParameterValues(ByVal prmCommandParameters() As OleDbParameter, ByVal objParameterValues() As Object)
        If (prmCommandParameters Is Nothing And objParameterValues Is Nothing) Then Return
        If prmCommandParameters.Length <> objParameterValues.Length Then
            Throw New ArgumentException("Parameter count does not match Parameter Value count.")
        End If
        Dim i As Int16
        For i = 0 To prmCommandParameters.Length - 1
            prmCommandParameters(i).Value = objParameterValues(i)
        Next
    End Sub

    ''' <summary>
    ''' Opens the connection only when it is not already Open, so a closed connection passed by a
    ''' caller is left open afterwards unless the caller closes it.
    ''' </summary>
    Private Shared Sub PrepareCommand(ByVal cmdoledbCommand As OleDbCommand, ByVal oledbconConnection As OleDbConnection, ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal prmCommandParameters() As OleDbParameter)
        If oledbconConnection.State <> ConnectionState.Open Then oledbconConnection.Open()
        cmdoledbCommand.Connection = oledbconConnection
        cmdoledbCommand.CommandText = strCommandText
        ' A command on a connection with a pending transaction must carry that transaction, which
        ' is why the transaction overloads pass it through here.
        If Not trnTransaction Is Nothing Then cmdoledbCommand.Transaction = trnTransaction
        cmdoledbCommand.CommandType = enumCommandType

        ' The no-parameter overloads pass a null array, so nothing is attached.
        If Not prmCommandParameters Is Nothing Then
            AttachParameters(cmdoledbCommand, prmCommandParameters)
        End If
        Return
    End Sub
#End Region

#Region "ExecuteNonQuery"

    Public Shared Function ExecuteNonQuery(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strcommandText As String) As Integer
        ' The typed Nothing selects the ParamArray overload and gives it a null array rather than
        ' an array holding one Nothing element, so PrepareCommand attaches no parameters.
        Return ExecuteNonQuery(strConnectionString, enumCommandType, strcommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' This overload owns its connection. The Finally block closes and disposes it whether the
    ''' command succeeds or throws, and the bare Throw rethrows with the original stack trace.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strcommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As Integer
        'create & open an OleDbConnection
        Dim conConnection As New OleDbConnection(strConnectionString)
        Try
            conConnection.Open()
            Return ExecuteNonQuery(conConnection, enumCommandType, strcommandText, arrCommandParameters)
        Catch eX As Exception
            Throw
        Finally
            conConnection.Close()
            conConnection.Dispose()
        End Try

    End Function

    Public Shared Function ExecuteNonQuery(ByVal oledbconConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As Integer
        Return ExecuteNonQuery(oledbconConnection, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' The caller owns the connection and it stays open after the call. The result is the
    ''' provider's affected-row count, which is -1 for statements that change no rows, such as a
    ''' SELECT.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal oledbconConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As Integer
        Dim cmdoledbCommand As New OleDbCommand
        Try
            Dim intProcessed As Integer
            PrepareCommand(cmdoledbCommand, oledbconConnection, Nothing, enumCommandType, strCommandText, arrCommandParameters)
            intProcessed = cmdoledbCommand.ExecuteNonQuery()
            ' Detaches the parameters, because an OleDbParameter can belong to only one parameter
            ' collection; without this, passing the same parameter objects to a later call would
            ' throw. On an exception this step is skipped, but the command is still disposed.
            cmdoledbCommand.Parameters.Clear()
            Return intProcessed
        Catch eX As Exception
            Throw
        Finally
            cmdoledbCommand.Dispose()
        End Try
    End Function

    Public Shared Function ExecuteNonQuery(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As Integer
        Return ExecuteNonQuery(trnTransaction, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' Runs on the transaction's own connection and never closes it; committing or rolling back
    ''' stays with the caller.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strcommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As Integer
        Dim cmdoledbCommand As New OleDbCommand
        Try
            Dim intProcessed As Integer
            PrepareCommand(cmdoledbCommand, trnTransaction.Connection, trnTransaction, enumCommandType, strcommandText, arrCommandParameters)
            intProcessed = cmdoledbCommand.ExecuteNonQuery()
            cmdoledbCommand.Parameters.Clear()
            Return intProcessed
        Catch eX As Exception
            Throw
        Finally
            cmdoledbCommand.Dispose()
        End Try
    End Function

#End Region

#Region "ExecuteDataSet"

    Public Shared Function ExecuteDataset(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As DataSet
        Return ExecuteDataset(strConnectionString, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' The connection is closed in Finally once the DataSet is filled; the DataSet holds its own
    ''' copy of the rows and stays usable after the connection is closed.
    ''' </summary>
    Public Shared Function ExecuteDataset(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strcommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As DataSet
        Dim conConnection As New OleDbConnection(strConnectionString)
        Try
            conConnection.Open()
            Return ExecuteDataset(conConnection, enumCommandType, strcommandText, arrCommandParameters)
        Finally
            conConnection.Close()
        End Try
    End Function

    Public Shared Function ExecuteDataset(ByVal conConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As DataSet
        Return ExecuteDataset(conConnection, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' PrepareCommand has already opened the connection, and Fill leaves a connection in the state
    ''' it found it, so the caller's connection stays open. A command that returns several result
    ''' sets fills tables named Table, Table1 and so on.
    ''' </summary>
    Public Shared Function ExecuteDataset(ByVal conConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As DataSet
        Dim cmdoledbCommand As New OleDbCommand
        Dim dsData As New DataSet
        PrepareCommand(cmdoledbCommand, conConnection, Nothing, enumCommandType, strCommandText, arrCommandParameters)
        Dim daAdapter As New OleDbDataAdapter(cmdoledbCommand)
        daAdapter.Fill(dsData)
        cmdoledbCommand.Parameters.Clear()
        Return dsData
    End Function

    Public Shared Function ExecuteDataset(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As DataSet
        Return ExecuteDataset(trnTransaction, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' Same as the connection overload, but enlisted in the transaction and run on its connection.
    ''' </summary>
    Public Shared Function ExecuteDataset(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As DataSet
        Dim cmdoledbCommand As New OleDbCommand
        Dim dsData As New DataSet
        PrepareCommand(cmdoledbCommand, trnTransaction.Connection, trnTransaction, enumCommandType, strCommandText, arrCommandParameters)
        Dim daAdapter As New OleDbDataAdapter(cmdoledbCommand)
        daAdapter.Fill(dsData)
        cmdoledbCommand.Parameters.Clear()
        Return dsData
    End Function

#End Region

#Region "ExecuteScalar"

    Public Shared Function ExecuteScalar(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As Object
        Return ExecuteScalar(strConnectionString, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' The result is the first column of the first row. It is Nothing when no row comes back and
    ''' DBNull when that value is a database null, so callers should check for both before
    ''' converting.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As Object

        Dim conConnection As New OleDbConnection(strConnectionString)
        Try
            'create & open an OleDbConnection
            conConnection.Open()
            Return ExecuteScalar(conConnection, enumCommandType, strCommandText, arrCommandParameters)
        Catch eX As Exception
            Throw
        Finally
            conConnection.Close()
        End Try
    End Function

    Public Shared Function ExecuteScalar(ByVal oledbconConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As Object
        Return ExecuteScalar(oledbconConnection, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' The connection is left open, as in the other connection overloads.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal oledbconConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As Object
        Dim objValue As Object
        Dim cmdoledbCommand As New OleDbCommand

        PrepareCommand(cmdoledbCommand, oledbconConnection, Nothing, enumCommandType, strCommandText, arrCommandParameters)
        objValue = cmdoledbCommand.ExecuteScalar()
        'detach the oleDBParameters from the command object, so they can be used again
        cmdoledbCommand.Parameters.Clear()
        Return objValue
    End Function

    Public Shared Function ExecuteScalar(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As Object
        Return ExecuteScalar(trnTransaction, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' Runs within the caller's transaction on its connection, which stays open.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As Object
        Dim objValue As Object
        Dim cmdoledbCommand As New OleDbCommand

        PrepareCommand(cmdoledbCommand, trnTransaction.Connection, trnTransaction, enumCommandType, strCommandText, arrCommandParameters)
        objValue = cmdoledbCommand.ExecuteScalar()
        'detach the oleDBParameters from the command object, so they can be used again
        cmdoledbCommand.Parameters.Clear()
        Return objValue
    End Function

#End Region

    ''' <summary>
    ''' Builds its command directly instead of through PrepareCommand, so it takes no parameters and
    ''' no transaction. The connection is never opened here; Fill opens and closes it around the
    ''' read.
    ''' </summary>
    Public Shared Function GetDatatable(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As DataTable
        Dim dt As New DataTable
        Dim oleDbdaAdapter As New OleDbDataAdapter
        Dim oledbconConnection As New OleDbConnection(strConnectionString)
        Dim cmdoledbCommand As New OleDbCommand

        Try
            With cmdoledbCommand
                .CommandText = strCommandText
                .CommandType = enumCommandType
                .Connection = oledbconConnection
            End With
            With oleDbdaAdapter
                .SelectCommand = cmdoledbCommand
                .Fill(dt)

                Return dt
            End With
        Catch ex As Exception
            Throw ex

            'after finished with the part ,make it sure to clear the memory
        Finally
            oledbconConnection.Close()
            oledbconConnection.Dispose()
            cmdoledbCommand.Dispose()
            oleDbdaAdapter.Dispose()
            dt.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the query first and the connection string second, the reverse of the other methods.
    ''' Any exception is swallowed and Nothing is returned, so callers must test for Nothing instead
    ''' of catching.
    ''' </summary>
    Public Shared Function GetRefrigerantTable(ByVal strquery As String, ByVal strConnString As String) As DataTable
        Try
            Dim dt As New DataTable
            Dim ds As New DataSet
            Dim OleDbConnection As New OleDbConnection
            OleDbConnection.ConnectionString = strConnString
            ' The connection is opened explicitly, so both Fill calls leave it open until the
            ' Close further down.
            OleDbConnection.Open()
            Dim dataAdapter As New OleDbDataAdapter(strquery, OleDbConnection)
            'Passing DataAdapter to Builder to build the oldedbcommand and to Get the schema details
            Dim oleDbCmdBuilder As New OleDbCommandBuilder(dataAdapter)
            'To allow Select-operation to get the AutoIncrementing values
            oleDbCmdBuilder.RefreshSchema()
            'Fetch the schema & build the table in ds
            dataAdapter.Fill(ds, "dtDataTable")
            ' The query runs twice, once into the DataSet under the name dtDataTable and once into
            ' dt; only dt is returned.
            dataAdapter.Fill(dt)
            'allowing delete/update/Insertoperations 
            oleDbCmdBuilder.RefreshSchema()
            'Making Sure to free the resources
            dataAdapter.Dispose()
            OleDbConnection.Close()
            OleDbConnection = Nothing
            Return dt
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#Region "ExecuteReader"
    ''' <summary>
    ''' Internal means the helper opened the connection, so the reader closes it when the reader is
    ''' closed. External means the caller's connection is left open.
    ''' </summary>
    Private Enum OleDbConnectionOwnership
        Internal
        External
    End Enum 'OleDbConnectionOwnership

    ''' <summary>
    ''' Core of every ExecuteReader overload; the public ones differ only in where the connection
    ''' comes from and which ownership they pass.
    ''' </summary>
    Private Shared Function ExecuteReader(ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As OleDbParameter, ByVal connectionOwnership As OleDbConnectionOwnership) As OleDbDataReader
        'create a command and prepare it for execution
        Dim cmd As New OleDbCommand
        PrepareCommand(cmd, connection, transaction, commandType, commandText, commandParameters)
        Dim myReader As OleDbDataReader
        'create a reader
        If connectionOwnership = OleDbConnectionOwnership.External Then
            myReader = cmd.ExecuteReader()            'call ExecuteReader with the appropriate CommandBehavior
        Else
            ' With CloseConnection, closing the returned reader also closes the connection this
            ' helper was given, so nothing else has to track it.
            myReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)            'detach the OleDbParameters from the command object, so they can be used again
        End If
        cmd.Parameters.Clear()
        Return myReader
    End Function

    Public Shared Function ExecuteReader(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As OleDbDataReader
        Return ExecuteReader(strConnectionString, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' The caller must close the returned reader, since that is the only thing that closes this
    ''' connection on success.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal strConnectionString As String, ByVal enumCommandType As CommandType, ByVal strCommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As OleDbDataReader
        'create & open an OleDbConnection
        Dim conConnection As New OleDbConnection(strConnectionString)
        ' This connection belongs to the returned reader and closes when that reader is closed. It
        ' is closed here only when no reader could be made.
        conConnection.Open()
        ' An Open failure happens before the Try and propagates with nothing to close.
        Try
            'call the overload that takes a connection in place of the connection string
            Return ExecuteReader(conConnection, Nothing, enumCommandType, strCommandText, arrCommandParameters, OleDbConnectionOwnership.Internal)
        Catch eX As Exception
            conConnection.Close()
            Throw
        End Try
    End Function

    Public Shared Function ExecuteReader(ByVal conConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As OleDbDataReader
        Return ExecuteReader(conConnection, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()))
    End Function

    ''' <summary>
    ''' Closing the reader leaves this connection open. The connection cannot run other commands
    ''' while the reader is open.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal oledbconConnection As OleDbConnection, ByVal enumCommandType As CommandType, ByVal strcommandText As String, ByVal ParamArray arrCommandParameters() As OleDbParameter) As OleDbDataReader
        Return ExecuteReader(oledbconConnection, Nothing, enumCommandType, strcommandText, arrCommandParameters, OleDbConnectionOwnership.External)
    End Function

    'Same for Transaction
    Public Shared Function ExecuteReader(ByVal trnTransaction As OleDbTransaction, ByVal enumCommandType As CommandType, ByVal strCommandText As String) As OleDbDataReader
        ' Takes no parameters. The transaction's connection stays open when the reader is closed,
        ' and the reader should be closed before more commands run in the same transaction.
        Return ExecuteReader(trnTransaction.Connection, trnTransaction, enumCommandType, strCommandText, CType(Nothing, OleDbParameter()), OleDbConnectionOwnership.External)
    End Function
#End Region
End Class
