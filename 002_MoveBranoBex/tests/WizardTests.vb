Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>
''' Tests that drive the migration wizard through the Wizard helper and check both its transcript
''' and the files it leaves behind. Each test may first call InstallProduct, which lays down an
''' installed product with optional cases, templates and favourites. It then passes Steps a script
''' of actions such as answers to messages, clicks, browse entries, key presses and state probes,
''' and asserts on the text Steps returns. The OldComputer tests check the zip the wizard writes.
''' The NewComputer tests hand it a zip built by MakeMigrationFile and check where each entry lands.
''' Each Wizard sits in a Using block, so it is disposed even when an assert fails.
''' </summary>
Public Class WizardTests

    <Fact>
    Public Sub Start_WarnsWhenTheProductsSettingsAreMissing()
        Using w As New Wizard
            ' No InstallProduct here, so the first step answers the not-found warning. The state
            ' probe then shows that Back and Next are both disabled on the start page, and the
            ' wizard still exits with 0 after Cancel.
            Dim seen = w.Steps("message:OK", "state", "click:btnCancel")
            Assert.Contains("message BranoBex not found: BranoBex does not appear to be installed", seen)
            Assert.Contains("state PageStart back=False next=False", seen)
            Assert.Contains("exit 0", seen)
        End Using
    End Sub

    <Fact>
    Public Sub Start_RemindsToCloseARunningBranoBex()
        Using w As New Wizard
            w.InstallProduct()
            ' A copy of /bin/sleep carrying the program's name means a process by that name is
            ' running while the wizard starts.
            Dim fakeProgram = Path.Combine(w.Home, "branobex")
            File.Copy("/bin/sleep", fakeProgram)
            ' The argument 120 keeps the process alive for two minutes, longer than the steps
            ' need. Kill in Finally ends it even when an assert throws.
            Using running = Process.Start(fakeProgram, "120")
                Try
                    Dim seen = w.Steps("message:OK", "click:btnCancel")
                    Assert.Contains("message Close BranoBex Reminder: Reminder: make sure that BranoBex is closed", seen)
                    Assert.Contains("exit 0", seen)
                Finally
                    running.Kill()
                End Try
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Navigation_NextWaitsForAFile_AndBackFromOpenLeadsToTheStart()
        Using w As New Wizard
            w.InstallProduct()
            ' Four state probes give the four state lines. Browsing an empty path leaves Next
            ' disabled, and Cancel adds the exit line.
            Dim seen = w.Steps("click:clnkFinishMigration", "state", "browse:ButtonEditOpen=", "state", "click:btnBack", "state",
                               "click:clnkStartMigration", "state", "click:btnCancel")
            ' The split on line feeds, with empty entries removed and each line trimmed, ignores
            ' blank lines, carriage returns and indentation. Because this is an exact match, the
            ' transcript may hold no other non-empty line, so no message may appear along this
            ' path.
            Assert.Equal({"state PageOpenMigration back=True next=False", "state PageOpenMigration back=True next=False",
                          "state PageStart back=False next=False", "state PageSaveFile back=True next=False", "exit 0"},
                         seen.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub F1_ShowsTheAboutBox()
        Using w As New Wizard
            w.InstallProduct()
            ' F1 opens frmAbout. The form probe records its caption and text, and pressing its OK
            ' button closes it before Cancel ends the wizard.
            Dim seen = w.Steps("key:F1", "form:frmAbout", "press:frmAbout.btnOK", "click:btnCancel")
            Assert.Contains("form frmAbout: BranoBex Migration Wizard | Version 2.8.0.0", seen)
            Assert.Contains("exit 0", seen)
        End Using
    End Sub

    <Fact>
    Public Sub OldComputer_CreatesAMigrationFile()
        Using w As New Wizard
            Dim alternate = Path.Combine(w.Home, "elsewhere", "doe")
            ' Arguments follow the BranoBexInstall syntax of case=, template= and favorite=. Only
            ' the Doe case names an alternate folder, which is placed under Home.
            w.InstallProduct("case=MA/Divorce/Doe v. Doe=" & alternate, "case=RI/Probate/Estate of Roe",
                             "template=MA/Divorce/Motions/Motion to Modify.docx", "favorite=MA/Divorce/Complaint.docx")
            Dim zip = Path.Combine(w.Home, "migration.zip")
            ' Browsing to a target zip is what turns Next on for PageSaveFile, as the first assert
            ' checks.
            Dim seen = w.Steps("click:clnkStartMigration", "browse:ButtonEditBrowse=" & zip, "state", "click:btnNext", "page:PageFinish", "click:btnFinish")
            Assert.Contains("state PageSaveFile back=True next=True", seen)
            Assert.Contains("page PageFinish", seen)
            Assert.Contains("exit 0", seen)

            Using archive = ZipFile.OpenRead(zip)
                Dim names = archive.Entries.Select(Function(e) e.FullName).ToList
                ' The case with an alternate folder has its files copied into Cases\state\aop\index.
                Assert.Contains("Cases/MA/Divorce/1/Doe v. Doe notes.txt", names)
                Assert.Contains("My Templates/MA/Divorce/Motions/Motion to Modify.docx", names)
                Assert.Contains("favoritedocs.sqlite", names)
                Assert.Contains("usertemplates.sqlite", names)
                ' Here the database is stored under its .db3 name, while MakeMigrationFile writes
                ' it as branobex.mdb for the restore side.
                Assert.Contains("branobex.db3", names)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub OldComputer_ClosesWhenTheDatabaseIsMissing()
        Using w As New Wizard
            w.InstallProduct()
            ' The database is deleted after installing, so the registry settings stay and only the
            ' database file is missing.
            File.Delete(Path.Combine(w.Install, "branobex.db3"))
            Dim zip = Path.Combine(w.Home, "migration.zip")
            Dim seen = w.Steps("click:clnkStartMigration", "browse:ButtonEditBrowse=" & zip, "click:btnNext", "message:OK")
            Assert.Contains("message Unexpected Error: There was a serious problem that prevented the migration utility from opening", seen)
            Assert.Contains("exit 0", seen)
            ' The failed run must leave no partial zip at the chosen path.
            Assert.False(File.Exists(zip))
        End Using
    End Sub

    ''' <summary>
    ''' A migration file as the old computer's wizard writes it, with the database under the name
    ''' the restore side looks for, and one entry that climbs out of its folder.
    ''' </summary>
    Private Shared Function MakeMigrationFile(ByVal w As Wizard, ByVal withDatabase As Boolean) As String
        ' This uses restore.zip, a different name from migration.zip, so it cannot be mistaken for
        ' a file the wizard wrote.
        Dim zip = Path.Combine(w.Home, "restore.zip")
        Using archive = ZipFile.Open(zip, ZipArchiveMode.Create)
            ' "../escape.txt" checks that restoring stays inside its target folders. Concat adds
            ' the database entry only when withDatabase is True.
            For Each entry In {"Cases/MA/Divorce/1/notes.txt", "My Templates/MA/Divorce/Motions/Motion.docx", "favoritedocs.sqlite", "usertemplates.sqlite", "../escape.txt"}.
                Concat(If(withDatabase, {"branobex.mdb"}, {}))
                Using writer As New StreamWriter(archive.CreateEntry(entry).Open())
                    ' Each entry's content names the entry, so the asserts can tell restored files
                    ' from installed ones.
                    writer.Write("from the old computer: " & entry)
                End Using
            Next
        End Using
        Return zip
    End Function

    <Fact>
    Public Sub NewComputer_RestoresEachEntryToItsFolder_AfterBackingUpTheDatabase()
        Using w As New Wizard
            w.InstallProduct()
            ' These bytes are read before the restore so they can be compared with the backup the
            ' wizard makes.
            Dim originalDatabase = File.ReadAllBytes(Path.Combine(w.Install, "branobex.db3"))
            Dim zip = MakeMigrationFile(w, True)
            Dim seen = w.Steps("click:clnkFinishMigration", "browse:ButtonEditOpen=" & zip, "click:btnNext", "message:OK")

            ' Single fails unless exactly one file matches the backup pattern.
            Dim backup = Directory.GetFiles(w.Install, "BranoBex Database Backup (*).mdb").Single
            Assert.Equal(originalDatabase, File.ReadAllBytes(backup))
            ' The database from the zip replaces branobex.mdb in the install folder, next to
            ' branobex.db3.
            Assert.Equal("from the old computer: branobex.mdb", File.ReadAllText(Path.Combine(w.Install, "branobex.mdb")))
            Assert.True(File.Exists(Path.Combine(w.Install, "Cases", "MA", "Divorce", "1", "notes.txt")))
            ' Templates are restored under TemplatesFolder, not under Install.
            Assert.True(File.Exists(Path.Combine(w.TemplatesFolder, "MA", "Divorce", "Motions", "Motion.docx")))
            Assert.Equal("from the old computer: favoritedocs.sqlite", File.ReadAllText(Path.Combine(w.UserFolder, "favoritedocs.sqlite")))
            Assert.Equal("from the old computer: usertemplates.sqlite", File.ReadAllText(Path.Combine(w.UserFolder, "usertemplates.sqlite")))
            ' The entry that climbs out of its folder must not be written to Home.
            Assert.False(File.Exists(Path.Combine(w.Home, "escape.txt")))
            ' The last step resets CaseInfo.custom1 through the Jet OLE DB provider, which exists
            ' only on Windows: it fails through the wizard's own message, and the wizard closes.
            Assert.Contains("message Error opening BranoBex database: The Migration Wizard could not open your migrated BranoBex database", seen)
            Assert.Contains("exit 0", seen)
        End Using
    End Sub

    <Fact>
    Public Sub NewComputer_RefusesAFileWithoutTheDatabase()
        Using w As New Wizard
            w.InstallProduct()
            Dim zip = MakeMigrationFile(w, False)
            Dim seen = w.Steps("click:clnkFinishMigration", "browse:ButtonEditOpen=" & zip, "click:btnNext", "message:OK")
            Assert.Contains("message Not a migration file: The file specified is not a BranoBex migration file", seen)
            ' Without the database entry nothing is restored, not even the Cases folder of the
            ' zip.
            Assert.False(Directory.Exists(Path.Combine(w.Install, "Cases", "MA")))
            Assert.Contains("exit 0", seen)
        End Using
    End Sub

    <Fact>
    Public Sub NewComputer_ClosesWhenTheProductsSettingsAreMissing()
        Using w As New Wizard
            Dim zip = MakeMigrationFile(w, True)
            ' With nothing installed, the first OK dismisses the start-page warning and the second
            ' dismisses the database-not-found message.
            Dim seen = w.Steps("message:OK", "click:clnkFinishMigration", "browse:ButtonEditOpen=" & zip, "click:btnNext", "message:OK")
            Assert.Contains("message BranoBex Database not found: The BranoBex database file was not found on this computer.", seen)
            Assert.Contains("exit 0", seen)
        End Using
    End Sub
End Class
