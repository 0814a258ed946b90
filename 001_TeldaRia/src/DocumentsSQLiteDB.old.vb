' Manages one shared ADO.NET connection to a local document database, which is either a SQLite
' file or a JET .mdb file, chosen by the file extension. OpenDatabase picks the file and creates
' it when absent. It then sets the provider type with SetDatabaseType, builds the connection
' string, opens the connection and adds any missing tables. dbConnect wraps all of this, so each
' query method can open the database on demand. The shared Connection and MyDatabaseType fields
' are read by every command builder, so SetDatabaseType must run before NewCommand,
' MakeConnectionString or DatabaseFileName. Every command's SQL passes through FixDbSpecificSQL,
' which rewrites JET-style DDL types for SQLite before execution.
Imports System.Data.Common

Public Class DocumentsDB
    ''' <summary>
    ''' One connection shared by all callers of the class. It is set to Nothing at the start of each
    ''' OpenDatabase call and then replaced by a new provider connection.
    ''' </summary>
    Private Shared Connection As DbConnection
    ''' <summary>
    ''' Provider invariant name passed to DbProviderFactories.GetFactory and tested in every Select
    ''' Case. It stays Nothing until SetDatabaseType runs, so factory lookups made before that
    ''' throw.
    ''' </summary>
    Private Shared MyDatabaseType As String


    ''' <summary>
    ''' All state is Shared, so an instance carries nothing; callers use the Shared members
    ''' directly.
    ''' </summary>
    Public Sub New()

    End Sub


    ' Properly quotes a string value for use in SQL.  Replaces single-quotes with
    ' double-single-quotes for SQL escape, and wraps the string in quotes.
    '
    Public Shared Function QuoteStringSQL(ByVal the_string As String) As String
        ' A Nothing input yields an empty quoted literal, not SQL NULL.
        If the_string Is Nothing Then : QuoteStringSQL = "''" : Exit Function
        Else
            ' For example O'Brien becomes 'O''Brien', so the embedded quote stays inside the
            ' literal.
            QuoteStringSQL = "'" & the_string.Replace("'", "''") & "'"
        End If
    End Function


    ' Fixes SQL for currently loaded database.  This adjusts datatypes and inserts
    ' primary keys where appropriate
    '
    Private Shared Function FixDbSpecificSQL(ByVal CommandText As String) As String
        ' Only SQLite is rewritten. The replacements map JET-style types such as COUNTER and MEMO
        ' onto SQLite ones, while OleDb and ODBC text passes through unchanged.
        Select Case MyDatabaseType
            Case "System.Data.SQLite"
                ' make the pKeyID field an auto-numbered primary key
                CommandText = CommandText.Replace("COUNTER CONSTRAINT pKeyID PRIMARY KEY", _
                "INTEGER NOT NULL PRIMARY KEY")
                ' String.Replace is ordinal and case-sensitive, so each spelling of the counter
                ' key needs its own call. Both become INTEGER NOT NULL PRIMARY KEY, which SQLite
                ' treats as the rowid alias that last_insert_rowid reports.
                CommandText = CommandText.Replace("Counter CONSTRAINT [PrimaryKey] PRIMARY KEY", _
                              "INTEGER NOT NULL PRIMARY KEY")
                ' Replace MEMO and text types
                If CommandText.StartsWith("ALTER TABLE", StringComparison.CurrentCultureIgnoreCase) = True Or _
                    CommandText.StartsWith("CREATE TABLE", StringComparison.CurrentCultureIgnoreCase) = True Then
                    ' Type rewriting is limited to CREATE TABLE and ALTER TABLE, so INSERT or
                    ' UPDATE data containing these words is not altered.
                    CommandText = CommandText.Replace("MEMO", "TEXT")
                    ' Replace is case-sensitive, so only lowercase text changes, and the TEXT
                    ' produced on the previous line stays as it is. For example, "Notes MEMO"
                    ' becomes "Notes TEXT", while "Body text" becomes "Body nvarchar".
                    CommandText = CommandText.Replace("text", "nvarchar")
                End If

            Case "System.Data.OleDb"
                'Nothing

        End Select


        Return CommandText
    End Function

    ''' <summary>
    ''' The extension is lowercased before matching, so .SQLITE and .sqlite both select SQLite. Any
    ''' extension not listed, including none at all, falls through to ODBC.
    ''' </summary>
    Private Shared Sub SetDatabaseType(ByVal dbFileName As String)
        Select Case My.Computer.FileSystem.GetFileInfo(dbFileName).Extension.ToLower
            Case ".db3"
                MyDatabaseType = "System.Data.SQLite"
                Exit Sub
            Case ".sqlite"
                MyDatabaseType = "System.Data.SQLite"
                Exit Sub
            Case ".mdb"
                MyDatabaseType = "System.Data.OleDb"
                Exit Sub
            Case Else ' must be ODBC
                MyDatabaseType = "System.Data.Odbc"
        End Select
    End Sub

    ''' <summary>
    ''' Each call asks the provider factory for a fresh command bound to the shared connection,
    ''' after the SQL has gone through FixDbSpecificSQL. Any factory or assignment error is logged
    ''' and rethrown as a DataException, so callers never receive Nothing.
    ''' </summary>
    Friend Shared Function NewCommand(ByVal CommandText As String) As DbCommand
        CommandText = FixDbSpecificSQL(CommandText)
        Dim newcmd As DbCommand
        Try
            Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(MyDatabaseType)
            newcmd = Factory.CreateCommand

            newcmd.CommandText = CommandText

            newcmd.Connection = Connection
        Catch ex As Exception
            newcmd = Nothing
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database command: " & ex.Message, ex)
        End Try
        Return newcmd
    End Function

    ''' <summary>
    ''' Same as the one-argument overload, but the command is also attached to the given
    ''' transaction. Transaction is ByRef yet only read here.
    ''' </summary>
    Friend Shared Function NewCommand(ByVal CommandText As String, ByRef Transaction As DbTransaction) As DbCommand
        CommandText = FixDbSpecificSQL(CommandText)
        Dim newcmd As DbCommand
        Try
            Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(MyDatabaseType)
            newcmd = Factory.CreateCommand
            newcmd.CommandText = CommandText
            newcmd.Connection = Connection
            newcmd.Transaction = Transaction
        Catch ex As Exception
            newcmd = Nothing
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database command: " & ex.Message, ex)
        End Try
        Return newcmd
    End Function

    ' Sql Command to return the newest/last autoincrement field ID
    '
    Friend Shared Function GetLastRowIDQueryText() As String
        ' The query is chosen by provider so callers can read the key of the row just inserted on
        ' the same connection. ODBC has no query here and raises ApplicationException.
        Select Case MyDatabaseType
            Case "System.Data.SQLite"
                Return "SELECT last_insert_rowid()"

            Case "System.Data.OleDb"
                Return "SELECT @@identity"

            Case Else
                Throw New ApplicationException("Unknown database type")

        End Select
    End Function

    ''' <summary>
    ''' The provider's own builder assembles the string, so a file path containing separators such
    ''' as a semicolon is escaped by the builder rather than breaking the key list.
    ''' </summary>
    Private Shared Function MakeConnectionString(ByVal dbFileName As String) As String
        Dim cs As DbConnectionStringBuilder

        Try
            Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(MyDatabaseType)
            cs = Factory.CreateConnectionStringBuilder()
        Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database factory for database type: " & MyDatabaseType, ex)
        End Try

        Select Case MyDatabaseType
            Case "System.Data.SQLite"
                ' SQLite opens with New=False, so the file must already exist, which is why
                ' OpenDatabase creates it first. It uses write-ahead logging at NORMAL sync, the
                ' level EndLargeWrite restores.
                cs.ConnectionString = "Version=3;Compress=True;New=False;Journal Mode=WAL;Synchronous=NORMAL;"
                cs.Add("Data Source", dbFileName)

            Case "System.Data.OleDb"
                ' JET is opened with the default Admin account and a blank password.
                cs.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;User Id=Admin;Password=;"
                cs.Add("Data Source", dbFileName)

            ' ODBC gets no connection string here, so an ODBC file cannot be opened or created
            ' through this class.
            Case Else
                Throw New ArgumentException("Unable to create database connection string. The database type: " _
                                            & MyDatabaseType & " is not supported by this version of " _
                                            & My.Application.Info.ProductName & ".")
        End Select

        Return cs.ConnectionString
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing when the provider cannot be found or the connection
    ''' cannot be made; OpenDatabase turns that Nothing into a DataException. For SQLite
    ''' connections, ParseViaFramework makes the connection parse its string with the framework
    ''' DbConnectionStringBuilder rules that MakeConnectionString used to build it.
    ''' </summary>
    Private Shared Function CreateDbConnection(ByVal providerName As String) As DbConnection
        Dim conn As DbConnection = Nothing
        Try
            conn = DbProviderFactories.GetFactory(providerName).CreateConnection
            If TypeOf conn Is SQLite.SQLiteConnection Then
                DirectCast(conn, SQLite.SQLiteConnection).ParseViaFramework = True
            End If
        Catch ex As Exception
            If Not (conn Is Nothing) Then
                conn = Nothing
            End If

            My.Application.Log.WriteEntry(ex.Message)
        End Try
        Return conn
    End Function

    ''' <summary>
    ''' An empty argument selects documents.sqlite in the user's application data folder. Connection
    ''' is cleared first, so if file creation throws, Connection is left as Nothing rather than
    ''' still pointing at the earlier database.
    ''' </summary>
    Public Shared Sub OpenDatabase(Optional ByVal theDBPath As String = "")
        Connection = Nothing
        Dim dbFile As String
        ' If the Optional argument was not present use the default database path
        If theDBPath <> "" Then
            dbFile = theDBPath
        Else
            ' This is the default database. If it is here, we owe it to the BranoBex user
            ' to fix any errors with it, because it will not get replaced during the
            ' auto-update, and it could cause a whole bunch of problems if it is corrupted.
            dbFile = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "documents.sqlite")
        End If

        ' Create a new databae if we can not find one
        If Not My.Computer.FileSystem.FileExists(dbFile) Then
            ' CreateNewDatabase sets the provider type itself; the call below covers files that
            ' already existed.
            CreateNewDatabase(dbFile)
        End If
        SetDatabaseType(dbFile)

        Connection = CreateDbConnection(MyDatabaseType)

        If Not Connection Is Nothing Then
            ' A fresh connection should not be open, so one found open is closed and logged before
            ' its string is replaced, since the string cannot be changed on an open connection.
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
                My.Application.Log.WriteEntry("New document database connection was found to be open!")
            End If
            Connection.ConnectionString = MakeConnectionString(dbFile)
        Else
            Throw New DataException("There was a problem creating the document database connection; the connection object is empty.")
        End If

        ' Open the new connection
        Try
            ' Opening and schema creation share one Try, so a failing CREATE is reported like an
            ' open failure. SQLite errors are rethrown unchanged so that dbConnect can recognize
            ' them and rebuild the default file.
            Connection.Open()
            CreateTables()
        Catch se As SQLite.SQLiteException
            My.Application.Log.WriteEntry("SQLite error opening document database: " & se.Message)
            Throw
        Catch ex As Exception
            Throw New DataException(My.Application.Info.ProductName _
                            & " can't open the document database file '" & dbFile & "', a connection to the database could not be made." _
                             & vbCrLf & "The specific error was: " & ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' The existence check repeats the caller's, so an existing file is never overwritten. SQLite's
    ''' CreateFile writes an empty database file. For JET, an ADOX catalog builds the .mdb, after
    ''' the parent folder is created when it is missing.
    ''' </summary>
    Private Shared Sub CreateNewDatabase(ByVal newDBFileName As String)

        If Not My.Computer.FileSystem.FileExists(newDBFileName) Then
            SetDatabaseType(newDBFileName)

            Select Case MyDatabaseType
                Case "System.Data.SQLite"
                    Try
                        SQLite.SQLiteConnection.CreateFile(newDBFileName)
                    Catch ex As IO.FileNotFoundException
                        Throw New IO.FileNotFoundException("Unable to load SQLite Database file - the SQLite database engine is" & vbCrLf & "not installed or not available on this computer.", ex)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New ApplicationException(My.Application.Info.ProductName _
                            & " was unable to create the new database file '" & newDBFileName & "'." _
                            & vbCrLf & "The specific error was: " & ex.Message, ex)
                    End Try

                Case "System.Data.OleDb"
                    Try
                        Dim cat As New ADOX.Catalog

                        If Not My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(newDBFileName)) Then
                            Try
                                My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.GetParentPath(newDBFileName))
                            Catch ex As Exception
                                Throw New DataException(My.Application.Info.ProductName _
                                    & " was unable to make a folder for the new database:" & vbCrLf _
                                    & ex.Message, ex)
                            End Try
                        End If

                        Try
                            ' Uses the same connection string that OpenDatabase will later use to
                            ' open the file.
                            cat.Create(MakeConnectionString(newDBFileName))
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName _
                                    & " was unable to create a new database: " & vbCrLf _
                                     & ex.Message, ex)
                        End Try

                        cat = Nothing
                    Catch ex As IO.FileNotFoundException
                        Throw New DataException("Unable to load JET MDB Database file - the Microsoft JET database engine is" & vbCrLf & "not installed or not available on this computer.", ex)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New ApplicationException(My.Application.Info.ProductName _
                            & " was unable to create the new database file '" & newDBFileName & "'." _
                            & vbCrLf & "The specific error was: " & ex.Message, ex)
                    End Try

                ' ODBC, or any other extension, cannot be created, so the caller gets an
                ' ArgumentException naming the type.
                Case Else
                    Throw New ArgumentException("Unable to create new database. The database type: " _
                                                & MyDatabaseType & " is not supported by this version of " _
                                                & My.Application.Info.ProductName & ".")
            End Select
        End If
    End Sub

    ' Must be called after a successful OpenDatabase.
    Private Shared Sub CreateTables()
        ' Returns quietly when no connection is open; ConnectionState here is the class property,
        ' which also reports Closed when Connection is Nothing.
        If ConnectionState <> ConnectionState.Open Then
            Exit Sub
        End If

        ' Complete is called only after every table step succeeds. An exception skips it, and
        ' disposing the scope then aborts the transaction.
        Using transaction As New Transactions.TransactionScope

            ' Table scripts come from project resources and pass through NewCommand, so any
            ' COUNTER or MEMO types in them are rewritten for SQLite.
            If Not TableExists("DocumentInfo") Then
                Using cmd As DbCommand = NewCommand(My.Resources.documentinfo_sql)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteEntry(ex.Message)
                        Throw New DataException(My.Application.Info.ProductName _
                            & " was unable to create the table 'DocumentInfo' in the new database." _
                            & vbCrLf & "The command " & My.Application.Info.ProductName & " tried to use was: " & vbCrLf _
                            & cmd.CommandText & vbCrLf & "The error was: " & vbCrLf & ex.Message, ex)
                    End Try
                End Using

                ' At one point in the past, we did not have a pc column in the DocumentInfo.
                ' Make sure all database have the column
            ElseIf Not ColumnExists("pc", "DocumentInfo") Then
                ' Reached only when DocumentInfo already exists, which adds the pc column to older
                ' databases. FixDbSpecificSQL leaves YesNo as it is, and SQLite accepts any
                ' declared type name.
                Using cmd3 As DbCommand = NewCommand("ALTER TABLE DocumentInfo ADD COLUMN pc YesNo")
                    Try
                        cmd3.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw New DataException(My.Application.Info.ProductName _
                            & " was unable to add a column to the table 'DocumentInfo' in the database." _
                            & "The command " & My.Application.Info.ProductName & " tried to use was: " _
                            & cmd3.CommandText _
                            & "The error was: " & ex.Message, ex)
                    End Try
                End Using
            End If


            If Not TableExists("UserTemplates") Then
                Using cmd As DbCommand = NewCommand(My.Resources.usertemplates_sql)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteEntry(ex.Message)
                        Throw New DataException(My.Application.Info.ProductName _
                            & " was unable to create the table 'UserTemplates' in the new database." _
                            & vbCrLf & "The command " & My.Application.Info.ProductName & " tried to use was: " & vbCrLf _
                            & cmd.CommandText & vbCrLf & "The error was: " & vbCrLf & ex.Message, ex)
                    End Try
                End Using
            End If

            ' The dbversion table holds the version row that GetDatabaseVersion reads, and inserts
            ' when the table is empty.
            If Not TableExists("dbversion") Then
                Using cmd4 As DbCommand = NewCommand(My.Resources.dbversion_sql)
                    Try
                        cmd4.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteEntry(ex.Message)
                        Throw New DataException(My.Application.Info.ProductName _
                            & " was unable to create the table 'dbversion' in the new database." _
                            & vbCrLf & "The command " & My.Application.Info.ProductName & " tried to use was: " & vbCrLf _
                            & cmd4.CommandText & vbCrLf & "The error was: " & vbCrLf & ex.Message, ex)
                    End Try
                End Using
            End If

            transaction.Complete()
        End Using
    End Sub

    ''' <summary>
    ''' Makes sure the schema exists, then compares the stored version with MinimumDBVersion from
    ''' settings. The setting must parse as a Version, or the constructor throws.
    ''' </summary>
    Public Shared Sub CheckDatabase()
        ' If there is no database, this knows how to create one
        CreateTables()

        Dim currentDBversion As Version = GetDatabaseVersion()
        Dim minimumDBversion As New Version(My.Settings.MinimumDBVersion)

        ' Version compares component by component, so 1.2 is less than 1.10 because 2 is less than
        ' 10.
        If currentDBversion < minimumDBversion Then

        End If
    End Sub

    ''' <summary>
    ''' Reports Closed while no connection object exists, so callers can test the state without a
    ''' null check; CreateTables and the query methods rely on this.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionState() As Data.ConnectionState
        Get
            If Connection Is Nothing Then
                Return ConnectionState.Closed
            Else
                Return Connection.State
            End If
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionString() As String
        Get
            If Connection Is Nothing Then
                Return String.Empty
            Else
                Return Connection.ConnectionString
            End If
        End Get
    End Property

    ''' <summary>
    ''' True once a connection object has a connection string, which OpenDatabase sets before
    ''' opening. It does not mean the connection is open.
    ''' </summary>
    Public Shared ReadOnly Property DatabaseReady() As Boolean
        Get
            If Connection Is Nothing Then
                Return False
            ElseIf Connection.ConnectionString.Length = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the path back out of the live connection string with the provider's builder, so the
    ''' result is the Data Source value that MakeConnectionString stored.
    ''' </summary>
    Public Shared Function DatabaseFileName() As String
        If Connection Is Nothing Then
            Return String.Empty
        Else
            Dim cs As DbConnectionStringBuilder
            Try
                Dim Factory As DbProviderFactory = DbProviderFactories.GetFactory(MyDatabaseType)
                cs = Factory.CreateConnectionStringBuilder()
            Catch ex As Exception
                My.Application.Log.WriteException(ex)
                Throw New DataException("Unable to create database factory for database type: " & MyDatabaseType, ex)
            End Try

            cs.ConnectionString = Connection.ConnectionString

            Return cs("Data Source").ToString
        End If
    End Function


    ''' <summary>
    ''' Scans the provider's Columns schema collection one row at a time, comparing names
    ''' case-insensitively. It relies on the provider putting the table name at index 2 of each row.
    ''' </summary>
    Public Shared Function ColumnExists(ByVal theColumnName As String, ByVal theTableName As String) As Boolean
        Dim return_value As Boolean = False
        Try
            Dim dt As DataTable = Connection.GetSchema("Columns")
            For i As Integer = 0 To dt.Rows.Count - 1
                If LCase(dt.Rows(i).Item("COLUMN_NAME")) = LCase(theColumnName) Then
                    If LCase(dt.Rows(i).Item(2)) = LCase(theTableName) Then
                        return_value = True
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any error, including a Nothing connection, reports the column as absent, so
            ' CreateTables would then try to add it.
            return_value = False
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Linear, case-insensitive scan of the Tables schema collection. Any error returns False,
    ''' which makes CreateTables attempt the CREATE.
    ''' </summary>
    Public Shared Function TableExists(ByVal theTableName As String) As Boolean
        Dim return_value As Boolean = False
        Try
            Dim dt As DataTable = Connection.GetSchema("Tables")
            For i As Integer = 0 To dt.Rows.Count - 1
                If LCase(dt.Rows(i).Item("TABLE_NAME")) = LCase(theTableName) Then
                    return_value = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            return_value = False
        End Try
        Return return_value
    End Function

    Public Shared Function GetDatabaseVersion() As Version
        dbConnect()
        Dim dbversion As Version = New Version(1, 0, 0, 0)
        If ConnectionState = ConnectionState.Open Then

            Using transaction As New Transactions.TransactionScope
                Using cmd As DbCommand = NewCommand("SELECT * FROM dbversion")
                    Try
                        Using DBContents As DbDataReader = cmd.ExecuteReader
                            If DBContents.HasRows = True Then
                                DBContents.Read()
                                ' The stored text must parse as a Version such as 1.2.0.0. A
                                ' malformed value throws and lands in the outer handler, which
                                ' returns 1.0.0.0.
                                dbversion = New Version(DBContents("dbversion_num"))
                            Else
                                ' Attempt to insert a version number, just in case (Race)
                                Dim sql_insert As String = "INSERT INTO dbversion (dbversion_num) VALUES ('" & dbversion.ToString & "')"
                                Using cmd2 As DbCommand = NewCommand(sql_insert)
                                    Try
                                        cmd2.ExecuteNonQuery()
                                    Catch ex As Exception
                                        My.Application.Log.WriteEntry("Could not save database version number: " & sql_insert)
                                        My.Application.Log.WriteException(ex)
                                        ' This DataException is raised inside the outer Try, so it
                                        ' is caught below. A failed insert is logged, and the
                                        ' default version is returned instead of an error.
                                        Throw New DataException("Error saving database version: " & ex.Message, ex)
                                    End Try
                                End Using
                            End If
                            DBContents.Close()
                        End Using

                    Catch ex As Exception
                        My.Application.Log.WriteEntry("Could not read database version number, using default.")
                        My.Application.Log.WriteException(ex)
                        dbversion = New Version(1, 0, 0, 0)
                    End Try
                End Using
                ' Reached even after a read error, because every error inside is caught and
                ' replaced by the default version.
                transaction.Complete()
            End Using

        End If
        Return dbversion
    End Function

    ''' <summary>
    ''' Opens the default database only when it is not already open. A SQLiteException on the first
    ''' attempt deletes documents.sqlite and opens again, which recreates the file and its tables
    ''' from scratch. A second failure, or any other error, becomes a DataException.
    ''' </summary>
    Friend Shared Sub dbConnect()
        If ConnectionState <> ConnectionState.Open Then
            Try
                OpenDatabase()
            Catch se As SQLite.SQLiteException
                My.Computer.FileSystem.DeleteFile(IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "documents.sqlite"))
                Try
                    OpenDatabase()
                Catch ex As Exception
                    Throw New DataException(My.Application.Info.ProductName _
                                            & " could not access the document database.", ex)
                End Try
            Catch ex As Exception
                Throw New DataException(My.Application.Info.ProductName _
                                        & " could not access the document database.", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Switches SQLite to SYNCHRONOUS=OFF for bulk writes; EndLargeWrite sets it back to NORMAL,
    ''' the level in the connection string. Other providers are left unchanged.
    ''' </summary>
    Public Shared Sub BeginLargeWrite()
        dbConnect()
        ' And is not short-circuiting, so both tests always run; neither has side effects.
        If ConnectionState = ConnectionState.Open And MyDatabaseType = "System.Data.SQLite" Then
            Using cmd As DbCommand = NewCommand("PRAGMA SYNCHRONOUS=OFF")
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error setting database synchronous mode to OFF: " & ex.Message, ex)
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Restores the NORMAL sync level set by MakeConnectionString after a BeginLargeWrite.
    ''' </summary>
    Public Shared Sub EndLargeWrite()
        dbConnect()
        If ConnectionState = ConnectionState.Open And MyDatabaseType = "System.Data.SQLite" Then
            Using cmd As DbCommand = NewCommand("PRAGMA SYNCHRONOUS=NORMAL")
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error setting database synchronous mode to OFF: " & ex.Message, ex)
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns one entry per distinct non-null State. If the connection is still not open after
    ''' dbConnect, the list comes back empty rather than raising an error.
    ''' </summary>
    Public Shared Function GetInstalledStates() As ArrayList
        Dim list As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT DISTINCT State FROM [DocumentInfo]")
                Try
                    Using DBContents As DbDataReader = cmd.ExecuteReader
                        If DBContents.HasRows = True Then
                            Do While (DBContents.Read())
                                If Not IsDBNull(DBContents("State")) Then
                                    list.Add(DBContents("State"))
                                End If
                            Loop
                        End If
                        DBContents.Close()
                    End Using

                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error getting list of installed states from the database: " & ex.Message, ex)
                End Try
            End Using
        End If
        Return list
    End Function

    ''' <summary>
    ''' One entry per distinct non-null AOP value, across all states.
    ''' </summary>
    Public Shared Function GetDistinctAOPs() As ArrayList
        Dim list As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT DISTINCT AOP FROM [DocumentInfo]")
                Try
                    Using DBContents As DbDataReader = cmd.ExecuteReader
                        If DBContents.HasRows = True Then
                            Do While (DBContents.Read())
                                If Not IsDBNull(DBContents("AOP")) Then
                                    list.Add(DBContents("AOP"))
                                End If
                            Loop
                        End If
                        DBContents.Close()
                    End Using

                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error getting distinct Areas of Practice from the database: " & ex.Message, ex)
                End Try
            End Using
        End If
        Return list
    End Function

    ''' <summary>
    ''' Entries are State/AOP strings; for example, a row with State TX and AOP Probate gives
    ''' TX/Probate. Rows missing either value are skipped.
    ''' </summary>
    Public Shared Function GetInstalledAOPs() As ArrayList
        Dim list As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT DISTINCT AOP, State FROM [DocumentInfo]")
                Try
                    Using DBContents As DbDataReader = cmd.ExecuteReader
                        If DBContents.HasRows = True Then
                            Do While (DBContents.Read())
                                If Not IsDBNull(DBContents("State")) And Not IsDBNull(DBContents("AOP")) Then
                                    list.Add(DBContents("State") & "/" & DBContents("AOP"))
                                End If
                            Loop
                        End If
                        DBContents.Close()
                    End Using

                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error getting installed Areas of Practice from the database: " & ex.Message, ex)
                End Try
            End Using
        End If
        Return list
    End Function

    ''' <summary>
    ''' Same pairs as GetInstalledAOPs, returned as AOPInfo objects. Columns are read by ordinal,
    ''' State at 0 and AOP at 1, matching the SELECT order.
    ''' </summary>
    Public Shared Function GetInstalledAOPObjects() As ArrayList
        Dim list As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT DISTINCT State, AOP FROM [DocumentInfo]")
                Try
                    Using DBContents As DbDataReader = cmd.ExecuteReader
                        Dim aopi As New AOPInfo
                        If DBContents.HasRows = True Then
                            Do While (DBContents.Read())
                                If Not IsDBNull(DBContents(0)) And Not IsDBNull(DBContents(1)) Then
                                    ' A new AOPInfo is made for each row, so every list entry is a
                                    ' separate object; the instance made before the loop is never
                                    ' added.
                                    aopi = New AOPInfo
                                    aopi.state = CType(DBContents(0), String)
                                    aopi.aop = CType(DBContents(1), String)
                                    list.Add(aopi)
                                End If
                            Loop
                        End If
                        DBContents.Close()
                    End Using

                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("BranoBex Update was unable to read from your BranoBex database: " & vbCrLf & vbCrLf _
                                            & ex.Message & vbCrLf & vbCrLf _
                                            & "There may be a problem with your BranoBex database," _
                                            & " or it may not" & vbCrLf & "be available right now.", ex)
                End Try
            End Using
        End If
        Return list
    End Function

    ''' <summary>
    ''' Filters with a bound parameter, so the state text is not spliced into the SQL. Nothing is
    ''' sent as an empty string, which matches only rows whose State is empty.
    ''' </summary>
    Public Shared Function GetAOPsByState(ByVal theState As String) As ArrayList
        Dim list As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT DISTINCT AOP FROM [DocumentInfo] WHERE State=@State")
                Dim stateParameter As DbParameter = cmd.CreateParameter()
                stateParameter.ParameterName = "@State"
                stateParameter.Value = If(theState Is Nothing, String.Empty, theState)
                cmd.Parameters.Add(stateParameter)
                Try
                    Using DBContents As DbDataReader = cmd.ExecuteReader
                        If DBContents.HasRows = True Then
                            Do While (DBContents.Read())
                                ' Unlike the other list methods, null AOP values are not filtered
                                ' out and are added as DBNull.
                                list.Add(DBContents("AOP"))
                            Loop
                        End If
                        DBContents.Close()
                    End Using

                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error getting Areas of Practice (by state) from the database: " & ex.Message, ex)
                End Try
            End Using
        End If
        Return list
    End Function
End Class
