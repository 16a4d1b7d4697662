Imports Microsoft.Data.Sqlite

''' <summary>
''' Makes Data/P.mdb and Data/E.mdb from the shipped P.sql and E.sql under a new folder.
''' </summary>
Public Module Databases
    ''' <summary>
    ''' The folder that the rating tests point setWorkingDir at; they only read it.
    ''' </summary>
    Public ReadOnly Folder As String = MakeFolder()

    Public Function MakeFolder() As String
        Dim folder As String = Directory.CreateTempSubdirectory("pss").FullName
        Directory.CreateDirectory(Path.Combine(folder, "Data"))
        For Each name As String In {"P", "E"}
            Using connection As New SqliteConnection("Data Source=" & Path.Combine(folder, "Data", name & ".mdb"))
                connection.Open()
                Dim command As SqliteCommand = connection.CreateCommand()
                command.CommandText = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, name & ".sql"))
                command.ExecuteNonQuery()
            End Using
        Next
        Return folder
    End Function

    ''' <summary>
    ''' A Jet connection string, as the library writes them, to a database of the folder.
    ''' </summary>
    Public Function Jet(ByVal folder As String, ByVal name As String) As String
        Return "Provider=Microsoft.Jet.Oledb.4.0; Data Source=" & folder & "\Data\" & name & ".mdb;Jet OLEDB:Database Password=<database-password>;"
    End Function
End Module
