' Keeps a per-user list of favorite Document records in a SQLite file in the user's application
' data folder. Callers can list the records (optionally filtered by state and aop), count them,
' save one (insert or update) and remove one. Each public routine gets its own connection from
' OpenFavoritesDB. That routine creates the file from a schema resource when it is missing, and
' converts an ID column still typed Counter before returning. Rows become Document objects through
' LoadData, and AddDocumentParameters binds one shared set of named parameters to every command.
' Read failures are logged and give an empty list or zero, while save and remove failures are
' rethrown as DataException.
Imports System.Data.SQLite

Public Module FavoriteDocs
    Public Function GetFavorites(theState As String, theAOP As String) As ArrayList
        Dim tmpList As New ArrayList()
        Dim conn As SQLiteConnection = OpenFavoritesDB()
        ' A Nothing or closed connection means the file could not be created or opened, so the
        ' caller gets an empty list instead of an error.
        If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Return tmpList
        Dim commandText = "SELECT * FROM [DocumentInfo]"
        ' An empty string means no filter on that column, and both empty returns every row. With
        ' state "A" and aop "B" the text ends "WHERE state=@state AND aop=@aop"; with only aop it
        ' ends "WHERE aop=@aop". Neither argument may be Nothing, because .Length would throw.
        If theState.Length > 0 Then commandText &= " WHERE state=@state"
        If theAOP.Length > 0 Then
            If theState.Length > 0 Then
                commandText &= " AND aop=@aop"
            Else
                commandText &= " WHERE aop=@aop"
            End If
        End If
        Using command = New SQLiteCommand(commandText, conn)
            ' Parameters are added only for the clauses placed in the text above, so the names and
            ' the text stay in step.
            If theState.Length > 0 Then command.Parameters.AddWithValue("@state", theState)
            If theAOP.Length > 0 Then command.Parameters.AddWithValue("@aop", theAOP)
            ' Query errors are logged and swallowed, so the list returned holds whatever rows were
            ' read before the failure, possibly none.
            Try
                Using dataReader = command.ExecuteReader
                    If dataReader.HasRows = True Then
                        While dataReader.Read()
                            Dim tmpDoc As Document
                            tmpDoc = LoadData(dataReader)
                            tmpList.Add(tmpDoc)
                        End While
                    End If
                    dataReader.Close()
                End Using
            Catch ex As Exception
                My.Application.Log.WriteEntry("Error reading favorite documents")
                My.Application.Log.WriteException(ex)
            End Try
        End Using
        conn.Close()

        Return tmpList
    End Function
    ''' <summary>
    ''' Returns 0 both when the table is empty and when the database cannot be opened or the query
    ''' fails.
    ''' </summary>
    Public Function GetFavoritesCount() As Integer
        Dim cnt As Integer = 0
        Dim conn As SQLiteConnection = OpenFavoritesDB()
        If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Return cnt
        Dim commandText = "SELECT count(*) as favorites_count FROM [DocumentInfo]"
        Using command = New SQLiteCommand(commandText, conn)
            Try
                Using dataReader = command.ExecuteReader
                    If dataReader.HasRows = True Then
                        dataReader.Read()
                        ' count(*) always yields one row; SQLite returns it as a 64-bit value,
                        ' which CType narrows to Integer.
                        cnt = CType(dataReader.Item("favorites_count"), Integer)
                    End If
                    dataReader.Close()
                End Using
            Catch ex As Exception
                My.Application.Log.WriteEntry("Error counting favorite documents")
                My.Application.Log.WriteException(ex)
            End Try
        End Using
        conn.Close()

        Return cnt
    End Function
    ''' <summary>
    ''' Works as an upsert keyed on state, aop, documentFileName and fileType. A matching row has
    ''' all its fields overwritten; with no match a new row is inserted.
    ''' </summary>
    Public Sub SaveToFavorites(theDocument As Document)
        Dim conn As SQLiteConnection = OpenFavoritesDB()
        If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Exit Sub
        Dim commandText = "SELECT * FROM [DocumentInfo]" & _
        " WHERE state=@state" &
        " AND aop=@aop" &
        " AND DocumentFileName=@documentFileName" &
        " AND FileType=@fileType"

        Using command = New SQLiteCommand(commandText, conn)
            ' Only the four key parameters are referenced by this SELECT.
            AddDocumentParameters(command, theDocument)
            Try
                Using dataReader = command.ExecuteReader
                    If dataReader.HasRows = True Then
                        ' Only the first matching row is read, so if several rows share the key,
                        ' only that one is updated.
                        dataReader.Read()
                        ' The update runs on the same connection while the reader is still open on
                        ' the matching row.
                        Using updateCmd = New SQLiteCommand(MakeUpdateQuery(theDocument), conn)
                            AddDocumentParameters(updateCmd, theDocument)
                            ' The stored id replaces the @id bound from the document, so the
                            ' update hits the found row even when the document's own id is unset
                            ' or differs.
                            updateCmd.Parameters("@id").Value = dataReader("id")
                            updateCmd.ExecuteNonQuery()
                        End Using
                    Else
                        ' id is left out of the column list, so its value comes from the database.
                        Using insertCmd = New SQLiteCommand(MakeInsertQuery(theDocument), conn)
                            AddDocumentParameters(insertCmd, theDocument)
                            insertCmd.ExecuteNonQuery()
                        End Using
                    End If
                    dataReader.Close()
                End Using
            Catch ex As Exception
                My.Application.Log.WriteEntry("Error saving favorite documents")
                My.Application.Log.WriteException(ex)
                ' Save errors are logged, then wrapped in a DataException that carries the
                ' original as inner exception, so callers must handle them.
                Throw New DataException("Error saving document to favorites: " & ex.Message, ex)
            End Try
        End Using
        conn.Close()
    End Sub
    ''' <summary>
    ''' Deletes every row matching all four key values; the document's id is not used, and a
    ''' document that is not stored changes nothing.
    ''' </summary>
    Public Sub RemoveFromFavorites(theDocument As Document)
        Dim conn As SQLiteConnection = OpenFavoritesDB()
        If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Exit Sub
        Dim commandText = "DELETE FROM [DocumentInfo]" & _
        " WHERE state=@state" &
        " AND aop=@aop" &
        " AND DocumentFileName=@documentFileName" &
        " AND FileType=@fileType"

        Using command = New SQLiteCommand(commandText, conn)
            AddDocumentParameters(command, theDocument)
            Try
                command.ExecuteNonQuery()
            Catch ex As Exception
                My.Application.Log.WriteEntry("Error saving favorite documents")
                My.Application.Log.WriteException(ex)
                Throw New DataException("Error removing document from favorites: " & ex.Message, ex)
            End Try
        End Using
        conn.Close()
    End Sub
    ' Converts to valid SQL to work with the SQLite database
    Private Function FixDbSpecificSQL(CommandText As String) As String
        CommandText = CommandText.Replace("COUNTER CONSTRAINT pKeyID PRIMARY KEY", "INTEGER NOT NULL PRIMARY KEY")
        CommandText = CommandText.Replace("Counter CONSTRAINT [PrimaryKey] PRIMARY KEY", "INTEGER NOT NULL PRIMARY KEY")
        ' The prefix test ignores case but the Replace calls do not, and their order matters.
        ' "Message MEMO, Name text(50)" becomes "Message TEXT, Name nvarchar(50)", and the
        ' uppercase TEXT just produced is not turned into nvarchar.
        If CommandText.StartsWith("ALTER TABLE", StringComparison.CurrentCultureIgnoreCase) _
            Or CommandText.StartsWith("CREATE TABLE", StringComparison.CurrentCultureIgnoreCase) Then
            CommandText = CommandText.Replace("MEMO", "TEXT")
            CommandText = CommandText.Replace("text", "nvarchar")
        End If
        Return CommandText
    End Function
    ''' <summary>
    ''' Creates the empty file, opens it with New=True, and runs the whole schema resource as one
    ''' command. Any exception here reaches OpenFavoritesDB, which logs it and returns Nothing.
    ''' </summary>
    Private Sub CreateFavoritesDB()
        Dim conn = New SQLiteConnection()
        Dim dbpath As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "favoritedocs.sqlite")
        Try
            SQLiteConnection.CreateFile(dbpath)
        Catch notFoundEx As System.IO.FileNotFoundException
            Throw New DataException("Unable to load Favorite Documents database file - the SQLite database engine may " & Environment.NewLine &
            "not be installed or is not available on this computer.", notFoundEx)
        Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New ApplicationException(My.Application.Info.ProductName & " was unable " & _
                "to create a new Favorite Documents database file." & Environment.NewLine & _
                    "The specific error was: " & ex.Message, ex)
        End Try
        Dim sb = New SQLiteConnectionStringBuilder()
        ' Same settings as OpenFavoritesDB, plus New=True for the file just created.
        sb.ConnectionString = "Version=3;Compress=True;New=True"
        sb.Add("Data Source", dbpath)
        conn.ConnectionString = sb.ConnectionString
        conn.ParseViaFramework = True
        conn.Open()
        If conn.State = ConnectionState.Open Then
            ' Create required tables
            Using command = New SQLiteCommand(FixDbSpecificSQL(My.Resources.documentinfo_sql), conn)
                Try
                    ' The message includes the command text after FixDbSpecificSQL, which is the
                    ' SQL that actually ran.
                    command.ExecuteNonQuery()
                Catch ex As Exception
                    Throw New DataException(My.Application.Info.ProductName & " was unable " & _
                            "to create the Favorite Documents database." & Environment.NewLine & _
                            "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine &
                            command.CommandText & Environment.NewLine & "The error was: " & vbNewLine & ex.Message, ex)
                End Try
            End Using
        End If
        conn.Close()
    End Sub
    ''' <summary>
    ''' Returns an open connection that the caller owns and must close, or Nothing when the file
    ''' cannot be created or opened. Errors during the column upgrade are thrown instead.
    ''' </summary>
    Private Function OpenFavoritesDB() As SQLiteConnection
        Dim conn = New SQLiteConnection()
        Dim dbpath As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "favoritedocs.sqlite")
        Dim upgradeDB As Boolean = False
        If Not My.Computer.FileSystem.FileExists(dbpath) Then
            Try
                CreateFavoritesDB()
            Catch ex As Exception
                My.Application.Log.WriteEntry("Unable to create new favorite documents database file.")
                My.Application.Log.WriteException(ex)
                Return Nothing
            End Try
        End If
        Dim sb = New SQLiteConnectionStringBuilder()
        ' New=True is omitted because the file already exists at this point.
        sb.ConnectionString = "Version=3;Compress=True"
        sb.Add("Data Source", dbpath)
        conn.ConnectionString = sb.ConnectionString
        conn.ParseViaFramework = True
        Try
            conn.Open()
        Catch ex As Exception
            My.Application.Log.WriteEntry("Unable to open favorite documents database file.")
            My.Application.Log.WriteException(ex)
            Return Nothing
        End Try

        ' Need to check if the ID field still has the old Counter type
        Dim sql As String = "pragma table_info(DocumentInfo)"
        Using command = New SQLiteCommand(sql, conn)
            Try
                Using dataReader = command.ExecuteReader
                    If dataReader.HasRows = True Then
                        While dataReader.Read()
                            ' table_info returns one row per column with its declared name and
                            ' type. The upgrade is triggered only by a column named exactly "ID"
                            ' whose type text is exactly "Counter".
                            If dataReader.Item("name") = "ID" And dataReader.Item("type") = "Counter" Then upgradeDB = True
                        End While
                    End If
                    dataReader.Close()
                End Using
            Catch ex As Exception
                My.Application.Log.WriteEntry("Error updating favorite database structure")
                My.Application.Log.WriteException(ex)
                Exit Try
            End Try
        End Using
        If upgradeDB Then
            Dim t = conn.BeginTransaction
            ' Rebuilds the table: a new table with ID as INTEGER PRIMARY KEY AUTOINCREMENT is
            ' created, all rows are copied with their ids kept, the old table is dropped, and the
            ' new one is renamed to DocumentInfo.
            Using command = New SQLiteCommand("CREATE TABLE `sqlitebrowser_rename_column_new_table` (`ID`	INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,`State`	Text ( 50 ),`AOP`	Text ( 50 ),`FormType`	Text ( 255 ),`FileType`	Text ( 50 ),`ChildChooser`	YesNo,`DocumentFileName`	Text ( 250 ),`Message`	Memo,`showMessage`	YesNo,`pc`	YesNo);INSERT INTO sqlitebrowser_rename_column_new_table SELECT `ID`,`State`,`AOP`,`FormType`,`FileType`,`ChildChooser`,`DocumentFileName`,`Message`,`showMessage`,`pc` FROM `DocumentInfo`;DROP TABLE `DocumentInfo`;ALTER TABLE `sqlitebrowser_rename_column_new_table` RENAME TO `DocumentInfo`;SELECT type,name,sql,tbl_name,'0' AS temp FROM sqlite_master UNION SELECT type,name,sql,tbl_name,'1' AS temp FROM sqlite_temp_master;", conn)
                Try
                    command.ExecuteNonQuery()
                    ' Commit makes the rebuild permanent. On failure the rollback keeps the old
                    ' table, and the DataException leaves OpenFavoritesDB, so the public routines'
                    ' callers see it.
                    t.Commit()
                Catch ex As Exception
                    t.Rollback()
                    Throw New DataException(My.Application.Info.ProductName & " was unable " & _
                     "to add a column to the table 'CaseInfo' in the database." & _
                     "The command " & My.Application.Info.ProductName & _
                     " tried to use was: " & command.CommandText & _
                     "The error was: " & ex.Message, ex)
                End Try
            End Using
        End If

        Return conn
    End Function
    ''' <summary>
    ''' Columns are read by name. A NULL column leaves that Document member at its default, so
    ''' partly filled rows still load.
    ''' </summary>
    Private Function LoadData(ByRef theData As SQLiteDataReader) As Document
        Dim newDoc As New Document
        With newDoc
            If Not IsDBNull(theData("id")) Then
                .id = CType(theData("id"), Global.System.Int64)
            End If
            If Not IsDBNull(theData("state")) Then
                .state = CType(theData("state"), [String])
            End If
            If Not IsDBNull(theData("aop")) Then
                .aop = CType(theData("aop"), String)
            End If
            If Not IsDBNull(theData("formType")) Then
                .formType = CType(theData("formType"), String)
            End If
            If Not IsDBNull(theData("documentFileName")) Then
                .documentFileName = CType(theData("documentFileName"), String)
            End If
            If Not IsDBNull(theData("fileType")) Then
                .fileType = CType(theData("fileType"), String)
            End If
            If Not IsDBNull(theData("childChooser")) Then
                ' The Boolean members are stored as 0 or 1 integers (see AddDocumentParameters);
                ' CType turns any nonzero value back into True.
                .childChooser = CType(theData("childChooser"), Boolean)
            End If
            If Not IsDBNull(theData("pc")) Then
                .pc = CType(theData("pc"), Boolean)
            End If
            If Not IsDBNull(theData("message")) Then
                .message = CType(theData("message"), String)
            End If
            If Not IsDBNull(theData("showMessage")) Then
                .showMessage = CType(theData("showMessage"), Boolean)
            End If
        End With
        Return newDoc
    End Function
    ''' <summary>
    ''' Called once on each fresh command, so no parameter is added twice. Booleans are bound as
    ''' integers, with True as 1 and False as 0.
    ''' </summary>
    Private Sub AddDocumentParameters(command As SQLiteCommand, theDocument As Document)
        command.Parameters.AddWithValue("@state", theDocument.state)
        command.Parameters.AddWithValue("@aop", theDocument.aop)
        command.Parameters.AddWithValue("@formType", theDocument.formType)
        command.Parameters.AddWithValue("@documentFileName", theDocument.documentFileName)
        command.Parameters.AddWithValue("@fileType", theDocument.fileType)
        command.Parameters.AddWithValue("@childChooser", Convert.ToInt32(theDocument.childChooser))
        command.Parameters.AddWithValue("@pc", Convert.ToInt32(theDocument.pc))
        command.Parameters.AddWithValue("@message", theDocument.message)
        command.Parameters.AddWithValue("@showMessage", Convert.ToInt32(theDocument.showMessage))
        ' @id is bound even for commands whose SQL never mentions it; SaveToFavorites replaces its
        ' value with the stored id before updating.
        command.Parameters.AddWithValue("@id", theDocument.id)
    End Sub
    ''' <summary>
    ''' The text holds only placeholders; their names must match those bound by
    ''' AddDocumentParameters.
    ''' </summary>
    Private Function MakeInsertQuery(theDocument As Document) As String
        Return "INSERT INTO [DocumentInfo] (state, aop, formType," & _
            " documentFileName, fileType, childChooser, pc, message, showMessage) VALUES (" & _
            "@state" & _
            ", @aop" & _
            ", @formType" & _
            ", @documentFileName" & _
            ", @fileType" & _
            ", @childChooser" & _
            ", @pc" & _
            ", @message" & _
            ", @showMessage" &
        ")"
    End Function
    ''' <summary>
    ''' Rewrites all nine fields, the four key columns included, on the single row chosen by id.
    ''' </summary>
    Private Function MakeUpdateQuery(theDocument As Document) As String
        Return "UPDATE [DocumentInfo] SET state=@state" & _
            ", aop=@aop" & _
            ", formType=@formType" & _
            ", documentFileName=@documentFileName" & _
            ", fileType=@fileType" & _
            ", childChooser=@childChooser" & _
            ", pc=@pc" & _
            ", message=@message" & _
            ", showMessage=@showMessage" &
        " WHERE id=@id"
    End Function
End Module
