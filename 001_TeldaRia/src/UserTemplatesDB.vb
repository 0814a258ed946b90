' Keeps one shared connection to a per-user templates database file, picking a data provider from
' the file's extension and building commands and connection strings through DbProviderFactories.
' OpenDatabase builds the file path under the roaming application data folder. When the file is
' new, it creates it and collects templates from TL2Database. It then sets the provider type,
' opens the connection, makes sure the tables exist and saves the collected templates. Every
' member shares the static Connection and MyDatabaseType fields, so SetDatabaseType must have run
' before NewCommand, MakeConnectionString or GetLastRowIDQueryText is used. dbConnect reopens on
' demand, and GetDatabaseVersion relies on it.
Imports System
Imports System.Environment
Imports System.IO
Imports System.Transactions
Imports System.Data.Common
Imports System.Data.SQLite

Public Class UserTemplatesDB

    ''' <summary>
    ''' The one connection shared by all callers; it is Nothing until OpenDatabase assigns it, and
    ''' every command from NewCommand is bound to whatever it holds at that moment.
    ''' </summary>
    Private Shared Connection As SQLiteConnection
    ''' <summary>
    ''' Provider invariant name, used both as the key for DbProviderFactories.GetFactory and as the
    ''' selector in each Select Case below; only SetDatabaseType writes it.
    ''' </summary>
    Private Shared MyDatabaseType As String

    ''' <summary>
    ''' Turns a string that will be passed to the database so that it
    ''' is properly quoted for sql.
    ''' </summary>
    Public Shared Function QuoteStringSQL(ByVal the_string As String) _
        As String

        ' Nothing becomes an empty quoted literal rather than SQL NULL.
        If the_string Is Nothing Then

            Return "''"

        Else

            ' Doubling each single quote keeps it inside the literal, so it's becomes 'it''s'.
            Return "'" + the_string.Replace("'", "''") + "'"

        End If

    End Function

    ''' <summary>
    ''' Rewrites table definitions written in the Access dialect so SQLite accepts them; for OleDb
    ''' and any other type the text comes back unchanged.
    ''' </summary>
    Private Shared Function FixDbSpecificSQL(ByVal CommandText As String) _
            As String

        Select Case MyDatabaseType

            Case "System.Data.SQLite"

                ' Both autonumber spellings are matched exactly because Replace is case-sensitive;
                ' SQLite treats INTEGER NOT NULL PRIMARY KEY as the row id, so keys are still
                ' generated on insert.
                CommandText = CommandText.Replace("COUNTER CONSTRAINT pKeyID PRIMARY KEY", "INTEGER NOT NULL PRIMARY KEY")
                CommandText = CommandText.Replace("Counter CONSTRAINT [PrimaryKey] PRIMARY KEY", "INTEGER NOT NULL PRIMARY KEY")
                ' Only DDL is rewritten, so INSERT or SELECT text that happens to contain MEMO or
                ' text in its values is left intact.
                If CommandText.StartsWith("ALTER TABLE", StringComparison.CurrentCultureIgnoreCase) Or _
                    CommandText.StartsWith("CREATE TABLE", StringComparison.CurrentCultureIgnoreCase) Then
                    CommandText = CommandText.Replace("MEMO", "TEXT")
                    ' This runs after MEMO becomes TEXT, and Replace is case-sensitive, so that
                    ' uppercase TEXT stays; only lowercase "text" in a table definition is rewritten.
                    CommandText = CommandText.Replace("text", "nvarchar")
                End If

            ' The Access dialect is already native here, so nothing changes.
            Case "System.Data.OleDb"

        End Select

        Return CommandText

    End Function

    ''' <summary>
    ''' The extension is lowered first, so .SQLITE matches too; any other extension, including none,
    ''' maps to Odbc, which MakeConnectionString, GetLastRowIDQueryText and CreateNewDatabase all
    ''' reject.
    ''' </summary>
    Private Shared Sub SetDatabaseType(ByVal dbFileName As String)

        Select Case My.Computer.FileSystem.GetFileInfo(dbFileName).Extension.ToLower
            Case ".db3", ".sqlite"
                MyDatabaseType = "System.Data.SQLite"
            Case ".mdb"
                MyDatabaseType = "System.Data.OleDb"
            Case Else
                MyDatabaseType = "System.Data.Odbc"
        End Select

    End Sub

    ''' <summary>
    ''' Every command passes through FixDbSpecificSQL first, so callers can write Access-style DDL
    ''' for either provider.
    ''' </summary>
    Friend Shared Function NewCommand(ByVal CommandText As String) As _
            DbCommand

        CommandText = FixDbSpecificSQL(CommandText)

        Dim theCommand As DbCommand


        ' A factory failure is logged and rethrown as DataException with the original as inner
        ' exception, so a caller never receives a Nothing command.
        Try
            theCommand = _
                DbProviderFactories.GetFactory(MyDatabaseType).CreateCommand()

            theCommand.CommandText = CommandText
            theCommand.Connection = Connection

        Catch ex As Exception

            theCommand = Nothing
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database command: " & _
                ex.Message, ex)

        End Try

        Return theCommand

    End Function

    ''' <summary>
    ''' Same as the one-argument overload, but the command is also tied to the given transaction,
    ''' which is only read and never reassigned.
    ''' </summary>
    Friend Shared Function NewCommand(ByVal CommandText As String, _
        ByRef Transaction As DbTransaction) As _
        DbCommand

        CommandText = FixDbSpecificSQL(CommandText)

        Dim theCommand As DbCommand


        Try
            theCommand = _
                DbProviderFactories.GetFactory(MyDatabaseType).CreateCommand()

            theCommand.CommandText = CommandText
            theCommand.Connection = Connection
            theCommand.Transaction = Transaction


        Catch ex As Exception

            theCommand = Nothing
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database command: " & _
                ex.Message, ex)

        End Try

        Return theCommand


    End Function

    ''' <summary>
    ''' Returns the dialect's query for the key made by the last insert on the same connection, so
    ''' it must run on Connection right after that INSERT; Odbc and unknown types throw.
    ''' </summary>
    Friend Shared Function GetLastRowIDQueryText() As String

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
    ''' Starting from the provider's own builder means keys are written in that provider's format,
    ''' and adding Data Source through Add lets the builder quote a path that contains spaces or
    ''' semicolons.
    ''' </summary>
    Private Shared Function MakeConnectionString(ByVal dbFileName As String) As String

        Dim dbSB As DbConnectionStringBuilder
        Try
            dbSB = DbProviderFactories.GetFactory(MyDatabaseType).CreateConnectionStringBuilder()
        Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database factory for database type: " & MyDatabaseType, ex)
        End Try

        Select Case MyDatabaseType

            Case "System.Data.SQLite"
                ' Fixed SQLite options, including write-ahead journaling with NORMAL sync; the
                ' file path is added separately below.
                dbSB.ConnectionString = _
                "Version=3;Compress=True;New=False;" _
                  & "Journal Mode=WAL;Synchronous=NORMAL;"
                dbSB.Add("Data Source", dbFileName)

            Case "System.Data.OleDb"
                dbSB.ConnectionString = _
                "Provider=Microsoft.Jet.OLEDB.4.0;User Id=Admin;Password=;"
                dbSB.Add("Data Source", dbFileName)

            ' Odbc reaches here, so a file with an unknown extension can never get a connection
            ' string.
            Case Else
                Throw New ArgumentException("Unable to create database " _
                & "connection string. The database type: " _
                & MyDatabaseType & " is not supported by this " _
                & "version of " & My.Application.Info.ProductName & ".")

        End Select

        Return dbSB.ConnectionString

    End Function

    ''' <summary>
    ''' Takes the provider name as an argument instead of reading MyDatabaseType, though
    ''' OpenDatabase passes exactly that field.
    ''' </summary>
    Private Shared Function CreateDbConnection(ByVal providerName As String) As DbConnection

        Dim dbConn As DbConnection = Nothing

        Try
            dbConn = _
                DbProviderFactories.GetFactory(providerName).CreateConnection()
            ' ParseViaFramework makes the SQLite connection parse its string with the framework's
            ' connection string rules, the same rules the builder in MakeConnectionString used to
            ' write it.
            If TypeOf dbConn Is SQLiteConnection Then
                DirectCast(dbConn, SQLiteConnection).ParseViaFramework = True
            End If

        Catch ex As Exception
            If Not dbConn Is Nothing Then
                dbConn = Nothing
            End If
            My.Application.Log.WriteEntry(ex.Message)
        End Try
        Return dbConn
    End Function

    Public Shared Sub OpenDatabase()

        ' Dropping the old reference first means an exception raised while the file is created or
        ' templates are gathered leaves ConnectionState reporting Closed.
        Connection = Nothing

        Dim userTemplatesToImportList As New ArrayList

        ' The path is per user: the roaming application data folder plus a fixed chain of
        ' subfolders and the file name, whose .sqlite extension selects the SQLite provider.
        Dim templatesdbFileName As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        templatesdbFileName = IO.Path.Combine(templatesdbFileName, "Promethean Software Corporation")
        templatesdbFileName = IO.Path.Combine(templatesdbFileName, "BranoBex")
        templatesdbFileName = IO.Path.Combine(templatesdbFileName, "2.8.0.0")
        templatesdbFileName = IO.Path.Combine(templatesdbFileName, "usertemplates.sqlite")

        ' see if the database exists
        If Not My.Computer.FileSystem.FileExists(templatesdbFileName) Then

            ' Database doesn't exist, create a new one
            CreateNewDatabase(templatesdbFileName)

            ' get user templates from old tl2 
            userTemplatesToImportList = TL2Database.GetOldUserTemplates()

        End If

        ' Needed even when the file already existed, because CreateNewDatabase, the other place
        ' that sets the type, was skipped in that case.
        SetDatabaseType(templatesdbFileName)

        ' Make new connection to the database
        Connection = CreateDbConnection(MyDatabaseType)

        If Not Connection Is Nothing Then

            ' make sure there are no other connections open
            If Connection.State = ConnectionState.Open Then
                ' A freshly created connection is not expected to be open; it is closed and logged
                ' so the connection string can be assigned below.
                Connection.Close()
                My.Application.Log.WriteEntry("New user templates database connection was found to be open!")
            End If

            ' The connection string can only be set while the connection is closed, which the
            ' check above ensures.
            Connection.ConnectionString = MakeConnectionString(templatesdbFileName)

        Else
            Throw New DataException("There was a problem creating the user templates database" _
            & " connection; the connection object is empty.")
        End If

        ' Opening and table creation share one handler, so either failure is reported with the
        ' database file path and the original error as inner exception.
        Try
            Connection.Open()
            ' make sure the database has the tables it needs
            CreateTables()

        Catch ex As Exception
            Throw New DataException(My.Application.Info.ProductName _
                & " can't open the user template database file '" & templatesdbFileName _
                & "', a connection to the database could not be made." & vbCrLf _
                & "The specific error was: " & ex.Message, ex)
        End Try

        ' add any old user templates not in db yet
        If userTemplatesToImportList.Count > 0 Then
            ' Collected templates exist only on the run that created the file, so a later start
            ' never imports them again; they are saved only after the tables exist and the
            ' connection is open.
            For Each newTemplate As UserTemplate In userTemplatesToImportList
                newTemplate.SaveAsNew()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Existence is checked again here, so calling it for an existing file does nothing.
    ''' </summary>
    Private Shared Sub CreateNewDatabase(ByVal newDBFileName As String)

        ' Create the database
        If Not My.Computer.FileSystem.FileExists(newDBFileName) Then

            ' Sets the type from the new file's extension, which matches what OpenDatabase sets
            ' again afterwards.
            SetDatabaseType(newDBFileName)

            Select Case MyDatabaseType

                Case "System.Data.SQLite"
                    Try
                        ' The whole parent folder chain is created first, since the file cannot be
                        ' made in a folder that does not exist; CreateFile then writes an empty
                        ' database file.
                        My.Computer.FileSystem.CreateDirectory( _
                            My.Computer.FileSystem.GetParentPath(newDBFileName))
                        SQLiteConnection.CreateFile(newDBFileName)
                    Catch ex As FileNotFoundException
                        ' This might be thrown if the sqlite engine isn't installed
                        Throw New FileNotFoundException("Unable to load SQLite Database file - the SQLite database engine is" & vbCrLf & "not installed or not available on this computer.", ex)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New ApplicationException(My.Application.Info.ProductName & " was unable to create the new database file '" & newDBFileName & "'." & vbCrLf & "The specific error was: " & ex.Message, ex)
                    End Try

                Case "System.Data.OleDb"
                    ' only works with ace.oledb.12.0 msaccess db provider or jet.oledb.4.0
                    ' Create empty database
                    Try
                        ' ADOX builds the empty .mdb from the same connection string that will
                        ' later be used to open it.
                        Dim myMDBCat As ADOX.Catalog = _
                            New ADOX.Catalog
                        ' The Access path makes the parent folder here.
                        If Not My.Computer.FileSystem.DirectoryExists( _
                            My.Computer.FileSystem.GetParentPath( _
                                newDBFileName)) Then
                            Try
                                My.Computer.FileSystem.CreateDirectory( _
                                My.Computer.FileSystem.GetParentPath( _
                                    newDBFileName))
                            Catch ex As Exception
                                Throw New DataException(My.Application.Info.ProductName _
                                & " was unable to make a folder for the new " _
                                & "database:" & vbCrLf & ex.Message, ex)
                            End Try
                        End If
                        Try
                            myMDBCat.Create(MakeConnectionString(newDBFileName))
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName _
                                & " was unable to create a new database: " & vbCrLf _
                                & ex.Message, ex)
                        End Try
                        myMDBCat = Nothing
                    Catch ex As FileNotFoundException
                        ' This might be thrown if the JET engine isn't installed
                        Throw _
                            New DataException("Unable to load JET MDB Database file - the Microsoft JET database engine is" & vbCrLf & "not installed or not available on this computer.", ex)

                    Catch ex As Exception
                        ' DataExceptions thrown by the folder or catalog steps above also land
                        ' here and are wrapped a second time, so the first cause sits two inner
                        ' exceptions down.
                        My.Application.Log.WriteException(ex)
                        Throw New ApplicationException(My.Application.Info.ProductName & " was unable to create the new database file '" & newDBFileName & "'." & vbCrLf & "The specific error was: " & ex.Message, ex)
                    End Try

                ' Odbc and any unrecognised type cannot be created.
                Case Else
                    Throw New ArgumentException("Unable to create new database." _
                    & " The database type: " _
                    & MyDatabaseType & " is not supported by this " _
                    & "version of " & My.Application.Info.ProductName & ".")

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless the connection is open. Each table is made from SQL stored in resources,
    ''' passed through NewCommand so the Access-style DDL is rewritten for SQLite.
    ''' </summary>
    Private Shared Sub CreateTables()

        If ConnectionState = ConnectionState.Open Then

            Using TransScope As New TransactionScope

                ' make sure the database has the tables it needs

                ' User Templates
                If Not TableExists("UserTemplates") Then
                    ' The existence check makes this safe to repeat, so CheckDatabase can call it
                    ' again on an existing database without errors.
                    Using command = NewCommand(My.Resources.usertemplates_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName _
                                & " was unable to create the table" _
                                & " 'UserTemplates' in the new database." & vbCrLf & "The command " _
                                & My.Application.Info.ProductName _
                                & " tried to use was: " & vbCrLf & command.CommandText & vbCrLf & "The error was: " & vbCrLf & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' dbversion
                If Not TableExists("dbversion") Then
                    ' Same pattern as UserTemplates; this table holds the single version row that
                    ' GetDatabaseVersion reads or seeds.
                    Using command = NewCommand(My.Resources.dbversion_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName _
                                & " was unable to create the table" _
                                & " 'dbversion' in the new database." & vbCrLf & "The command " _
                                & My.Application.Info.ProductName _
                                & " tried to use was: " & vbCrLf & command.CommandText & vbCrLf & "The error was: " & vbCrLf & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' Reached only when both steps succeed; an exception leaves the scope without
                ' Complete, so the ambient transaction is not marked as done.
                TransScope.Complete()

            End Using

        End If

    End Sub

    Public Shared Sub CheckDatabase()

        CreateTables()

        Dim dbVersion As Version = GetDatabaseVersion()
        Dim dbMinVersion As New Version(My.Settings.MinimumDBVersion)
        If dbVersion < dbMinVersion Then
        End If

    End Sub

    ''' <summary>
    ''' Reports Closed when no connection exists, so callers can test the state without checking for
    ''' Nothing.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionState() As ConnectionState
        Get

            If Connection Is Nothing Then
                Return Data.ConnectionState.Closed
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
    ''' Returns true if the database has been opened, and it is _probably_
    ''' ready to use.   Also, if this returns False, you know you need to open
    ''' the database.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Shared ReadOnly Property DatabaseReady() As Boolean
        Get

            If Connection Is Nothing Then
                Return False
            Else
                ' An empty connection string means OpenDatabase stopped before assigning it; being
                ' ready does not mean the connection is currently open, which is what dbConnect
                ' checks instead.
                If Connection.ConnectionString.Length = 0 Then
                    Return False
                Else
                    ' assume if we have opened the connection once,
                    ' it's ok and leave it.
                    Return True
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Reads the path back by parsing the live connection string with the provider's builder, so it
    ''' returns the same full path OpenDatabase built; it needs MyDatabaseType to be set already.
    ''' </summary>
    Public Shared Function DatabaseFileName() As String

        If Connection Is Nothing Then
            Return String.Empty
        Else
            Dim dbSB As DbConnectionStringBuilder
            Try
                dbSB = DbProviderFactories.GetFactory(MyDatabaseType).CreateConnectionStringBuilder()
            Catch ex As Exception
                My.Application.Log.WriteException(ex)
                Throw New DataException("Unable to create database factory for database type: " & MyDatabaseType, ex)
            End Try
            dbSB.ConnectionString = Connection.ConnectionString

            Return dbSB.Item("Data Source").ToString
        End If

    End Function

    ''' <summary>
    ''' Both names are compared in lower case, so matching is case-insensitive; any failure,
    ''' including a missing connection, gives False rather than an exception.
    ''' </summary>
    Public Shared Function ColumnExists(ByVal theColumnName As String, ByVal theTableName As String) As Boolean

        Dim boolReturn As Boolean = False
        Dim schema As DataTable
        Dim i As Integer

        Try
            schema = Connection.GetSchema("Columns")

            For i = 0 To schema.Rows.Count - 1
                If LCase(CType(schema.Rows(i)("COLUMN_NAME"), String)) = LCase(theColumnName) Then
                    ' The column name alone can match in several tables, so the row's third schema
                    ' field is also compared with the wanted table name before stopping.
                    If LCase(CStr(schema.Rows(i).Item(2))) = LCase(theTableName) Then
                        boolReturn = True
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            boolReturn = False
        End Try

        Return boolReturn

    End Function


    ''' <summary>
    ''' Scans the provider's Tables schema with a case-insensitive name match. An error counts as
    ''' False, so CreateTables then tries to create the table and reports the real failure.
    ''' </summary>
    Public Shared Function TableExists(ByVal theTableName As String) _
        As Boolean

        Dim boolReturn As Boolean = False
        Dim schema As DataTable
        Dim i As Integer

        Try

            schema = Connection.GetSchema("Tables")

            For i = 0 To schema.Rows.Count - 1
                If LCase(CType(schema.Rows(i)("TABLE_NAME"), _
                    String)) = LCase(theTableName) Then
                    boolReturn = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            boolReturn = False
        End Try

        Return boolReturn

    End Function

    Public Shared Function GetDatabaseVersion() As Version

        dbConnect()

        Dim dbVersion As New Version(1, 0, 0, 0)

        If ConnectionState = ConnectionState.Open Then

            Using TransScope As New TransactionScope

                Using command = NewCommand("SELECT * FROM dbversion")
                    Try
                        Using reader As DbDataReader = _
                            command.ExecuteReader()

                            ' Only the first row is used; more rows are ignored.
                            If reader.HasRows Then
                                reader.Read()
                                dbVersion = _
                                    New Version(CStr(reader.Item("dbversion_num")))
                            Else
                                ' With no row, the default is written so later reads find a stored
                                ' version; the insert runs while the reader is still open on the
                                ' same connection.
                                Dim InsertVersionSql As String = _
                                    "INSERT INTO dbversion (dbversion_num) VALUES ('" & dbVersion.ToString & "')"
                                Using command2 = _
                                    NewCommand(InsertVersionSql)
                                    Try
                                        command2.ExecuteNonQuery()
                                    Catch ex2 As Exception
                                        My.Application.Log.WriteEntry("Could not save database version number: " & InsertVersionSql)
                                        My.Application.Log.WriteException(ex2)
                                        Throw New DataException("Error saving database version: " & ex2.Message, ex2)
                                    End Try
                                End Using
                            End If
                            reader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteEntry("Could not read database version number, using default.")
                        My.Application.Log.WriteException(ex)
                        dbVersion = New Version(1, 0, 0, 0)
                    End Try
                End Using

                ' Still reached after a caught error, because the catch above does not rethrow.
                TransScope.Complete()

            End Using

        End If

        Return dbVersion

    End Function

    ''' <summary>
    ''' Any state other than Open, such as Closed or Broken, triggers a full OpenDatabase, whose
    ''' failures are wrapped in one DataException.
    ''' </summary>
    Friend Shared Sub dbConnect()

        If ConnectionState <> ConnectionState.Open _
        Then
            Try
                OpenDatabase()
            Catch ex As Exception
                Throw New DataException(My.Application.Info.ProductName & _
                    " could not access the user templates database.", ex)
            End Try
        End If

    End Sub

End Class
