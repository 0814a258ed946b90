Imports System.IO

''' <summary>
''' Each test gets a new .db3 database, made through TL2Database.CreateNewDatabase in a temp
''' folder, opened as the library's one current database.
''' </summary>
Public MustInherit Class TempDatabase
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "teldaria-" & Guid.NewGuid.ToString("N"))
    Protected ReadOnly DatabasePath As String

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        DatabasePath = Path.Combine(Folder, "branobex.db3")
        TL2Database.CreateNewDatabase(DatabasePath)
        TL2Database.OpenDatabase(DatabasePath)
        TL2Database.OpenDatabase()
    End Sub

    Protected Overridable Sub Finish()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
        TL2Database.ForceCloseDatabase()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>
''' Rows that only the product's main program writes (the firm's own attorneys) are put in with
''' plain SQL on a connection of the test's own.
''' </summary>
Public Module TestRows
    Public Sub AddFirmAttorney(ByVal databasePath As String, ByVal fullName As String, ByVal email As String)
        Using conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & databasePath)
            conn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand("INSERT INTO AttorneyInfo (FullName, email) VALUES (@name, @email)", conn)
                cmd.Parameters.AddWithValue("@name", fullName)
                cmd.Parameters.AddWithValue("@email", email)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module
