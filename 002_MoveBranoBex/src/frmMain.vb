Imports System.Data.OleDb
Imports System.IO
Imports Ionic.Zip
Imports System.ComponentModel
Imports TeldaRia

Public Class frmMain

#Region " Form code "

  ''' <summary>
  ''' Creates a new frmMain instance. Constructor.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()

    ' This call is required by the Windows  Form Designer.
    ' Make sure to add any initialization procedure after InitializeComponent().
    DevExpress.UserSkins.BonusSkins.Register()
    InitializeComponent()
    ' Bonus skins are registered before InitializeComponent so they exist when the designer code
    ' applies the look-and-feel.
    DevExpress.Skins.SkinManager.EnableFormSkins()

  End Sub

  Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

    'If branobex.exe is running, warn the user itshould be closed for migration
    If IsBranoBexRunning() Then
      DevExpress.XtraEditors.XtraMessageBox.Show("Reminder: make sure that BranoBex is closed before you use the Migration Wizard.", "Close BranoBex Reminder", MessageBoxButtons.OK, _
                                                 MessageBoxIcon.Information)
    End If


  End Sub

  ''' <summary>
  ''' Helper function to check if Branobex process is running and returns true or false if it is running.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function IsBranoBexRunning() As Boolean

    ' GetProcessesByName takes the process name without the ".exe" extension.
    If System.Diagnostics.Process.GetProcessesByName("branobex").Length > 0 Then

      Return True

    End If

    Return False

  End Function

  ''' <summary>
  ''' Event handler to handle F1 help button
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub frmMain_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
    ' KeyPreview is set on the form, so F1 reaches this handler whichever control has focus.
    If e.KeyCode = Keys.F1 Then

      Dim aboutForm As New frmAbout
      aboutForm.ShowDialog()
      aboutForm.Dispose()

    End If
  End Sub

#End Region

#Region " Migration progress handling subs - for notifying the user of the migration's progress. "

  Private Sub MigrateSaveErrorHandler(ByVal sender As Object, ByVal e As Ionic.Zip.ZipErrorEventArgs)

    'Notify the caller of the error
    Dim messageDialogResult As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show("There was a problem adding the file: " & e.FileName & ControlChars.NewLine & _
                                                                                          "The error was: " & e.Exception.Message, "Error Adding File", MessageBoxButtons.AbortRetryIgnore, _
                                                                                          MessageBoxIcon.Error)

    'What does the user want to do?
    Select Case messageDialogResult
      ' Throw makes Save raise the error, so it reaches the Catch in CreateMigrationWorker_DoWork.
      ' Cancel stops the save.
      Case DialogResult.Abort
        e.Cancel = True
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Throw
      Case DialogResult.Retry
        ' Retry makes the library try the same entry again, which shows this dialog again if it
        ' fails again.
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Retry
      Case DialogResult.Ignore
        ' Skip leaves the entry out and carries on with the rest.
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Skip
      ' Any result other than the three buttons is treated like Abort.
      Case Else
        e.Cancel = True
    End Select

  End Sub

  Private Sub MigrateExtractErrorHandler(ByVal sender As Object, ByVal e As Ionic.Zip.ZipErrorEventArgs)

    'Notify the caller of the error
    Dim messageDialogResult As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show("There was a problem extracting the file " & e.FileName & ControlChars.NewLine & _
                                                                                          "The error was: " & e.Exception.Message, "Error Extracting File", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Hand)

    'What does the user want to do?
    Select Case messageDialogResult
      ' This works the same way as MigrateSaveErrorHandler, but for extraction. Throw sends the
      ' error to the Catch around the extract loop.
      Case DialogResult.Abort
        e.Cancel = True
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Throw
      Case DialogResult.Retry
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Retry
      Case DialogResult.Ignore
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Skip
      Case Else
        e.Cancel = True
    End Select

  End Sub

  Public Sub MigrateSaveProgress(ByVal sender As Object, ByVal e As Ionic.Zip.SaveProgressEventArgs)

    If e.EventType = ZipProgressEventType.Saving_Started Then

      Me.CreateMigrationWorker.ReportProgress(0, String.Format("Saving: {0}", e.ArchiveName))

    ElseIf e.EventType = ZipProgressEventType.Saving_BeforeWriteEntry Then

      Dim iPercent As Integer

      If e.EntriesTotal > 0 Then

        ' The guard avoids dividing by zero; with no entries, iPercent stays 0. For example, 7 of
        ' 28 saved gives 25.
        iPercent = CInt(e.EntriesSaved / e.EntriesTotal * 100)

      End If

      Me.CreateMigrationWorker.ReportProgress(iPercent, String.Format("Saving: {0}", e.CurrentEntry.FileName))

    End If

  End Sub

  Private Sub MigrateAddProgressHandler(ByVal sender As Object, ByVal e As Ionic.Zip.AddProgressEventArgs)

    Select Case e.EventType
      Case ZipProgressEventType.Adding_AfterAddEntry
        ' Every added entry reports 0, so the bar sits at 0 while entries are being added.
        Me.CreateMigrationWorker.ReportProgress(0, String.Format("Adding: {0}", e.CurrentEntry.FileName))
    End Select

  End Sub

  Public Sub MigrateExtractProgress(ByVal sender As Object, ByVal e As Ionic.Zip.ExtractProgressEventArgs)
    If e.EventType = ZipProgressEventType.Extracting_BeforeExtractAll Then

      Me.ExtractMigrationWorker.ReportProgress(0, String.Format("Restoring to: {0}", e.ExtractLocation))


    End If
  End Sub

#End Region


#Region "  Some helper function for sorting out templates during migration  "

  ' Helper function to determine whether a zip entry, extracted under the given folder,
  ' would end up inside that folder.

  Private Function IsEntryInsideFolder(ByVal baseFolder As String, ByVal entryName As String) As Boolean
    Dim fullBase As String = System.IO.Path.GetFullPath(baseFolder)
    ' The trailing separator keeps a sibling folder from matching by prefix. Without it, "C:\TL"
    ' would also match "C:\TLOld\x".
    If Not fullBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
      fullBase &= System.IO.Path.DirectorySeparatorChar
    End If

    ' Zip entry names use forward slashes, so they are switched to the Windows separator before
    ' combining. GetFullPath also resolves any ".." parts. For example, base "C:\TL\" with entry
    ' "Cases/NJ/a.doc" gives "C:\TL\Cases\NJ\a.doc", which is inside. Entry "../a.exe" gives
    ' "C:\a.exe", which is outside.
    Dim fullTarget As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(fullBase, entryName.Replace("/"c, System.IO.Path.DirectorySeparatorChar)))

    ' Windows paths are case-insensitive, so the prefix test ignores case.
    Return fullTarget.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
  End Function

  ' Helper function to determine the path of a template (not including the filename + extension of
  ' the file itself, assuming the file would live in the PC's Documents folder. This is used
  ' for migrating a PC from one computer to another.

  Private Function GetTemplatePath(ByRef thisTemplate As UserTemplate, ByRef DocumentsPath As String) As String
    ' Returns the full file path, file name included. For example, NJ, Civil, Motions, "X" and
    ' "docx" give DocumentsPath\NJ\Civil\Motions\X.docx. The fileType value carries no dot.
    Dim tempPath As String

    ' Add the state folder (New Jersey, Colorado, etc...)

    tempPath = System.IO.Path.Combine(DocumentsPath, thisTemplate.state)

    ' Add the AOP folder (Civil, Bankruptcy, Criminal, etc...)

    tempPath = System.IO.Path.Combine(tempPath, thisTemplate.aop)

    ' Add the document type (Complaint, Motions, Notices, etc...)

    tempPath = System.IO.Path.Combine(tempPath, thisTemplate.formType)

    ' Add the file's name and extension to the path and return it.

    tempPath = System.IO.Path.Combine(tempPath, thisTemplate.documentFileName & "." & thisTemplate.fileType)

    Return tempPath

  End Function

#End Region

#Region " Click events for the wizard's pages and buttons "

  Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Try

      ' An empty version setting is taken to mean BranoBex is not installed. The wizard stays open
      ' in that case.
      If GetOldSetting("tlver").Length = 0 Then

        DevExpress.XtraEditors.XtraMessageBox.Show("BranoBex does not appear to be installed on this computer, or BranoBex's" & vbCrLf & _
                                                   "settings could not be found. Please make sure BranoBex is installed before" & vbCrLf & _
                                                   "attempting to use the Migration Wizard, or contact BranoBex Technical Support.", "BranoBex not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If


    Catch ex As System.Security.SecurityException

      'User didn't have permission to read from the registry
      DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard could not read BranoBex's settings because" & vbCrLf & _
                                                 "you do not have permission to read from the registry. Check with" & vbCrLf & _
                                                 "your system administrator for help with this error. The migration" & vbCrLf & _
                                                 "wizard will now close.", "Unable to read Windows Registry", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Me.Close()

    Catch ex As ArgumentException

      'Could not find BranoBex settings in the registry
      DevExpress.XtraEditors.XtraMessageBox.Show("BranoBex does not appear to be installed on this computer." & vbCrLf & vbCrLf & _
                                                 "If BranoBex is not installed, there is nothing for the Migration" & vbCrLf & _
                                                 "Wizard to do. The Migration Wizard will now exit.", "BranoBex not found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
      Me.Close()

    Catch ex As Exception

      'Unexpected error
      DevExpress.XtraEditors.XtraMessageBox.Show("There was an unexpected problem starting the Migration Wizard." & vbCrLf & _
                                                 "Please contact BranoBex Technical Support at support@helpdesk.example" & vbCrLf & _
                                                 "or (800) 555-0100 and report the following information:" & vbCrLf & vbCrLf & _
                                                 ex.Message & vbCrLf & vbCrLf & _
                                                 "The Migration Wizard will now close.", "Unexpected Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Me.Close()
    End Try


  End Sub

  Private Sub clnkStartMigration_Click(sender As Object, e As System.EventArgs) Handles clnkStartMigration.Click
    ' Pages are ordered Start(0), SaveFile(1), CreateMigrate(2), OpenMigration(3),
    ' ExtractMigrate(4), Finish(5). One step forward from the start page is PageSaveFile.
    Me.myWizardControl.SelectedPageIndex += 1
  End Sub

  Private Sub clnkFinishMigration_Click(sender As Object, e As System.EventArgs) Handles clnkFinishMigration.Click
    ' Index 3 is PageOpenMigration, which skips the create pages.
    Me.myWizardControl.SelectedPageIndex = 3
  End Sub

  Private Sub ButtonEditBrowse_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditBrowse.ButtonClick

    'Show the save file dialog
    Me.mySaveFileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
    If Me.mySaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

      'Transfer file name to text box
      Me.ButtonEditBrowse.Text = Me.mySaveFileDialog.FileName
      ' Next stays disabled until a file has been chosen. Cancelling the dialog disables it again,
      ' even if a file was chosen earlier.
      Me.PageSaveFile.AllowNext = True

    Else

      Me.PageSaveFile.AllowNext = False

    End If

  End Sub

  Private Sub myWizardControl_CancelClick(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles myWizardControl.CancelClick

    'In case it's still running
    If Me.CreateMigrationWorker.IsBusy And Not Me.CreateMigrationWorker.CancellationPending Then
      Me.CreateMigrationWorker.CancelAsync()
    End If

    If Me.ExtractMigrationWorker.IsBusy And Not Me.ExtractMigrationWorker.CancellationPending Then
      Me.ExtractMigrationWorker.CancelAsync()
    End If

    'Close the wizard when Cancel is clicked
    Me.Close()

  End Sub

  Private Sub ButtonEditOpen_ButtonClick(sender As System.Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEditOpen.ButtonClick

    'Show the open file dialog
    Me.myOpenFileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop

    If Me.myOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
      'Transfer file name to text box
      Me.ButtonEditOpen.Text = Me.myOpenFileDialog.FileName
      ' The same rule applies here: Next is enabled only after a file is picked.
      Me.PageOpenMigration.AllowNext = True
    Else
      Me.PageOpenMigration.AllowNext = False
    End If


  End Sub


  Private Sub CreateMigrationWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles CreateMigrationWorker.DoWork

    Dim casesPath, docspath As String
    Dim dbsPath As String
    Dim favoriteDocumentsDBPath As String, userTemplatesDBPath As String
    Dim savePath As String = String.Empty

    'Get the save path if one was passed to this thread
    If Not e.Argument Is Nothing Then
      ' The argument is ButtonEditBrowse.Text, which is filled only after the save dialog returns
      ' OK.
      savePath = e.Argument
    End If

    'Report initial progress

    Me.CreateMigrationWorker.ReportProgress(0, "Reading BranoBex Settings...")

    'Read BranoBex's settings from the registry
    casesPath = GetOldSetting("CasesPath")

    docspath = GetOldSetting("DocumentsPath")

    dbsPath = GetOldSetting("databaseFileName")

    favoriteDocumentsDBPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "Promethean Software Corporation")
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "BranoBex")
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "2.8.0.0")
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "favoritedocs.sqlite")


    userTemplatesDBPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "Promethean Software Corporation")
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "BranoBex")
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "2.8.0.0")
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "usertemplates.sqlite")


    'Figure out the document templates path
    Dim TemplatePath As String

    Try
      TemplatePath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
      TemplatePath = System.IO.Path.Combine(TemplatePath, "BranoBex Document Software")
    Catch ex As DirectoryNotFoundException
      ' If the Documents folder cannot be found, templates are taken from the per-user application
      ' data folder instead.
      TemplatePath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
    Catch ex As Exception
      'Unable to open folder
      DevExpress.XtraEditors.XtraMessageBox.Show(My.Application.Info.ProductName & " could not open the folder where the template files are located - perhaps the folder has been moved or deleted?" & vbCrLf & vbCrLf & _
                                                 "The backup was not completed. The backup will now exit.", "Template Folder Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Cancel = True
      Exit Sub
    End Try

    TemplatePath = System.IO.Path.Combine(TemplatePath, "My Templates")


    'The cases path is no longer needed for the backup operation.
    'The user may or may not have accepted it as suggested in BranoBex;
    'the best locaiton for it to back up is by the database - the "real"
    'source of information. When restoring, the path will be set to what
    'it should be automatically. By comparison, documents and template
    'paths do not have a settings in BranoBex that can be accessed by
    'this program, but the cases one does.

    'Make a connection to the database and do the backup
    Me.CreateMigrationWorker.ReportProgress(50, "Connecting to BranoBex's database...")

    Try

      TL2Database.OpenDatabase(dbsPath)

    Catch ex As System.InvalidOperationException

      DevExpress.XtraEditors.XtraMessageBox.Show("The BranoBex database could not be opened because it is already open." & vbCrLf & _
                                                 "Close BranoBex or any other programs that may be accessing the BranoBex" & vbCrLf & _
                                                 "database and try running the Migration Wizard again.", "Could not open database", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = ex
      Exit Sub
    Catch ex As System.Data.OleDb.OleDbException

      DevExpress.XtraEditors.XtraMessageBox.Show("The BranoBex database could not be opened because of a connection problem." & vbCrLf & _
                                                 "The specific problem was: " & ex.Message, "Could not open database", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = ex
      Exit Sub

    Catch ex As Exception

      DevExpress.XtraEditors.XtraMessageBox.Show("There was a serious problem that prevented the migration utility from opening" & vbCrLf & _
                                                 "the BranoBex database. The problem was:" & vbCrLf & vbCrLf & _
                                                 ex.Message & vbCrLf & vbCrLf & _
                                                 "Please contact BranoBex Technical Support at support@helpdesk.example" & vbCrLf & _
                                                 "or (800) 555-0100 and report the following information:" & vbCrLf & vbCrLf & _
                                                 ex.Message & vbCrLf & vbCrLf & _
                                                 "The Migration Wizard will now close.", "Unexpected Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = ex
      Exit Sub

    End Try

    ' This count is the divisor for case progress, but the loop below walks GetCases(True, ""),
    ' not this list.
    Dim totalcases As Integer = TLCase.GetCases(False, "").Count
    Dim currentCase As Integer
    Dim currentProgress As Integer

    Me.CreateMigrationWorker.ReportProgress(0, "Processing case info...")

    ' Any error on any case stops the whole backup. The exception is stored in e.Result, so the
    ' wizard closes.
    For Each myTLCase As TLCase In TLCase.GetCases(True, "")
      'Stop copying case files if the user cancelled the wizard
      If Me.CreateMigrationWorker.CancellationPending Then
        e.Result = New OperationCanceledException()
        Exit Sub
      End If

      Try
        'Increment the current entry we are working with
        currentCase += 1

        ' For example, case 5 of 20 gives 25. CInt rounds to the nearest even number, so 2.5
        ' becomes 2.
        currentProgress = CInt(currentCase / totalcases * 100)
        ' No status text is passed, so the label keeps "Processing case info...".
        Me.CreateMigrationWorker.ReportProgress(currentProgress)

        ' custom1 holds a case's alternate folder. Only cases that have one get copied into
        ' casesPath\state\aop\index, so their files reach the archive through the Cases folder.
        If (myTLCase.custom1 <> "0") And (myTLCase.custom1 <> "") Then

          Dim newCaseBackupPath As String = My.Computer.FileSystem.CombinePath(casesPath, myTLCase.state & "\" & myTLCase.aop & "\" & myTLCase.index)
          If Not My.Computer.FileSystem.DirectoryExists(newCaseBackupPath) Then
            Try
              My.Computer.FileSystem.CreateDirectory(newCaseBackupPath)
            Catch ex As Exception
              DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard could not create the following folder:" & vbCrLf & vbCrLf & _
                                                         newCaseBackupPath & vbCrLf & vbCrLf & _
                                                         "The error encountered was: " & ex.Message & vbCrLf & _
                                                         "The Migration Wizard will now exit.", "Could not create folder", MessageBoxButtons.OK, _
                                                         MessageBoxIcon.Error)
              e.Result = ex
              Exit Sub
            End Try

          End If

          ' If the alternate folder no longer exists, the case folder is still created, but it
          ' stays empty.
          If My.Computer.FileSystem.DirectoryExists(myTLCase.custom1) Then

            'Rather than making a zip file directory out of the individual case files, copy
            'them to the cases folder, which is added to the migration file as a whole.

            Try
              'Copy the files to the path for this case
              For Each sFileName As String In My.Computer.FileSystem.GetFiles(myTLCase.custom1)

                ' Only top-level files of the alternate folder are copied. A file already in the
                ' case folder is kept, and the alternate copy is skipped. CopyFile with overwrite
                ' False would throw otherwise.
                If Not My.Computer.FileSystem.FileExists(My.Computer.FileSystem.CombinePath(newCaseBackupPath, My.Computer.FileSystem.GetFileInfo(sFileName).Name)) Then
                  My.Computer.FileSystem.CopyFile(sFileName, My.Computer.FileSystem.CombinePath(newCaseBackupPath, My.Computer.FileSystem.GetFileInfo(sFileName).Name), False)
                End If

              Next '(Each sFileName in folder)

            Catch ex As Exception
              DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard was unable to copy your BranoBex case files" & vbCrLf & _
                                                         "to a temporary location so they could be migrated. The error was:" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & _
                                                         "Because of this, the Migration Wizard is unable to continue and" & vbCrLf & _
                                                         "will now exit.", "Error copying files", MessageBoxButtons.OK, MessageBoxIcon.Error)
              e.Result = ex
              Exit Sub

            End Try

          End If

        End If

      Catch ex As Exception
        DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard was unable to read your BranoBex case information." & vbCrLf & _
                                                   "The error was: " & ex.Message & vbCrLf & _
                                                   "The Migration Wizard will now exit.", "Error reading database", MessageBoxButtons.OK, MessageBoxIcon.Error)
        e.Result = ex
        Exit Sub
      End Try 'Case

    Next 'MyTlCase

    Me.CreateMigrationWorker.ReportProgress(0, "Compressing migration file...")

    'Use the Ionic.Zip object to compress the folders...
    Dim zBranoBexBackup As ZipFile

    Try

      ' The Using block below disposes the archive even when adding or saving throws.
      zBranoBexBackup = New ZipFile(savePath)

      Using zBranoBexBackup

        'Setup the event handling for warnings, errors, etc.
        AddHandler zBranoBexBackup.AddProgress, AddressOf Me.MigrateAddProgressHandler
        AddHandler zBranoBexBackup.SaveProgress, AddressOf Me.MigrateSaveProgress
        ' The handlers are attached before any files are added, so the add events are reported
        ' too.
        AddHandler zBranoBexBackup.ZipError, AddressOf Me.MigrateSaveErrorHandler


        'Add the cases
        zBranoBexBackup.AddDirectory(casesPath, "Cases\")

        'Add the contents of the document templates folder
        Dim thisTemplatePath As String

        For Each thisUserTemplate As UserTemplate In UserTemplate.GetDocuments("", "")

          thisTemplatePath = GetTemplatePath(thisUserTemplate, TemplatePath)
          If My.Computer.FileSystem.FileExists(thisTemplatePath) Then

            ' The archive folder mirrors GetTemplatePath below TemplatePath. For example, a
            ' template with state NJ, aop Civil and form type Motions goes to "My
            ' Templates\NJ\Civil\Motions\".
            zBranoBexBackup.AddFile(thisTemplatePath, "My Templates\" & thisUserTemplate.state & "\" & thisUserTemplate.aop & "\" & thisUserTemplate.formType & "\")

          End If

        Next

        ' AddFile only records the path; the file is read at Save. The database is closed first so
        ' the .mdb is not held open while it is read.
        If TL2Database.ConnectionState = ConnectionState.Open Then
          TL2Database.CloseDatabase()
        End If

        If My.Computer.FileSystem.FileExists(favoriteDocumentsDBPath) Then

          ' An empty archive folder puts the file at the root. On restore, it is matched by
          ' file-name ending and sent to the per-user settings folder.
          zBranoBexBackup.AddFile(favoriteDocumentsDBPath, "")

        End If

        If My.Computer.FileSystem.FileExists(userTemplatesDBPath) Then
          zBranoBexBackup.AddFile(userTemplatesDBPath, "")
        End If




        'Add the database
        zBranoBexBackup.AddFile(dbsPath, "")

        'Now save everything
        zBranoBexBackup.Save()

      End Using

    Catch ex As Exception

      DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard encountered an error when creating the migration file." & vbCrLf & vbCrLf & _
                                                  ex.Message & vbCrLf & vbCrLf & _
                                                 "The Migration was not completed. The Migration Wizard will now exit.", "Error creating migration file", MessageBoxButtons.OK, MessageBoxIcon.Error)

      e.Result = ex
      Exit Sub
    Finally
      ' This also runs when a Catch exits early, so the database is never left open by this
      ' method.
      If TL2Database.ConnectionState = ConnectionState.Open Then
        TL2Database.CloseDatabase()
      End If
    End Try

  End Sub

  Private Sub myWizardControl_FinishClick(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles myWizardControl.FinishClick

    ' Close the wizard
    Me.Close()

  End Sub

  ''' <summary>
  ''' Page changed event handler for the wizard
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub myWizardControl_SelectedPageChanged(sender As System.Object, e As DevExpress.XtraWizard.WizardPageChangedEventArgs) Handles myWizardControl.SelectedPageChanged

    If e.Direction = DevExpress.XtraWizard.Direction.Forward Then

      ' Index 2 is PageCreateMigrate and index 4 is PageExtractMigrate. Work starts only when
      ' moving forward, and both pages have AllowBack set to False.
      If Me.myWizardControl.SelectedPageIndex = 2 Then
        'We're creating the migration file now; start the thread to create it
        CreateMigrationWorker.RunWorkerAsync(Me.ButtonEditBrowse.Text)

      ElseIf Me.myWizardControl.SelectedPageIndex = 4 Then
        'We're migrating from the migration file now; start the thread to migrate
        Me.ExtractMigrationWorker.RunWorkerAsync(Me.ButtonEditOpen.Text)

      End If

    End If
  End Sub

  ''' <summary>
  ''' Handles progress updates for the thread that builds the file list
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub CreateMigrationWorker_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles CreateMigrationWorker.ProgressChanged

    ' A report of exactly 100 swaps to the marquee bar. Any other value brings the position bar
    ' back.
    If e.ProgressPercentage = 100 Then
      Me.myCreateProgressBar.Visible = False
      Me.myCreateMarqueeProgressBar.Visible = True
    Else
      Me.myCreateProgressBar.Visible = True
      Me.myCreateMarqueeProgressBar.Visible = False
      Me.myCreateProgressBar.Position = e.ProgressPercentage
    End If


    ' Reports without text leave the current status line unchanged.
    If Not e.UserState Is Nothing Then
      Me.lblCreateStatus.Text = e.UserState
    End If

  End Sub

  Private Sub CreateMigrationWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CreateMigrationWorker.RunWorkerCompleted

    ' Every failure path stores its exception in e.Result, so Nothing means the whole run
    ' succeeded.
    If e.Result Is Nothing Then
      Me.lblFinishText.Text = "The migration file has been created and saved to:" & ControlChars.NewLine & ControlChars.NewLine & _
                                Me.ButtonEditBrowse.Text & ControlChars.NewLine & ControlChars.NewLine & "Copy this file to your new computer and run the Migration Wizard there to finish the migration."
      ' The last page is PageFinish, at index 5.
      Me.myWizardControl.SelectedPageIndex = Me.myWizardControl.Pages.Count - 1
    Else
      Me.Close()

    End If

  End Sub

  Private Sub ExtractMigrationWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles ExtractMigrationWorker.DoWork

    Dim myDocumentPath, myTLPath, myDBPath As String
    Dim myFileInfo As System.IO.FileInfo

    Dim backupFileName As String

    myDBPath = GetOldSetting("databaseFileName")
    myDocumentPath = GetOldSetting("DocumentsPath")

    Dim favoriteDocumentsDBPath As String, userTemplatesDBPath As String

    ' Unlike the create side, these stop at the folder, because ZipEntry.Extract takes a
    ' destination folder and appends the entry name.
    favoriteDocumentsDBPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "Promethean Software Corporation")
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "BranoBex")
    favoriteDocumentsDBPath = System.IO.Path.Combine(favoriteDocumentsDBPath, "2.8.0.0")


    userTemplatesDBPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "Promethean Software Corporation")
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "BranoBex")
    userTemplatesDBPath = System.IO.Path.Combine(userTemplatesDBPath, "2.8.0.0")

    'Figure out the document templates path
    Dim TemplatePath As String

    Try
      TemplatePath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
      TemplatePath = System.IO.Path.Combine(TemplatePath, "BranoBex Document Software")
    Catch ex As DirectoryNotFoundException
      TemplatePath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
    Catch ex As Exception
      'Unable to open folder
      DevExpress.XtraEditors.XtraMessageBox.Show(My.Application.Info.ProductName & " could not open the folder where the template files are located - perhaps the folder has been moved or deleted?" & vbCrLf & vbCrLf & _
                                                 "The backup was not completed. The backup will now exit.", "Template Folder Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Cancel = True
      Exit Sub
    End Try

    'Make sure the database file exists
    If Not My.Computer.FileSystem.FileExists(myDBPath) Then

      ' Restore requires an existing database. It is backed up below and then replaced.
      DevExpress.XtraEditors.XtraMessageBox.Show("The BranoBex database file was not found on this computer." & vbCrLf & _
                                                 "BranoBex may not be properly installed. The Migration" & vbCrLf & _
                                                 "Wizard will now close.", "BranoBex Database not found", MessageBoxButtons.OK, MessageBoxIcon.Error)

      e.Result = New FileNotFoundException("The file '" & myDBPath & "' was not found.")
      Exit Sub

    End If

    myFileInfo = My.Computer.FileSystem.GetFileInfo(myDBPath)
    ' Root-level entries, including the database and Cases, are restored into the folder of the
    ' configured database file.
    myTLPath = myFileInfo.DirectoryName

    If Not My.Computer.FileSystem.DirectoryExists(myTLPath) Then

      DevExpress.XtraEditors.XtraMessageBox.Show("The folder where BranoBex should be installed on this computer" & vbCrLf & _
                                                 "does not seem to exist. BranoBex may not be properly installed." & vbCrLf & _
                                                 "The Migration Wizard will now close.", "BranoBex folder not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = New FileNotFoundException("The path '" & myTLPath & "' was not found.")
      Exit Sub

    End If

    'Make sure the document directory exists
    If Not My.Computer.FileSystem.DirectoryExists(myDocumentPath) Then

      ' The documents folder must exist, even though nothing is extracted directly into it.
      DevExpress.XtraEditors.XtraMessageBox.Show("The folder where BranoBex's document templates should be installed" & vbCrLf & _
                                                "on this computer does not seem to exist. BranoBex may not be properly" & vbCrLf & _
                                                "installed. The Migration Wizard will now close.", "BranoBex Documents folder not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = New FileNotFoundException("The path '" & myDocumentPath & "' was not found.")
      Exit Sub

    End If

    'Make sure the migration file exists
    Dim migrationFile As String = e.Argument
    ' e.Argument is the path from ButtonEditOpen. The file is checked again here in case a
    ' removable disk was removed after it was chosen.
    If Not My.Computer.FileSystem.FileExists(migrationFile) Then

      DevExpress.XtraEditors.XtraMessageBox.Show("The migration file specified cannot be found. If this file was on" & vbCrLf & _
                                                 "a removable disk, you must keep the disk in (or connected to) your" & vbCrLf & _
                                                 "computer until the Migration Wizard is complete." & vbCrLf & vbCrLf & _
                                                 "The Migration Wizard will now close.", "Migration file not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = New FileNotFoundException("Migration file '" & migrationFile & "' was not found.")
      Exit Sub

    End If

    'Make a backup copy of the current database before it is replaced by the one
    'from the migration file.

    Try

      Dim tlImportBackupCounter As Integer = 1
      ' Slashes in the short date are replaced because they are path separators. The result looks
      ' like "BranoBex Database Backup (<date>).mdb".
      backupFileName = System.IO.Path.Combine(myTLPath, "BranoBex Database Backup (" & Date.Today.ToShortDateString.Replace("/", "-") & ").mdb")

      'If there are backups from the same day, increment the file name counter and try again until we find a 
      'filename that works.
      While My.Computer.FileSystem.FileExists(backupFileName)
        ' The first name carries no number, so numbered names start at 2. An example is "BranoBex
        ' Database Backup 2 (<date>).mdb".
        tlImportBackupCounter += 1
        backupFileName = System.IO.Path.Combine(myTLPath, "BranoBex Database Backup " & tlImportBackupCounter & " (" & Date.Today.ToShortDateString.Replace("/", "-") & ").mdb")
      End While

      ' The loop above guarantees the name is free, so the copy never overwrites an older backup.
      My.Computer.FileSystem.CopyFile(myDBPath, backupFileName)

    Catch ex As Exception
      DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard tried to make a backup copy of the current BranoBex" & vbCrLf & _
                                                 "database before replacing it with the one from your migration file, but" & vbCrLf & _
                                                 "couldn't do it because of a problem:" & vbCrLf & vbCrLf & _
                                                 ex.Message, "Unable to copy file", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = ex
      Exit Sub
    End Try

    'Now read from the zip file to restore everrything
    Try

      Dim migrationZip As ZipFile = ZipFile.Read(migrationFile)

      Using migrationZip

        'Setup the event handling for warnings, errors, extraction, etc.

        AddHandler migrationZip.ExtractProgress, AddressOf Me.MigrateExtractProgress
        AddHandler migrationZip.ZipError, AddressOf Me.MigrateExtractErrorHandler

        'Make sure we're looking at a real BranoBex Migration file
        If Not migrationZip("branobex.mdb") Is Nothing Then

          Dim entry As ZipEntry
          Dim current As Integer = 0

          For Each entry In migrationZip
            'Stop extracting if the user cancelled the wizard
            If Me.ExtractMigrationWorker.CancellationPending Then
              e.Result = New OperationCanceledException()
              Exit Sub
            End If

            current += 1

            ' Progress is reported before each entry is extracted. For example, entry 3 of 12
            ' reports 25, and 100 is reported as the last entry starts.
            Me.ExtractMigrationWorker.ReportProgress(CInt(current / migrationZip.Count * 100), entry.FileName)

            Dim targetFolder As String

            ' The prefix tests run before the file-name tests. This way a template whose name ends
            ' like a settings database still goes to the templates folder.
            If entry.FileName.StartsWith("Docs/") Then


              targetFolder = TemplatePath
            ElseIf entry.FileName.StartsWith("My Templates/") Then


              targetFolder = TemplatePath


            ElseIf entry.FileName.EndsWith("favoritedocs.sqlite") Then
              'favorite documents database.

              targetFolder = favoriteDocumentsDBPath

            ElseIf entry.FileName.EndsWith("usertemplates.sqlite") Then
              'user templates database.

              targetFolder = userTemplatesDBPath

            Else
              ' Everything else (branobex.exe, branobex.mdb, branobex.ini, cases) goes in the BranoBex folder.

              targetFolder = myTLPath
            End If

            'Only extract entries that stay inside their destination folder
            If IsEntryInsideFolder(targetFolder, entry.FileName) Then
              ' The entry name keeps its own folders. "Cases/..." lands in myTLPath\Cases, and "My
              ' Templates/..." lands in TemplatePath\My Templates. That matches the folder the
              ' create side read templates from. Existing files are replaced without asking, which
              ' is why the database was copied aside first.
              entry.Extract(targetFolder, ExtractExistingFileAction.OverwriteSilently)
            End If

          Next entry 'Each zip entry

        Else

          DevExpress.XtraEditors.XtraMessageBox.Show("The file specified is not a BranoBex migration file. (It does not contain" & vbCrLf & _
                                                     "the BranoBex database.)" & vbCrLf & vbCrLf & _
                                                     "Please try again with a ZIP file made by the BranoBex Migration Wizard." & vbCrLf & _
                                                      "The Migration Wizard will now close.", "Not a migration file", MessageBoxButtons.OK, MessageBoxIcon.Error)
          e.Result = New FileNotFoundException("Migration file '" & migrationFile & "' is not a BranoBex Migration File (no branobex.mdb found).")
          Exit Sub

        End If

      End Using


    Catch pathEx As PathTooLongException

      DevExpress.XtraEditors.XtraMessageBox.Show("There was a problem reading from the migration file - one of the file names would result in " & vbCrLf & _
                                                 "a total path & file name length greater than 256, which is the maximum supported by Windows." & vbCrLf & _
                                                 "The Migration Wizard will now close. You may need to complete this migration manually.", "Error extracting from Migration file", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = pathEx
      Exit Sub

    Catch ex As Exception
      DevExpress.XtraEditors.XtraMessageBox.Show("There was a problem reading the migration file: " & vbCrLf & vbCrLf & _
                                                   ex.Message & vbCrLf & vbCrLf & _
                                                   "The Migration Wizard will now close.", "Error reading migration file", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = ex
      Exit Sub
    End Try


    'Now we reset the Alternate Case Folder settings for each case in the database,
    'since they've just been restored to their "original" location according to the database.

    Dim myDBConnection As OleDbConnection

    Try
      ' Made inside the Try: where no OLE DB provider exists (Mono) the constructor itself throws.
      myDBConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & My.Computer.FileSystem.CombinePath(myTLPath, "branobex.mdb") & _
                                                                ";User Id=admin;Password=;")
      myDBConnection.Open()
    Catch ex As Exception
      DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard could not open your migrated BranoBex database - BranoBex may not work properly." & vbCrLf & _
                                                 "The error was: " & ex.Message & vbCrLf & _
                                                 "The Migration Wizard will now close.", "Error opening BranoBex database", MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Result = ex
      Exit Sub
    End Try

    ' The create side treats custom1 values of "0" or "" as "no alternate folder". Setting every
    ' case to '0' makes BranoBex use the restored Cases folder for all of them.
    Dim myDBCommand As OleDbCommand = New OleDbCommand("UPDATE CaseInfo SET custom1='0'", myDBConnection)
    Try
      myDBCommand.ExecuteNonQuery()
    Catch ex As Exception
      ' This failure leaves e.Result as Nothing, so the wizard still shows the success page.
      DevExpress.XtraEditors.XtraMessageBox.Show("The Migration Wizard could not update your BranoBex database to match its migrated location." & vbCrLf & _
                                                 "Because of this, you may have to reset the 'Alternate Case Folder' option on some (or all)" & vbCrLf & _
                                                 "of your cases in BranoBex." & vbCrLf & vbCrLf & _
                                                 "The problem was:" & ex.Message, "Unable to reset Alternate Case Folder options", MessageBoxButtons.OK, MessageBoxIcon.Error)
      'NOTE:  We don't exit when this has a problem
    Finally
      myDBCommand.Dispose()
    End Try

    If myDBConnection.State = ConnectionState.Open Then
      myDBConnection.Close()
    End If

  End Sub

  Private Sub ExtractMigrationWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles ExtractMigrationWorker.ProgressChanged

    ' UserState here is always the name of the entry being extracted.
    Me.myMigrateProgressBar.EditValue = e.ProgressPercentage
    Me.lblMigratingStatus.Text = e.UserState

  End Sub

  Private Sub ExtractMigrationWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ExtractMigrationWorker.RunWorkerCompleted


    If e.Result Is Nothing Then

      Me.lblFinishText.Text = "The migration is complete!" & ControlChars.NewLine & ControlChars.NewLine & "Your BranoBex data (database, documents, and files) has been successfully migrated to this computer." & ControlChars.NewLine & ControlChars.NewLine & _
        "You can now close the Migration Wizard and use BranoBex normally."

      Me.myWizardControl.SelectedPageIndex = Me.myWizardControl.Pages.Count - 1

    Else
      Me.Close()
    End If
  End Sub

  Private Sub myWizardControl_SelectedPageChanging(sender As System.Object, e As DevExpress.XtraWizard.WizardPageChangingEventArgs) Handles myWizardControl.SelectedPageChanging

    'We don't want to go back to the Open Migration page. If they navigate backwards and end up at that page,
    'send them back to the start.

    If e.Direction = DevExpress.XtraWizard.Direction.Backward Then
      ' PrevPage is the page being left. Stepping back from index 3 would otherwise land on
      ' PageCreateMigrate.
      If e.PrevPage.Name = "PageOpenMigration" Then
        e.Page = Me.PageStart
      End If
    End If
  End Sub

#End Region

End Class
