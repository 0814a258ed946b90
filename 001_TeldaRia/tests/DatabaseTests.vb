Imports System.IO
Imports Xunit

''' <summary>
''' Each test inherits TempDatabase, so it starts with a newly created and opened database in a temp
''' folder, and that folder is removed on Dispose.
''' </summary>
Public Class DatabaseTests
    Inherits TempDatabase

    <Fact>
    Public Sub CreateNewDatabase_MakesEveryTableAndLoadsTheStates()
        ' The table name doubles as the assertion message, so a failure names the table that was
        ' not created.
        For Each table As String In New String() {"AOP", "AttorneyInfo", "CaseInfo", "ChildInfo", "ClientInfo", "DocumentInfo", "reAttorneyInfo", "States", "UserTemplates", "dbversion", "CorporateParties"}
            Assert.True(TL2Database.TableExists(table), table)
        Next
        ' The column check passes even though the names differ in case from the schema, while the
        ' same column name is absent from CaseInfo.
        Assert.True(TL2Database.ColumnExists("EMAIL", "attorneyinfo"))
        Assert.False(TL2Database.ColumnExists("email", "CaseInfo"))
        Assert.False(TL2Database.TableExists("NoSuchTable"))
        Assert.Equal("Massachusetts", TL2Database.GetFullStateName("MA"))
        ' An unknown abbreviation gives an empty string, not an exception.
        Assert.Equal(String.Empty, TL2Database.GetFullStateName("XX"))
        Assert.Contains("RI", TL2Database.GetStateAbbreviations().Cast(Of String)())
    End Sub

    <Fact>
    Public Sub DatabaseVersion_DefaultsThenOnlyMovesForward()
        ' CheckDatabase runs first, so a new database reports the default of 1.0.0.0.
        TL2Database.CheckDatabase()
        Assert.Equal(New Version(1, 0, 0, 0), TL2Database.GetDatabaseVersion())
        TL2Database.SetDatabaseVersion(New Version(1, 1, 1, 0))
        TL2Database.SetDatabaseVersion(New Version(1, 0, 5, 0))
        Assert.Equal(New Version(1, 1, 1, 0), TL2Database.GetDatabaseVersion())
    End Sub

    <Fact>
    Public Sub NewCommand_TranslatesAccessSqlForSQLite()
        ' COUNTER with its named constraint becomes INTEGER NOT NULL PRIMARY KEY, MEMO becomes
        ' TEXT and text(50) becomes nvarchar(50). Executing the command then shows SQLite accepts
        ' the result.
        Dim create = TL2Database.NewCommand("CREATE TABLE Extra (id COUNTER CONSTRAINT pKeyID PRIMARY KEY, notes MEMO, name text(50))")
        Assert.Equal("CREATE TABLE Extra (id INTEGER NOT NULL PRIMARY KEY, notes TEXT, name nvarchar(50))", create.CommandText)
        create.ExecuteNonQuery()
        ' Only CREATE and ALTER get the type rewrite; LEN() is translated everywhere.
        Assert.Equal("SELECT text FROM Extra WHERE LENGTH(notes) > 0", TL2Database.NewCommand("SELECT text FROM Extra WHERE LEN(notes) > 0").CommandText)
    End Sub

    <Fact>
    Public Sub OpenDatabase_ByConnectionString_AndRefusesAMissingFile()
        ' The current database is closed so it can be reopened from a full connection string
        ' instead of a file path.
        TL2Database.ForceCloseDatabase()
        TL2Database.OpenDatabase("Data Source=" & DatabasePath & ";Version=3")
        Assert.Equal(DatabasePath, TL2Database.DatabaseFileName())
        Assert.Equal("Rhode Island", TL2Database.GetFullStateName("RI"))

        Dim missing = Path.Combine(Folder, "missing.db3")
        ' Opening a path that does not exist throws, and the next check shows the attempt did not
        ' create the file.
        Assert.Throws(Of FileNotFoundException)(Sub() TL2Database.OpenDatabase(missing))
        Assert.False(File.Exists(missing))
    End Sub

    <Fact>
    Public Sub AccessDatabase_FailsThroughTheLibrarysOwnError_WithoutJet()
        Dim mdb = Path.Combine(Folder, "branobex.mdb")
        ' Only the .mdb extension differs from the working .db3 case, and here the creation fails
        ' with an ApplicationException.
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() TL2Database.CreateNewDatabase(mdb))
        ' Under Mono the OLE DB provider factory itself is missing, so the request stops there; on
        ' Windows without Jet it stops at the ADOX stand-in. Either way no file is left behind.
        Assert.Contains("unable to create the new database file", ex.Message)
        Assert.False(File.Exists(mdb))
    End Sub
End Class
