Imports System.IO
Imports Xunit

Public Class DocumentTests
    Inherits TempDatabase

    <Fact>
    Public Sub Documents_SaveListResetDelete()
        ' This document sets showMessage False and pc True, so later reads can check that booleans
        ' survive storage and that ResetMessages flips showMessage.
        Dim will As New Document With {.state = "MA", .aop = "Probate", .formType = "Wills", .documentFileName = "Simple Will", .fileType = "docx", .message = "Check the witnesses", .showMessage = False, .pc = True}
        will.Save()
        ' A second document under the same state but a different area of practice gives the
        ' filters something to exclude.
        Call New Document With {.state = "MA", .aop = "Divorce", .formType = "Complaint", .documentFileName = "Complaint for Divorce", .fileType = "docx"}.Save()
        ' GetDocument loads an independent object by id. SaveAsNew writes it as a further row with
        ' a new id, which leaves three MA documents.
        Dim copy = Document.GetDocument(will.id)
        copy.SaveAsNew()
        Assert.NotEqual(will.id, copy.id)

        ' The arguments are state, area of practice, then search text, and an empty string skips
        ' that filter. "will" matches "Wills" and "Simple Will" regardless of case, so it finds
        ' the original and its copy: two rows.
        Assert.Equal(3, Document.GetDocuments("MA").Count)
        Assert.Equal(2, Document.GetDocuments("MA", "Probate").Count)
        Assert.Equal(1, Document.GetDocuments("", "", "Complaint").Count)
        Assert.Equal(2, Document.GetDocuments("", "", "will").Count)
        Assert.True(Document.GetDocument(will.id).pc)

        ' The will was saved with showMessage False, and ResetMessages turns it back on.
        Document.ResetMessages()
        Assert.True(Document.GetDocument(will.id).showMessage)

        ' Deleting by state and area removes the will and its copy in one call, leaving only the
        ' complaint.
        Document.DeleteDocuments("MA", "Probate")
        Assert.Equal({"Complaint for Divorce"}, Document.GetDocuments().Cast(Of Document).Select(Function(d) d.documentFileName).ToArray)
    End Sub
End Class

''' <summary>
''' The per-user databases (user templates, favourites) live under the ApplicationData folder,
''' which Mono takes from XDG_CONFIG_HOME: each test points it at its own temp folder.
''' </summary>
Public Class PerUserDocumentTests
    Inherits TempDatabase

    ''' <summary>
    ''' Sits inside the test's temp folder, so it is deleted with it.
    ''' </summary>
    Private ReadOnly configHome As String = Path.Combine(Folder, "config")
    ''' <summary>
    ''' Kept so Finish can put the variable back and the redirect does not reach other tests in the
    ''' same process.
    ''' </summary>
    Private ReadOnly oldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    ' The product's own per-user folder of user templates, which the installed program makes.
    Private ReadOnly userFolder As String = Path.Combine(configHome, "Promethean Software Corporation", "BranoBex", "2.8.0.0")

    ''' <summary>
    ''' TempDatabase's constructor has already run, so the main database exists before the per-user
    ''' folder is made and the variable redirected.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(userFolder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
    End Sub

    ''' <summary>
    ''' TempDatabase.Dispose calls this before closing the main database. A previously unset
    ''' variable is restored by removing it.
    ''' </summary>
    Protected Overrides Sub Finish()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", oldConfigHome)
    End Sub

    <Fact>
    Public Sub UserTemplates_AreCreatedOnFirstUse_ImportingTheOldOnes()
        ' On a first run the per-user folders do not exist yet.
        Directory.Delete(Path.Combine(configHome, "Promethean Software Corporation"), True)
        ' A separate raw connection writes the row straight into the main database's UserTemplates
        ' table, giving the per-user database a row to import.
        Using conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & DatabasePath)
            conn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand("INSERT INTO UserTemplates (State, AOP, FormType, DocumentFileName, FileType, pc, Message, showMessage) VALUES ('MA', 'Probate', 'Wills', 'Old Will', 'doc', 0, 'Read me', 0)", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Each test opens the user templates of its own folder; the library keeps one connection.
        UserTemplatesDB.OpenDatabase()
        ' The per-user folder was deleted, so opening recreates it with usertemplates.sqlite, and
        ' the first listing holds only the row imported from the main database.
        Dim imported = UserTemplate.GetDocuments().Cast(Of UserTemplate).ToList
        Assert.Equal({"Old Will"}, imported.Select(Function(t) t.documentFileName).ToArray)
        Assert.True(File.Exists(Path.Combine(userFolder, "usertemplates.sqlite")))

        Dim lease As New UserTemplate With {.state = "RI", .aop = "RealEstate", .formType = "Leases", .documentFileName = "Lease", .fileType = "docx"}
        lease.Save()
        Assert.Equal("Lease", UserTemplate.GetDocument(lease.id).documentFileName)
        ' Each filter hits exactly one of the two templates: state RI, area Probate, and text
        ' "lease" matching "Lease" despite the case.
        Assert.Equal(1, UserTemplate.GetDocuments("RI").Count)
        Assert.Equal(1, UserTemplate.GetDocuments("", "Probate").Count)
        Assert.Equal(1, UserTemplate.GetDocuments("", "", "lease").Count)

        ' The imported template was stored with showMessage 0, so after the reset it reads True.
        UserTemplate.ResetMessages()
        Assert.True(UserTemplate.GetDocuments("MA").Cast(Of UserTemplate).Single.showMessage)
        lease.Delete()
        ' After Delete, GetDocument for the removed id returns an object whose id is 0 rather than
        ' Nothing.
        Assert.Equal(0L, UserTemplate.GetDocument(lease.id).id)
    End Sub

    <Fact>
    Public Sub UserTemplates_KeepLowercaseTextInTheirValues()
        UserTemplatesDB.OpenDatabase()
        ' Every value holds lowercase "text", inside a word or standing alone. The loop checks it
        ' comes back unchanged, both by id and through the state listing.
        Dim letter As New UserTemplate With {.state = "MA", .aop = "Divorce", .formType = "Context letter", .documentFileName = "Contract text", .fileType = "docx", .message = "see the text first"}
        letter.Save()
        For Each found As UserTemplate In {UserTemplate.GetDocument(letter.id), UserTemplate.GetDocuments("MA")(0)}
            Assert.Equal({"Context letter", "Contract text", "see the text first"}, {found.formType, found.documentFileName, found.message})
        Next
    End Sub

    <Fact>
    Public Sub Favorites_AddCountListRemove()
        Dim will As New Document With {.state = "MA", .aop = "Probate", .formType = "Wills", .documentFileName = "Simple Will", .fileType = "docx"}
        ' Saving the same document twice leaves one favourite, so three saves give a count of 2.
        FavoriteDocs.SaveToFavorites(will)
        FavoriteDocs.SaveToFavorites(will)
        FavoriteDocs.SaveToFavorites(New Document With {.state = "RI", .aop = "Probate", .documentFileName = "Codicil", .fileType = "docx"})
        Assert.Equal(2, FavoriteDocs.GetFavoritesCount())
        ' An empty argument skips that filter: both favourites are Probate, and only one is MA.
        Assert.Equal(2, FavoriteDocs.GetFavorites("", "Probate").Count)
        Assert.Equal({"Simple Will"}, FavoriteDocs.GetFavorites("MA", "").Cast(Of Document).Select(Function(d) d.documentFileName).ToArray)
        FavoriteDocs.RemoveFromFavorites(will)
        Assert.Equal(1, FavoriteDocs.GetFavoritesCount())
    End Sub

    <Fact>
    Public Sub Favorites_SavingAgain_UpdatesTheMatchedFavoriteOnly()
        FavoriteDocs.SaveToFavorites(New Document With {.state = "MA", .aop = "Divorce", .documentFileName = "Complaint", .fileType = "docx", .message = "first"})
        FavoriteDocs.SaveToFavorites(New Document With {.state = "MA", .aop = "Divorce", .documentFileName = "Motion to Modify", .fileType = "docx", .message = "second"})
        ' This is the id of the complaint in the favourites database.
        Dim complaintId = FavoriteDocs.GetFavorites("MA", "").Cast(Of Document).Single(Function(d) d.documentFileName = "Complaint").id
        ' The same document as loaded from the main database, whose id there is the first favourite's.
        FavoriteDocs.SaveToFavorites(New Document With {.id = complaintId, .state = "MA", .aop = "Divorce", .documentFileName = "Motion to Modify", .fileType = "docx", .message = "changed"})
        ' The favourite is matched by its fields, not its id. The Motion to Modify favourite takes
        ' the new message, while the complaint, whose id was passed, keeps "first".
        Assert.Equal({"Complaint first", "Motion to Modify changed"}, FavoriteDocs.GetFavorites("MA", "").Cast(Of Document).Select(Function(d) d.documentFileName & " " & d.message).OrderBy(Function(s) s).ToArray)
    End Sub

    <Fact>
    Public Sub Favorites_UpgradeTheOldCounterIdColumn_KeepingTheRows()
        ' The favourites file sits directly in the per-user application data folder, which the
        ' redirected XDG_CONFIG_HOME places under the test's temp folder.
        Dim favorites = Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "favoritedocs.sqlite")
        Using conn As New System.Data.SQLite.SQLiteConnection("Data Source=" & favorites)
            conn.Open()
            ' An old-style table with Access type names and a row with id 5 is written before the
            ' library first opens the file.
            Using cmd As New System.Data.SQLite.SQLiteCommand("CREATE TABLE DocumentInfo (ID Counter, State Text(50), AOP Text(50), FormType Text(255), FileType Text(50), ChildChooser YesNo, DocumentFileName Text(250), Message Memo, showMessage YesNo, pc YesNo); INSERT INTO DocumentInfo VALUES (5, 'MA', 'Probate', 'Wills', 'docx', 0, 'Old Will', '', 0, 0)", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Reading favourites upgrades the table and keeps the row with its id of 5.
        Dim kept = FavoriteDocs.GetFavorites("MA", "").Cast(Of Document).Single
        Assert.Equal(5L, kept.id)
        Assert.Equal("Old Will", kept.documentFileName)
        ' After the upgrade new rows are numbered: the next save gets 6, one past the largest kept
        ' id.
        FavoriteDocs.SaveToFavorites(New Document With {.state = "MA", .aop = "Probate", .documentFileName = "New Will", .fileType = "docx"})
        Assert.Contains(6L, FavoriteDocs.GetFavorites("MA", "").Cast(Of Document).Select(Function(d) d.id))
    End Sub

    <Fact>
    Public Sub DocumentsDB_ListsInstalledStatesAndAops()
        Dim docsPath = Path.Combine(Folder, "documents.sqlite")
        DocumentsDB.OpenDatabase(docsPath)
        ' The inserts are bracketed by BeginLargeWrite and EndLargeWrite, and the listings run
        ' only after EndLargeWrite.
        DocumentsDB.BeginLargeWrite()
        ' RI/Probate appears twice, so the listings must collapse duplicates: two states, two
        ' areas, three state-area pairs.
        For Each row In {({"MA", "Probate"}), ({"MA", "Divorce"}), ({"RI", "Probate"}), ({"RI", "Probate"})}
            Using cmd = DocumentsDB.NewCommand("INSERT INTO [DocumentInfo] (State, AOP, DocumentFileName) VALUES (" & DocumentsDB.QuoteStringSQL(row(0)) & ", " & DocumentsDB.QuoteStringSQL(row(1)) & ", 'x')")
                cmd.ExecuteNonQuery()
            End Using
        Next
        DocumentsDB.EndLargeWrite()

        Assert.Equal({"MA", "RI"}, DocumentsDB.GetInstalledStates().Cast(Of String).OrderBy(Function(s) s).ToArray)
        Assert.Equal({"Divorce", "Probate"}, DocumentsDB.GetDistinctAOPs().Cast(Of String).OrderBy(Function(s) s).ToArray)
        ' GetInstalledAOPs counts distinct state-area pairs, giving 3 against GetDistinctAOPs' 2.
        Assert.Equal(3, DocumentsDB.GetInstalledAOPs().Count)
        Assert.Equal({"MA/Divorce", "MA/Probate", "RI/Probate"}, DocumentsDB.GetInstalledAOPObjects().Cast(Of AOPInfo).Select(Function(a) a.state & "/" & a.aop).OrderBy(Function(s) s).ToArray)
        Assert.Equal({"Probate"}, DocumentsDB.GetAOPsByState("RI").Cast(Of String).ToArray)
        Assert.Equal(New Version(1, 0, 0, 0), DocumentsDB.GetDatabaseVersion())
    End Sub
End Class
