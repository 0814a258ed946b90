' Keeps one shared database connection for the whole program and gives the rest of the code
' provider-neutral commands bound to it. OpenDatabase picks a provider from the file extension or
' the connection string, builds the connection string and test-opens it. After that, NewCommand
' rewrites Jet-style SQL for SQLite and attaches the shared connection to each command.
' CreateNewDatabase and CheckDatabase both run CreateTables, which creates each missing table from
' a resource script, adds later columns with ALTER TABLE, and seeds the States table from a text
' file when it first creates it. Data readers bracket their work with dbConnect and dbDisconnect,
' which reopen the stored connection and count how many uses are in progress. The remaining
' functions read and write the version row, look up states, and gather parties and attorneys from
' every case type for conflict-of-interest checks.
Imports System.IO
Imports System.Transactions
Imports System.Data.OleDb
Imports System.Resources

''' <summary>
''' Module members are shared by the whole process. One Connection, one provider name and one
''' counter serve every caller, so opening another database through OpenDatabase replaces what all
''' other code is using.
''' </summary>
Public Module TL2Database
    ' This file contains helper methods for accessing the database. Database-level
    ' methods usually reside here.

    Private Connection As Data.Common.DbConnection
    ''' <summary>
    ''' ADO.NET provider invariant name; this module sets it to System.Data.SQLite,
    ''' System.Data.OleDb or System.Data.Odbc. It picks the factory in NewCommand,
    ''' MakeConnectionString and DatabaseFileName, the rewrites in FixDbSpecificSQL, and the query
    ''' in GetLastRowIDQueryText, so it must name the same provider as Connection.
    ''' </summary>
    Private MyDatabaseType As String
    ''' <summary>
    ''' dbConnect raises this after a successful open and dbDisconnect lowers it, so the two calls
    ''' are made in pairs. GetDatabaseVersion, SetDatabaseVersion, GetOldUserTemplates,
    ''' GetStateAbbreviations, GetFullStateName and FixProbateDecedentPTypes each wrap their work in
    ''' such a pair.
    ''' </summary>
    Private ConnectionCount As Integer

    ''' <summary>
    ''' Whole years from fromDate to toDate, counted by calendar anniversaries and truncated
    ''' toward zero: one day short of the tenth anniversary gives 9. A toDate before fromDate
    ''' gives 0 within a year, else a negative count. The records' age properties use it.
    ''' </summary>
    Friend Function WholeYears(ByVal fromDate As Date, ByVal toDate As Date) As Integer
        ' Starts from the plain difference of the year numbers. That difference is one too large
        ' whenever the anniversary in toDate's year has not yet been reached, and the next two
        ' lines correct for it.
        Dim years As Integer = toDate.Year - fromDate.Year
        ' Steps back one when the anniversary lands after toDate. From 2015-03-10 to 2024-03-09
        ' the start is 9; AddYears(9) gives 2024-03-10, which is later than toDate, so the result
        ' is 8. AddYears turns a Feb 29 start into Feb 28, so 2016-02-29 to 2017-02-28 stays at 1.
        If years > 0 AndAlso fromDate.AddYears(years) > toDate Then years -= 1
        ' Mirror rule for a toDate earlier than fromDate. From 2024-06-01 back to 2021-07-01 the
        ' start is -3; AddYears(-3) gives 2021-06-01, which is before toDate, so the count moves
        ' toward zero and gives -2.
        If years < 0 AndAlso fromDate.AddYears(years) < toDate Then years += 1
        Return years
    End Function

    ''' <summary>
    ''' Worked example: O'Brien comes back as 'O''Brien', with the outer quotes added. Nothing and
    ''' an empty string both give ''. LoadStates, GetFullStateName and FixProbateDecedentPTypes
    ''' build their SQL by joining strings, and they pass every text value through here first.
    ''' </summary>
    Public Function QuoteStringSQL(ByVal the_string As String) As String
        ' Used for quoting strings inside SQL so that the database doesn't have any
        ' problems with the strings. i.e. "Strings like this aren't always easy to
        ' work with so \ characters need to be 'fixed'."
        ' This procedure ensures that the string is quoted correctly.
        ' Single quote characters (') are turned into double quote characters ('').
        If the_string Is Nothing Then
            Return "''"
        Else
            the_string = "'" & the_string.Replace("'", "''") & "'"
            Return the_string
        End If
    End Function

    ''' <summary>
    ''' Both NewCommand overloads pass every command text through this before it reaches the
    ''' provider. SQL in this program is therefore written in Jet syntax and is rewritten only for
    ''' SQLite. String.Replace is ordinal and case-sensitive, so each pattern must match the source
    ''' text exactly, spacing and capitals included.
    ''' </summary>
    Private Function FixDbSpecificSQL(ByVal CommandText As String) As String
        ' Fix Database-Specific SQL syntax to make it more generic.
        Select Case MyDatabaseType
            ' For SQLite, Jet's autonumber key declarations are swapped for INTEGER NOT NULL
            ' PRIMARY KEY, and LEN( becomes LENGTH(. For example, SELECT LEN(name) is sent as
            ' SELECT LENGTH(name), while lower-case len( is left as it is.
            Case "System.Data.SQLite"
                ' Replace Counter data type with the SQLite equivalent
                CommandText = CommandText.Replace("COUNTER CONSTRAINT pKeyID PRIMARY KEY", _
                                                  "INTEGER NOT NULL PRIMARY KEY")
                ' This is the second spelling of the Jet autonumber key that the scripts may use.
                ' In SQLite an INTEGER PRIMARY KEY column is the rowid alias, which is the value
                ' last_insert_rowid() in GetLastRowIDQueryText reports after an insert.
                CommandText = CommandText.Replace("Counter CONSTRAINT [PrimaryKey] PRIMARY KEY", _
                                                  "INTEGER NOT NULL PRIMARY KEY")
                ' Access's LEN() is SQLite's LENGTH().
                CommandText = CommandText.Replace("LEN(", "LENGTH(")
                ' Replace MEMO/Text data types with the SQLite equivalent (SQLite uses text for this)
                If CommandText.StartsWith("ALTER TABLE", StringComparison.CurrentCultureIgnoreCase) Or _
                    CommandText.StartsWith("CREATE TABLE", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Applies only to statements that begin with ALTER TABLE or CREATE TABLE, in
                    ' any case but with no leading spaces, so data in SELECT or INSERT text is not
                    ' touched. MEMO becomes upper-case TEXT, which the lower-case replace below
                    ' does not change. Mixed-case Text (255), as used by the ALTER statements in
                    ' CreateTables, passes through both replaces unchanged.
                    CommandText = CommandText.Replace("MEMO", "TEXT")
                    ' Case of the text type data gets messed up, so fix it here.
                    CommandText = CommandText.Replace("text", "nvarchar")
                End If
            ' Jet command text is returned unchanged. Any other provider name, Odbc included, also
            ' falls through to the return without changes.
            Case "System.Data.OleDb"
        End Select
        Return CommandText
    End Function

    ''' <summary>
    ''' The extension is lower-cased before the match, so Cases.MDB maps to OleDb and data.DB3 maps
    ''' to SQLite. Every other extension, or none at all, becomes Odbc, which MakeConnectionString,
    ''' CreateNewDatabase and GetLastRowIDQueryText then reject with an exception.
    ''' </summary>
    Private Sub SetDatabaseType(ByVal dbFileName As String)
        ' Set the type of database we are dealing with based solely on the filename - this
        ' will also probably work OK with connection strings. If the file extension is
        ' not recognized, assume we are dealing with ODBC.
        ' Most of this logic is based on the old DlgOpen.vb model.
        Select Case My.Computer.FileSystem.GetFileInfo(dbFileName).Extension.ToLower
            Case ".db3"
                MyDatabaseType = "System.Data.SQLite"
            Case ".mdb"
                MyDatabaseType = "System.Data.OleDb"
            Case Else
                MyDatabaseType = "System.Data.Odbc"
        End Select
    End Sub

    ''' <summary>
    ''' Binds the command to the shared Connection but does not open it; callers open the connection
    ''' first through OpenDatabase or dbConnect. GetFactory needs MyDatabaseType to name a
    ''' registered provider. A missing provider or an unset name is logged and thrown again as a
    ''' DataException, with the original as InnerException.
    ''' </summary>
    Friend Function NewCommand(CommandText As String) As Data.Common.DbCommand
        ' Create a new command for the current database.
        Dim command As Data.Common.DbCommand
        ' The text is rewritten before the command exists, so CommandText, and the CreateTables
        ' error messages that quote it, show the SQL that is actually sent to the provider.
        CommandText = FixDbSpecificSQL(CommandText)
        Try
            command = Data.Common.DbProviderFactories.GetFactory(MyDatabaseType).CreateCommand
            command.CommandText = CommandText
            command.Connection = Connection
        Catch ex As Exception
            command = Nothing
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database command: " & ex.Message, ex)
        End Try
        Return command
    End Function

    ''' <summary>
    ''' Same as the overload above, except that it also sets Transaction. This lets a command run
    ''' inside an explicit DbTransaction started on the shared connection, instead of under an
    ''' ambient TransactionScope like the commands in this module.
    ''' </summary>
    Friend Function NewCommand(CommandText As String, ByRef Transaction As Data.Common.DbTransaction) As Data.Common.DbCommand
        ' Create a new command for the current database. It takes a transaction parameter
        ' so that the command can be executed within the given transaction.
        Dim command As Data.Common.DbCommand
        CommandText = FixDbSpecificSQL(CommandText)
        Try
            command = Data.Common.DbProviderFactories.GetFactory(MyDatabaseType).CreateCommand
            command.CommandText = CommandText
            command.Connection = Connection
            command.Transaction = Transaction
        Catch ex As Exception
            command = Nothing
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database command: " & ex.Message, ex)
        End Try
        Return command
    End Function

    Friend Function GetLastRowIDQueryText() As String
        ' Return the query text needed to obtain the ID of the most recently changed row
        Const SQLiteLastRowQuery As String = "SELECT last_insert_rowid()"
        Const AccessLastRowQuery As String = "SELECT @@identity"

        Select Case MyDatabaseType
            Case "System.Data.SQLite"
                Return SQLiteLastRowQuery
            Case "System.Data.OleDb"
                ' Currently only supports Access databases
                Return AccessLastRowQuery
            Case Else
                Throw New ApplicationException("Unknown database type")
        End Select
    End Function

    ''' <summary>
    ''' Builds the string with the provider's own DbConnectionStringBuilder, so a path that holds
    ''' spaces or semicolons is quoted by the builder instead of being joined in raw.
    ''' OpenDatabase(String) uses it for the live connection, and CreateNewDatabase uses it for the
    ''' ADOX catalog, so both see the same settings.
    ''' </summary>
    Private Function MakeConnectionString(ByVal dbFileName As String) As String
        Dim ConnStringBuilder As System.Data.Common.DbConnectionStringBuilder
        Try
            ' Create the connection string for the current database type with the given filename.
            ConnStringBuilder = Data.Common.DbProviderFactories.GetFactory(MyDatabaseType).CreateConnectionStringBuilder
        Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New DataException("Unable to create database factory for database type: " & MyDatabaseType, ex)
        End Try
        Select Case MyDatabaseType
            Case "System.Data.SQLite"
                ' Setting ConnectionString replaces whatever the builder held, and the Add below
                ' then appends the Data Source key to these fixed SQLite options.
                ConnStringBuilder.ConnectionString = "Version=3;Compress=True;New=False"
                ConnStringBuilder.Add("Data Source", dbFileName)
            Case "System.Data.OleDb"
                ' Fixed Jet 4.0 provider with the default Admin account and an empty password;
                ' only the Data Source changes from one file to the next.
                ConnStringBuilder.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                                   "User Id=Admin;Password=;"
                ConnStringBuilder.Add("Data Source", dbFileName)
            Case Else
                ' Odbc is rejected here. OpenDatabase(String) on a file with an unrecognised
                ' extension therefore passes its file-exists check and then stops with this
                ' ArgumentException.
                Throw New ArgumentException("Unable to create database connection string. The database type: " & MyDatabaseType & " is not supported by this version of " & My.Application.Info.ProductName & ".")
        End Select
        Return ConnStringBuilder.ConnectionString
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing when the provider factory or the connection cannot be
    ''' created, and logs only the message. Both branches of OpenDatabase(String) turn a Nothing
    ''' result into a DataException.
    ''' </summary>
    Private Function CreateDbConnection(ByVal providerName As String) As Data.Common.DbConnection
        Dim theConnection As Data.Common.DbConnection = Nothing
        Try
            theConnection = Data.Common.DbProviderFactories.GetFactory(providerName).CreateConnection()
            ' For SQLite connections, ParseViaFramework makes the connection read its connection
            ' string with the framework's rules. These are the same rules the
            ' DbConnectionStringBuilder in MakeConnectionString uses to build and quote the
            ' string.
            If TypeOf theConnection Is System.Data.SQLite.SQLiteConnection Then
                Dim SQLC As System.Data.SQLite.SQLiteConnection = theConnection
                SQLC.ParseViaFramework = True
                SQLC = Nothing
            End If
        Catch ex As Exception
            If theConnection IsNot Nothing Then
                theConnection = Nothing
            End If
            ' The exception is not thrown again. A missing engine shows up to the caller only as a
            ' Nothing result.
            My.Application.Log.WriteEntry(ex.Message)
            ' Do not report an error if database engine is not working, this happens, as caught in
            ' dbConnection()
        End Try
        Return theConnection
    End Function

    ''' <summary>
    ''' Accepts either a file path or a full connection string. It finishes with a test
    ''' open-and-close, so on success Connection is set, closed and ready for OpenDatabase() or
    ''' dbConnect. On failure it throws, and Connection is either Nothing or the new, unopened
    ''' connection.
    ''' </summary>
    Public Sub OpenDatabase(ByVal dbFileName As String)
        ' Any earlier connection object is let go first. A failure on any path below therefore
        ' never leaves the previous database in place as the current one.
        Connection = Nothing
        ' A string containing = is taken as a connection string, for example Data Source=C:\x.db3,
        ' while a plain path such as C:\x.mdb has no =. InStr returns 0 for Nothing, so a missing
        ' name goes to the path branch.
        If InStr(dbFileName, "=", CompareMethod.Text) > 0 Then
            ' This is a connection string only, do the minimum work here, just make sure we
            ' can open the database connection.
            If dbFileName.Contains("Microsoft.Jet") Then
                ' Only the case-sensitive text Microsoft.Jet selects OleDb; every other connection
                ' string is assumed to be SQLite. This branch uses the string as given, without
                ' MakeConnectionString and without any check that a file exists.
                MyDatabaseType = "System.Data.OleDb"
            Else
                MyDatabaseType = "System.Data.SQLite"
            End If
            Connection = CreateDbConnection(MyDatabaseType)
            If Connection IsNot Nothing Then
                ' A newly created connection is expected to be closed. One that reports Open is
                ' closed and logged before its ConnectionString is assigned.
                If Connection.State = ConnectionState.Open Then
                    Connection.Close()
                    My.Application.Log.WriteEntry("New database connection was found to be open!")
                End If
                Connection.ConnectionString = dbFileName
            Else
                Throw New DataException("There was a problem creating the database connection; the connection object is empty.")
            End If

        Else
            ' use the db_filename as the database
            If dbFileName = Nothing Then
                ' In VB a string compared with Nothing is also equal when it is empty. Both cases
                ' therefore fall back to branobex.mdb, in a folder named after the application
                ' title inside the user's Documents folder.
                dbFileName = Path.Combine(Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, _
                    My.Application.Info.Title), "branobex.mdb")
                If Not My.Computer.FileSystem.FileExists(dbFileName) Then
                    ' CreateNewDatabase opens, builds and closes this file on its own, and in
                    ' doing so sets Connection. That connection is replaced a few lines below,
                    ' once the path has been checked.
                    CreateNewDatabase(dbFileName)
                End If
            End If
            ' Set the database type we are dealing with.
            SetDatabaseType(dbFileName)
            ' Pre-check - Ensure database file exists before proceeding.
            If (Not My.Computer.FileSystem.FileExists(dbFileName)) Then
                ' Runs after SetDatabaseType. A missing file is reported as a
                ' FileNotFoundException that names the path, before any provider work starts.
                Throw New System.IO.FileNotFoundException(My.Application.Info.ProductName & " can't open the database file '" & dbFileName & "' because it does not exist.", dbFileName)
            End If
            Connection = CreateDbConnection(MyDatabaseType)
            If Connection IsNot Nothing Then
                If Connection.State = ConnectionState.Open Then
                    Connection.Close()
                    My.Application.Log.WriteEntry("New database connection was found to be open!")
                End If
                ' For an Odbc type this call throws an ArgumentException, and Connection keeps the
                ' new, unopened object.
                Connection.ConnectionString = MakeConnectionString(dbFileName)
            Else
                Throw New DataException("There was a problem creating the database connection; the connection object is empty.")
            End If
        End If
        'Try to actually connect
        Try
            ' The open-and-close is only a test that the file and provider work; the connection is
            ' left closed on success.
            Connection.Open()
            Connection.Close()
        Catch ex As Exception
            ' ForceCloseDatabase drops the connection, so DatabaseReady reads False after a failed
            ' test, and OpenDatabase() reports that no connection has been set up.
            ForceCloseDatabase()
            Throw New DataException(My.Application.Info.ProductName & " can't open the database file '" & dbFileName & "', a connection to the database could not be made." & vbNewLine & "The specific error was: " & ex.Message, ex)
        End Try
    End Sub

    Public Sub OpenDatabase(ByVal dbConnection As Data.Common.DbConnection)
        ' Note: this routine does NOT set the correct MyDatabaseType! Code that calls
        ' this routine should call SetDatabaseType() themselves after calling this
        ' routine to make sure the correct database type is selected. This is better
        ' handled by the Tests library which uses this method.
        If dbConnection Is Nothing Then
            Throw New DataException(My.Application.Info.ProductName & " couldn't open the database using the given connection because the given connection was not set.")
        End If
        ' The caller's object itself is stored, so closing or disposing it elsewhere affects every
        ' command this module creates. MyDatabaseType keeps whatever value it already had.
        Connection = dbConnection
        If Connection.State <> ConnectionState.Open Then
            Try
                Connection.Open()
            Catch ex As Exception
                ' Clearing the string makes DatabaseReady return False after a failed open, even
                ' though the object is still stored.
                Connection.ConnectionString = String.Empty
                Throw New DataException(My.Application.Info.ProductName & " can't open the database, a connection to the database could not be made." & vbNewLine & "The specific error was: " & ex.Message, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reopens the connection that one of the other two overloads set up; dbConnect and
    ''' CreateTables call this. A connection that is already open is left as it is, so nested calls
    ''' cost nothing extra.
    ''' </summary>
    Public Sub OpenDatabase()
        If Connection Is Nothing Then Throw New DataException(My.Application.Info.ProductName & " couldn't open the database - the database connection has not been initialized yet.")
        If Connection.State <> ConnectionState.Open Then
            Try
                Connection.Open()
            Catch ex As ArgumentException When Connection.ConnectionString.Length = 0
                Throw New ArgumentException(My.Application.Info.ProductName & " can't open the database - the database connection string has not been set yet.", ex)
            Catch ex As Exception
                Connection.ConnectionString = String.Empty
                Throw New DataException(My.Application.Info.ProductName & " can't open the database, a connection to the database could not be made." & vbNewLine & "The specific error was: " & ex.Message, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Closes the connection but keeps the object and its string, so OpenDatabase() can reopen it
    ''' later. ForceCloseDatabase does the same and also drops the object. A connection that is
    ''' already closed, or missing, is a no-op.
    ''' </summary>
    Public Sub CloseDatabase()
        If Connection IsNot Nothing Then
            If Connection.State <> ConnectionState.Closed Then
                Try
                    Connection.Close()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " encountered an error while closing the database connection.", ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' OpenDatabase(String) calls this after a failed test. Once Connection is Nothing,
    ''' OpenDatabase() and dbConnect throw until OpenDatabase(String) or OpenDatabase(DbConnection)
    ''' runs again.
    ''' </summary>
    Public Sub ForceCloseDatabase()
        If Connection IsNot Nothing Then
            If Connection.State <> ConnectionState.Closed Then
                Try
                    Connection.Close()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not close the database connection.", ex)
                End Try
            End If
            ' Runs only when a connection existed, after any close has succeeded; a failed close
            ' throws first and keeps the reference.
            Connection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' An existing file is left untouched and gets no table check here; CheckDatabase covers that
    ''' case. For a new file the steps are: create an empty file for the provider, open it through
    ''' OpenDatabase(String), build every table with CreateTables, then close. The file extension
    ''' alone decides the provider.
    ''' </summary>
    Public Sub CreateNewDatabase(ByVal newDBFileName As String)
        If My.Computer.FileSystem.FileExists(newDBFileName) Then
            ' Database already exists.  Don't do anything.
            Exit Sub
        End If
        ' Set the database type we are dealing with.
        SetDatabaseType(newDBFileName)
        Select Case MyDatabaseType
            Case "System.Data.SQLite"
                Try
                    ' SQLite creates an empty database file here, and all tables are added later
                    ' by CreateTables.
                    SQLite.SQLiteConnection.CreateFile(newDBFileName)
                Catch ex As FileNotFoundException
                    ' A FileNotFoundException is reported as the SQLite engine being unavailable.
                    ' Any other failure is logged and wrapped in an ApplicationException that
                    ' names the file.
                    Throw New FileNotFoundException("Unable to load SQLite Database file - the SQLite database engine is" & vbNewLine & _
                                                   "not installed or not available on this computer.", ex)
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New ApplicationException(My.Application.Info.ProductName & " was unable to create the new database file '" & newDBFileName & "'." & vbNewLine & "The specific error was: " & ex.Message, ex)
                End Try
            Case "System.Data.OleDb"
                ' Seed a new database file
                Try
                    Dim dbCreator As ADOX.Catalog = New ADOX.Catalog()
                    ' The parent folder is created first so that ADOX has somewhere to write the
                    ' new file. This matters for the default path in Documents, whose
                    ' application-title folder may not exist yet.
                    If Not My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(newDBFileName)) Then
                        Try
                            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.GetParentPath(newDBFileName))
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to make a folder for the new database:" & vbNewLine & ex.Message, ex)
                        End Try
                    End If
                    Try
                        ' Create takes the same Jet connection string that OpenDatabase(String)
                        ' builds, so the new file is made with the same provider settings that
                        ' will later open it.
                        dbCreator.Create(MakeConnectionString(newDBFileName))
                    Catch ex As Exception
                        Throw New DataException(My.Application.Info.ProductName & " was unable to create a new database: " & vbNewLine & ex.Message, ex)
                    End Try
                    dbCreator = Nothing
                Catch ex As FileNotFoundException
                    Throw New DataException("Unable to load JET MDB Database file - the Microsoft JET database engine is" & vbNewLine & _
                                                   "not installed or not available on this computer.", ex)
                Catch ex As Exception
                    ' There was an error creating the database - this may be because
                    ' we are not running at admin level or the proper file permissions
                    ' aren't setup on the path we are trying to create the db file in.
                    My.Application.Log.WriteException(ex)
                    ' Both inner handlers throw a DataException inside this outer Try, and neither
                    ' is a FileNotFoundException. Their failures therefore land in this handler
                    ' and reach the caller as an ApplicationException whose InnerException is that
                    ' DataException.
                    Throw New ApplicationException(My.Application.Info.ProductName & " was unable to create the new database file '" & newDBFileName & "'." & vbNewLine & "The specific error was: " & ex.Message, ex)
                End Try
            Case Else
                ' Odbc, or any type without a creation path above, stops here before a file is
                ' created.
                Throw New ArgumentException("Unable to create new database. The database type: " & MyDatabaseType & " is not supported by this version of " & My.Application.Info.ProductName & ".")
        End Select
        ' OpenDatabase(String) derives MyDatabaseType again from the same extension and sets
        ' Connection to the new file. CreateTables then reopens that connection through
        ' OpenDatabase().
        OpenDatabase(newDBFileName)
        CreateTables()
        ' CreateTables already ends with a close, so this call finds the connection closed and
        ' does nothing.
        CloseDatabase()
    End Sub

    ''' <summary>
    ''' Brings a database file up to the current schema. Each table is created from its resource
    ''' script only when TableExists reports it missing, and each later column is added only when
    ''' ColumnExists reports it missing, so the routine can run every time a file is opened. Order
    ''' matters: each table's ALTER steps follow its CREATE, and States is seeded only in the run
    ''' that creates it.
    ''' </summary>
    Private Sub CreateTables()
        ' Needs Connection to be set up already: CreateNewDatabase does this through
        ' OpenDatabase(String), and CheckDatabase relies on the caller having opened the file.
        OpenDatabase()
        ' Inside this module ConnectionState names both this module's property and the ADO.NET
        ' enum. This line compares the property with the enum member.
        If ConnectionState = ConnectionState.Open Then
            ' Complete at the end is reached only if every step succeeds; any throw disposes the
            ' scope without completing it. LoadStates opens its own scope inside this one, and
            ' with the default Required option it joins this transaction.
            Using transaction As New TransactionScope
                ' TableExists compares the name, ignoring case, against the provider's Tables
                ' schema, so a table called aop also counts. If the schema read fails, TableExists
                ' returns False and this CREATE is tried anyway, failing with the DataException
                ' below if the table is already there.
                If Not TableExists("AOP") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.aop_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'AOP' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' The script text comes from the project resources and goes through NewCommand. On
                ' SQLite, its CREATE TABLE prefix therefore triggers the MEMO and lower-case text
                ' rewrites in FixDbSpecificSQL, and the error message quotes the rewritten text.
                If Not TableExists("AttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.attorneyinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'AttorneyInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                'Added for Bug #919; implemented for Beta 9.3.8.54
                If Not ColumnExists("email", "AttorneyInfo") Then
                    ' ColumnExists looks for this name only within AttorneyInfo, ignoring case.
                    ' The schema is read fresh on each call, so if the AttorneyInfo script already
                    ' created the column, this ALTER is skipped. In rows that existed before the
                    ' column was added, it holds NULL.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE AttorneyInfo ADD COLUMN email Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'AttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' The CREATE steps write to the application log before throwing, while the ALTER
                ' steps throw without logging.
                If Not TableExists("BodyCodes") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.bodycodes_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'BodyCodes' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' CaseFileNumbers tracks file # information.
                If Not TableExists("CaseFileNumbers") Then
                    ' Every step throws on the first failure, so later tables are not attempted
                    ' and transaction.Complete at the end is skipped.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.casefilenumbers_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'CaseFileNumbers' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' CaseInfo is the central table to the database. It tracks which cases
                ' are being worked on.
                If Not TableExists("CaseInfo") Then
                    ' Five CaseInfo columns are added below, and each ALTER needs this table to
                    ' exist, which is why the CREATE comes first.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.caseinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'CaseInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                ' Wrongful Death allocation; implemented for Beta 9.2.5
                If Not ColumnExists("dod", "CaseInfo") Then
                    ' dod is added as Text (255), not as a date type, so the value is stored as
                    ' whatever text the caller writes. On SQLite, the mixed-case Text passes
                    ' through FixDbSpecificSQL unchanged.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE CaseInfo ADD COLUMN dod Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'CaseInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-IDYF2 ; implemented for Beta 9.3.8.54
                If Not ColumnExists("CountryOfMarriage", "CaseInfo") Then
                    ' This column uses the same guarded pattern. Because ColumnExists is checked
                    ' again on every run, the ALTER executes at most once per file unless the
                    ' schema read fails. In that case the ALTER is tried on an existing column and
                    ' throws.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE CaseInfo ADD COLUMN CountryOfMarriage Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'CaseInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-UGP11 ; implemented for Beta 9.3.8.54
                If Not ColumnExists("close_date", "CaseInfo") Then
                    ' close_date is also text. Existing CaseInfo rows get NULL in it, so code
                    ' reading older cases meets DBNull here.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE CaseInfo ADD COLUMN close_date Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'CaseInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-IDYQM ; implemented for Beta 9.3.8.54
                If Not ColumnExists("service_date", "CaseInfo") Then
                    ' ALTER TABLE … ADD COLUMN is accepted by both Jet and SQLite, and the new
                    ' column is always added after the existing ones.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE CaseInfo ADD COLUMN service_date Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'CaseInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-IDXKE  ; implemented for Beta 9.3.8.59
                If Not ColumnExists("available_offline", "CaseInfo") Then
                    ' YesNo is the Jet Boolean type. SQLite accepts any identifier as a declared
                    ' type and gives an unrecognised name such as YesNo NUMERIC affinity, so the
                    ' same statement also runs there.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE CaseInfo ADD COLUMN available_offline YesNo")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'CaseInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' ChildInfo is followed by ten column additions. Each has its own existence check,
                ' so a partly upgraded file receives only the ones it lacks.
                If Not TableExists("ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.childinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'ChildInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                'Added for Bug #861; implemented for Beta 9.3.8.47
                If Not ColumnExists("mRef", "ChildInfo") Then
                    ' mRef is a plain Text (255) column, and no key or constraint is declared on
                    ' it.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN mRef Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Separate checks mean a file that already has mRef but not fRef receives only
                ' fRef.
                If Not ColumnExists("fRef", "ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN fRef Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-869W5; implemented for Beta 9.3.8.78
                If Not ColumnExists("CommonBirth", "ChildInfo") Then
                    ' This is another YesNo column; in a SQLite file it has NUMERIC affinity, like
                    ' available_offline.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN CommonBirth YesNo")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-I8S5G; implemented for Beta 9.3.8.54
                If Not ColumnExists("ResidesWith", "ChildInfo") Then
                    ' Each Using disposes its command even when the handler throws, so a failed
                    ' step does not leave a command object undisposed.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN ResidesWith Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' Because ALTER always adds columns at the end, a column's position in a given
                ' file depends on the order in which that file received its upgrades, not on the
                ' order of this code.
                If Not ColumnExists("bfRef", "ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN bfRef Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' This adds a YesNo column. Existing rows get whatever the provider stores for a
                ' new column that has no default.
                If Not ColumnExists("AdultDependent", "ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN AdultDependent YesNo")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                'Implemented for Beta 9.3.8.54
                If Not ColumnExists("AdoptedFullName", "ChildInfo") Then
                    ' The four Adopted* columns are checked one at a time, so a file upgraded
                    ' partway through gets only the ones still missing.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN AdoptedFullName Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("AdoptedFirstName", "ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN AdoptedFirstName Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("AdoptedMiddleName", "ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN AdoptedMiddleName Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' This is the last ChildInfo addition; the ClientInfo table and its eleven column
                ' additions follow.
                If Not ColumnExists("AdoptedLastName", "ChildInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ChildInfo ADD COLUMN AdoptedLastName Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ChildInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' ClientInfo contains general information about the client, i.e. the
                ' person that comes to the law firm.
                If Not TableExists("ClientInfo") Then
                    ' ClientInfo is created from its script; eleven guarded column additions for
                    ' it follow.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.clientinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'ClientInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                'Added for Bug #564, implemented for Beta 9.3.8.47
                If Not ColumnExists("Email", "ClientInfo") Then
                    ' ColumnExists ignores case, so a ClientInfo column spelled email or EMAIL
                    ' satisfies this check and no second column is added.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN Email Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                ' Add new columns to ClientInfo if necessary.
                If Not ColumnExists("fax", "ClientInfo") Then
                    ' Like the other ClientInfo additions, fax is a nullable Text (255) column
                    ' with no default.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN fax Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                If Not ColumnExists("pob", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN pob Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' The Employer* columns below form an address group: name, two address lines,
                ' city, state, full state name, zip and phone. Each is an independent Text (255)
                ' column with its own check.
                If Not ColumnExists("EmployerName", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerName Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                If Not ColumnExists("EmployerAddress1", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerAddress1 Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                If Not ColumnExists("EmployerAddress2", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerAddress2 Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                If Not ColumnExists("EmployerCity", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerCity Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                ' EmployerState and EmployerStateFull are kept as separate columns.
                ' GetFullStateName can look up the full name from an abbreviation in States, but
                ' this module fills neither column.
                If Not ColumnExists("EmployerState", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerState Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                If Not ColumnExists("EmployerStateFull", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerStateFull Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                If Not ColumnExists("EmployerZip", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerZip Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If
                ' This is the last ClientInfo addition. After a failure at any ClientInfo step,
                ' the ClientInfo columns already added stay in the schema on the next run, and
                ' only the ones still missing are tried again.
                If Not ColumnExists("EmployerPhone", "ClientInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE ClientInfo ADD COLUMN EmployerPhone Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'ClientInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' ConsultationData contains general information about Consultations; it is not directly
                ' attached to any case.
                If Not TableExists("ConsultationData") Then
                    ' ConsultationData is created from its script only; no columns are added to it
                    ' afterwards.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.consultationdata_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'ConsultationData' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' crAttorneys is a supporting table for CaseInfo; it has a list of attorneys
                ' that are working on each case.
                If Not TableExists("crAttorneys") Then
                    ' crAttorneys is created here, and the client_id Integer column below is added
                    ' afterwards if the table lacks it.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.crattorneys_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'crAttorneys' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("client_id", "crAttorneys") Then
                    ' Integer is a type name that both providers know; on SQLite it gives the
                    ' column INTEGER affinity. Rows that existed before the column hold NULL.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE crAttorneys ADD COLUMN client_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'crAttorneys' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' crPeople is a supporting table for CaseInfo; it has the list of
                ' parties involved with each case.
                If Not TableExists("crPeople") Then
                    ' crPeople is created from its script, and no later columns are added to it
                    ' here.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.crpeople_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'crPeople' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' DIAInfo, DocumentInfo and the tables that follow use the same create-if-missing
                ' pattern with the same error handling.
                If Not TableExists("DIAInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.diainfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'DIAInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not TableExists("DocumentInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.documentinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'DocumentInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-8KH9J; implemented for Beta 9.3.8.78
                If Not ColumnExists("pc", "DocumentInfo") Then
                    ' Adds a YesNo column named pc, keeping that name as it stands. In a SQLite
                    ' file it gets NUMERIC affinity.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE DocumentInfo ADD COLUMN pc YesNo")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'DocumentInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' EmployeeInfo contains information about employees on workers' comp cases.
                If Not TableExists("EmployeeInfo") Then
                    ' EmployeeInfo is created from its script; a guarded case_id column is added
                    ' right after it.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.employeeinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'EmployeeInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "EmployeeInfo") Then
                    ' The same case_id Integer column is added to EmployeeInfo, EmployerInfo,
                    ' glAttorneyInfo, InsurerInfo, OpposingCounselInfo, PAttorneyInfo,
                    ' PIAttorneyInfo, reAttorneyInfo, TPIInfo, TPInfo and VRInfo. Each addition is
                    ' guarded by its own ColumnExists check against that table.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE EmployeeInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'EmployeeInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' EmployerInfo contains information about employers on workers' comp cases.
                If Not TableExists("EmployerInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.employerinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'EmployerInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "EmployerInfo") Then
                    ' This is EmployerInfo's case_id. ColumnExists checks the table name as well,
                    ' so the case_id just added to EmployeeInfo does not satisfy this check.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE EmployerInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'EmployerInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' FirmInfo contains contact information about the firm.
                If Not TableExists("FirmInfo") Then
                    ' FirmInfo is created from its script; the taxID column below is added
                    ' afterwards if missing.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.firminfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'FirmInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #764
                If Not ColumnExists("taxID", "FirmInfo") Then
                    ' This adds taxID as text, so its value keeps any separators and leading zeros
                    ' exactly as they were entered.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE FirmInfo ADD COLUMN taxID Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'FirmInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' glAttorneyInfo is a supporting table for CaseInfo; it contains the list of attorneys
                ' working on each case.
                If Not TableExists("glAttorneyInfo") Then
                    ' glAttorneyInfo gets both case_id and client_id below, each checked on its
                    ' own.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.glattorneyinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'glAttorneyInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "glAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE glAttorneyInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'glAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("client_id", "glAttorneyInfo") Then
                    ' This is the client_id counterpart to the case_id added just above; it is
                    ' also Integer, and rows that existed before it hold NULL.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE glAttorneyInfo ADD COLUMN client_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'glAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' glPeople is a supporting table for CaseInfo; it contains the list of people
                ' involved in each case.
                If Not TableExists("glPeople") Then
                    ' glPeople has no later column additions in this routine.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.glpeople_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'glPeople' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' IJInfo is created from its script when missing, and it has no later column
                ' additions.
                If Not TableExists("IJInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.ijinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'IJInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' IndustryCodes is a library-level table; it contains the list of
                ' codes and descriptions for workers' compensation claims.
                If Not TableExists("IndustryCodes") Then
                    ' IndustryCodes and InjuryCodes are only created here. Nothing in this module
                    ' fills them, unlike States, which LoadStates seeds.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.industrycodes_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'IndustryCodes' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' InjuryCodes is a library-level table; it contains the list of
                ' codes and descriptions for workers' compensation claims.
                If Not TableExists("InjuryCodes") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.injurycodes_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'InjuryCodes' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' InsurerInfo contains information about the insurer on workers' comp cases.
                If Not TableExists("InsurerInfo") Then
                    ' InsurerInfo is created here, and its case_id column follows below.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.insurerinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'InsurerInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "InsurerInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE InsurerInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'InsurerInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' If this CREATE fails, its message spells the table as MTINfo, so a search of the
                ' logs for the error needs to allow for that spelling.
                If Not TableExists("MTInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.mtinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'MTINfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #820; implemented for Beta 9.3.8.47
                If Not ColumnExists("RQAemail", "MTInfo") Then
                    ' RQAemail is added to MTInfo as Text (255), with the name kept as it stands.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE MTInfo ADD COLUMN RQAemail Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'MTInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' opposingcounselinfo contains information about the opposing lawyers.
                If Not TableExists("OpposingCounselInfo") Then
                    ' OpposingCounselInfo gets both case_id and client_id below, checked
                    ' separately.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.opposingcounselinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'OpposingCounselInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X ; implemented for Beta 9.3.8.54
                If Not ColumnExists("case_id", "OpposingCounselInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE OpposingCounselInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'OpposingCounselInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' This is client_id for OpposingCounselInfo; it is guarded separately from the
                ' case_id above, so either one can be added alone.
                If Not ColumnExists("client_id", "OpposingCounselInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE OpposingCounselInfo ADD COLUMN client_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'OpposingCounselInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' PAttorneyInfo is the supporting table for CaseInfo; it contains the list of
                ' Plaintiff's attorneys for each case.
                If Not TableExists("PAttorneyInfo") Then
                    ' PAttorneyInfo and PIAttorneyInfo below each receive case_id and client_id
                    ' columns.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.pattorneyinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'PAttorneyInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "PAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PAttorneyInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("client_id", "PAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PAttorneyInfo ADD COLUMN client_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' PIAttorneyInfo is created from its script before its two Integer columns are
                ' checked.
                If Not TableExists("PIAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.piattorneyinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'PIAttorneyInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "PIAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PIAttorneyInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PIAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("client_id", "PIAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PIAttorneyInfo ADD COLUMN client_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PIAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' PIPeople is created from its script, and no later columns are added to it here.
                If Not TableExists("PIPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.pipeople_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'PIPeople' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' CheckDatabase runs CreateTables before FixProbateDecedentPTypes, which queries
                ' PPeople.pType, so this table exists by the time that query runs.
                If Not TableExists("PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.ppeople_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'PPeople' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If
                ' Add new columns as needed after the initial release
                If Not ColumnExists("PPosition", "PPeople") Then
                    ' Text (2) limits PPosition to two characters under Jet. SQLite does not
                    ' enforce declared lengths, so longer values are accepted there.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN PPosition Text (2)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("Alias1", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN Alias1 Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Alias1 and Alias2 are separate columns with separate checks.
                If Not ColumnExists("Alias2", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN Alias2 Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-9JOUV; implemented for Beta 9.3.87
                If Not ColumnExists("pSelected", "PPeople") Then
                    ' pSelected is a YesNo column, with NUMERIC affinity in a SQLite file.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN pSelected YesNo")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Probate Decedent info; added for Beta 9.2.8b
                If Not ColumnExists("DOWE", "PPeople") Then
                    ' DOWE is added as Text (255), with the name kept as it stands.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DOWE Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-84HTH; implemented for Beta 9.3.8.72
                If Not ColumnExists("DomAddress1", "PPeople") Then
                    ' The Dom* group below (two address lines, city, state, full state name,
                    ' county and zip) consists of independent Text (255) columns.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomAddress1 Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("DomAddress2", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomAddress2 Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("DomCity", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomCity Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("DomState", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomState Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("DomStateFull", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomStateFull Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("DomCounty", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomCounty Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not ColumnExists("DomZip", "PPeople") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN DomZip Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #562; implemented for Beta 9.3.8.47
                If Not ColumnExists("Email", "PPeople") Then
                    ' ColumnExists ignores case, so this Email check on PPeople and the earlier
                    ' ones on ClientInfo and AttorneyInfo are each limited to their own table.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE PPeople ADD COLUMN Email Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'PPeople' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' reAttorneyInfo is the supporting table for CaseInfo; it contains the list of attorneys
                ' that work on Real Estate cases.
                If Not TableExists("reAttorneyInfo") Then
                    ' reAttorneyInfo receives case_id and client_id below, each with its own
                    ' check.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.reattorneyinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'reAttorneyInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-8MVHS; implemented for Beta 9.3.8.82
                If Not ColumnExists("case_id", "reAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reAttorneyInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("client_id", "reAttorneyInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reAttorneyInfo ADD COLUMN client_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reAttorneyInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' reDeed is the supporting table for CaseInfo; it contains the list of Property deeds
                ' that are transfered in the Real Estate cases.
                If Not TableExists("reDeed") Then
                    ' reDeed is created from its script, and no later columns are added to it in
                    ' this routine.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.redeed_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'reDeed' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using

                End If

                ' reInfo contains information about properties involved in real estate cases.
                If Not TableExists("reInfo") Then
                    ' reInfo is followed by six Title* text columns, each added only if missing.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.reinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'reInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'added for Beta 9.3.6.3
                If Not ColumnExists("TitleNum", "reInfo") Then
                    ' The first of the six Title* columns is added here; each is text, so numbers
                    ' such as book and page are stored exactly as entered.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reInfo ADD COLUMN TitleNum Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'added for Beta 9.3.6.3
                If Not ColumnExists("TitleDistrict", "reInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reInfo ADD COLUMN TitleDistrict Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'added for Beta 9.3.6.3
                If Not ColumnExists("TitleCounty", "reInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reInfo ADD COLUMN TitleCounty Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'added for Beta 9.3.6.3
                If Not ColumnExists("TitleBook", "reInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reInfo ADD COLUMN TitleBook Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'added for Beta 9.3.6.3
                If Not ColumnExists("TitlePage", "reInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reInfo ADD COLUMN TitlePage Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                'added for Beta 9.3.8.39
                If Not ColumnExists("TitleDocNum", "reInfo") Then
                    ' This is the last reInfo addition. Because the Title* columns are added one
                    ' at a time, a file may have some and not others until this routine completes.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE reInfo ADD COLUMN TitleDocNum Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'reInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' reMoney is the supporting table for CaseInfo; it contains the list of expense for the
                ' a particular RE case.
                If Not TableExists("reMoney") Then
                    ' reMoney is created from its script when it is missing.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.remoney_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'reMoney' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' RePeople is the supporting table for CaseInfo; it contains the list of peoples
                ' who invove the real estate cases.
                If Not TableExists("rePeople") Then
                    ' rePeople is created from its script when it is missing.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.repeople_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'rePeople' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Moved ConsultationInfo saved data into a single table. 2/23/07
                If Not TableExists("SavedInfo") Then
                    ' SavedInfo is created from its script when it is missing.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.savedinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'SavedInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' States is a library-level table with state names and abbreviations.
                If Not TableExists("States") Then
                    ' LoadStates runs only in the branch that creates States, so an existing table
                    ' is never seeded again and its rows are not duplicated. Any failure in
                    ' LoadStates, including a missing States.txt, propagates out of CreateTables.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.states_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'States' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                    ' Now that we have a States table, we need to populate it.
                    LoadStates()
                End If
                ' TPIInfo and TPInfo each get a case_id column right after their CREATE.
                If Not TableExists("TPIInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.tpiinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'TPIInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("case_id", "TPIInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE TPIInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'TPIInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                If Not TableExists("TPInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.tpinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'TPInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("case_id", "TPInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE TPInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'TPInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' UserTemplates is a database-level table that maps official templates
                ' onto user templates.
                If Not TableExists("UserTemplates") Then
                    ' UserTemplates is the table GetOldUserTemplates reads, column by column.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.usertemplates_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'UserTemplates' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' VRInfo contains information on the case's vocational rehabilitation consultant.
                If Not TableExists("VRInfo") Then
                    ' VRInfo is created here, followed by its case_id column.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.vrinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'VRInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                'Added for Bug #1-7734X
                If Not ColumnExists("case_id", "VRInfo") Then
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE VRInfo ADD COLUMN case_id Integer")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'VRInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' CorporateInfo is the basic information table for Corporate cases.
                If Not TableExists("CorporateInfo") Then
                    ' CorporateInfo is created from its script; the Jurisdiction column follows.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.corporateinfo_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'CorporateInfo' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Jurisdiction; added for Beta 9.4.4
                If Not ColumnExists("Jurisdiction", "CorporateInfo") Then
                    ' Jurisdiction is the only column added to CorporateInfo after its creation.
                    Using command As Data.Common.DbCommand = NewCommand("ALTER TABLE CorporateInfo ADD COLUMN Jurisdiction Text (255)")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            Throw New DataException(My.Application.Info.ProductName & " was unable to add a column to the table 'CorporateInfo' in the database." & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & command.CommandText & _
                                                    "The error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' CorporateParties is the supporting table for Corporate cases; it contains
                ' the list of the parties involved in the corporate cases.
                If Not TableExists("CorporateParties") Then
                    ' CorporateParties has no later column additions in this routine.
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.corporateparties_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'CorporateParties' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' dbversion is a database-level table that stores the version number
                ' for the database. It helps us know when we need to alter tables
                ' during upgrades.
                If Not TableExists("dbversion") Then
                    Using command As Data.Common.DbCommand = NewCommand(My.Resources.dbversion_sql)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException(My.Application.Info.ProductName & " was unable to create the table 'dbversion' in the new database." & vbNewLine & _
                                                    "The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' This is reached only when every step above has succeeded; without it, disposing
                ' the scope aborts the ambient transaction.
                transaction.Complete()
            End Using
        End If
        ' Closes the connection but keeps it, so later dbConnect calls can reopen it.
        CloseDatabase()
    End Sub

    ''' <summary>
    ''' Seeds States from Resources\States.txt in the program folder, one INSERT per line. Each line
    ''' holds a name and an abbreviation separated by ;, for example Ohio;OH. Values go through
    ''' QuoteStringSQL, so a name containing an apostrophe is stored intact. CreateTables calls it
    ''' while its connection is open.
    ''' </summary>
    Private Sub LoadStates()
        Dim TheFileName As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Resources\States.txt")
        If My.Computer.FileSystem.FileExists(TheFileName) Then
            Dim TheFile As StreamReader = My.Computer.FileSystem.OpenTextFileReader(TheFileName)
            Dim LineParts As String()
            Try
            Using transaction As New TransactionScope
                Do While Not TheFile.EndOfStream
                    ' Every line needs at least one ;. A line without one, a blank line included,
                    ' makes LineParts(1) throw an IndexOutOfRangeException, which the Finally
                    ' below still follows by closing the file.
                    LineParts = TheFile.ReadLine.Split(";"c)
                    ' Only the first two fields are used; any text after a second ; is ignored.
                    Using command As Data.Common.DbCommand = NewCommand("INSERT INTO [States] (State, StateAbbreviation) VALUES (" & QuoteStringSQL(LineParts(0)) & "," & QuoteStringSQL(LineParts(1)) & ")")
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " encountered a problem when loading the state names and abbreviations" & vbNewLine & _
                                                    "into the database. The command " & My.Application.Info.ProductName & " tried to use was: " & vbNewLine & command.CommandText & vbNewLine & _
                                                    "The error was: " & vbNewLine & ex.Message, ex)
                        End Try
                    End Using
                Loop
                ' This inner scope joins the one in CreateTables, so the rows are finally kept
                ' only when CreateTables also reaches its Complete.
                transaction.Complete()
            End Using
            Finally
                ' The Finally closes the file whether the loop ends normally or throws.
                TheFile.Close()
            End Try
        Else
            ' A missing file is reported as a FileNotFoundException, and it passes up through
            ' CreateTables to its caller.
            Throw New FileNotFoundException(My.Application.Info.ProductName & " was unable to load the state name and abbreviation information" & vbNewLine & _
                                            "into the database - the file 'States.txt' was not found.")
        End If
    End Sub

    ''' <summary>
    ''' Called when the user opens a database. It runs CreateTables, which adds any missing tables
    ''' and columns, and then rewrites the misspelled PPeople party types. Finally it reads the
    ''' stored version and builds a Version from the MinimumDBVersion setting; that setting must
    ''' hold a parsable version string, or the Version constructor throws.
    ''' </summary>
    Public Sub CheckDatabase()
        ' When the database is opened by the user, this is called to check the structure
        ' of the database and make any updates needed.

        ' Create any new tables
        CreateTables()
        ' Check for PPeople Party Types that are misspelled; reference Bug #185
        FixProbateDecedentPTypes()
        ' Get Version
        Dim Version As Version = GetDatabaseVersion()
        ' Convert minimum version to a Version number.
        Dim Minimum As New Version(My.Settings.MinimumDBVersion)
        ' Compare our version with the minimum version from the program.
        If Version < Minimum Then
        End If
    End Sub

    ''' <summary>
    ''' Reports Closed when there is no connection object, so callers can test the state without
    ''' checking for Nothing first.
    ''' </summary>
    Public ReadOnly Property ConnectionState() As ConnectionState
        Get
            If Connection Is Nothing Then
                Return ConnectionState.Closed
            Else
                Return Connection.State
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when there is no connection; otherwise it returns the string exactly
    ''' as stored, including any value passed in by the caller.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            If Connection Is Nothing Then
                Return String.Empty
            Else
                Return Connection.ConnectionString
            End If
        End Get
    End Property

    ''' <summary>
    ''' True once a connection exists with a non-empty string, whether or not it is open. A failed
    ''' OpenDatabase either clears the string or drops the connection, and either one makes this
    ''' False.
    ''' </summary>
    Public ReadOnly Property DatabaseReady() As Boolean
        Get
            If Connection Is Nothing Then
                Return False
            End If
            If Connection.ConnectionString.Length = 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reads the Data Source value back out of the stored connection string using the provider's
    ''' builder, which removes any quoting. For a connection built by OpenDatabase(String) from a
    ''' path, this gives that path. MyDatabaseType must match the connection for the builder to
    ''' parse it correctly.
    ''' </summary>
    Public Function DatabaseFileName() As String
        If Connection Is Nothing Then
            Return String.Empty
        Else
            Dim ConnStringBuilder As System.Data.Common.DbConnectionStringBuilder
            Try
                ConnStringBuilder = Data.Common.DbProviderFactories.GetFactory(MyDatabaseType).CreateConnectionStringBuilder
            Catch ex As Exception
                My.Application.Log.WriteException(ex)
                Throw New DataException("Unable to create database factory for database type: " & MyDatabaseType, ex)
            End Try
            ConnStringBuilder.ConnectionString = Connection.ConnectionString
            Return ConnStringBuilder("Data Source").ToString
        End If
    End Function

    ''' <summary>
    ''' Scans every row of the provider's Columns schema, comparing COLUMN_NAME and the table name
    ''' while ignoring case. For example, ("Email", "ClientInfo") matches a row holding email and
    ''' clientinfo. Any exception, such as one caused by a missing or closed connection, gives
    ''' False.
    ''' </summary>
    Public Function ColumnExists(ByVal theColumnName As String, ByVal theTableName As String) As Boolean
        Dim ColCt As Integer
        Dim result As Boolean = False
        Try
            Dim schema As DataTable = Connection.GetSchema("Columns")
            For ColCt = 0 To schema.Rows.Count - 1
                ' Item(2) is the TABLE_NAME column
                If LCase(schema.Rows(ColCt).Item("COLUMN_NAME")) = LCase(theColumnName) AndAlso LCase(schema.Rows(ColCt).Item(2)) = LCase(theTableName) Then
                    ' The scan stops at the first match; a table may list many columns, and the
                    ' rest are not examined.
                    result = True
                    Exit For
                End If
            Next
        Catch
            Return False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same approach as ColumnExists, applied to the Tables schema; any error gives False, so
    ''' callers then treat the table as missing.
    ''' </summary>
    Public Function TableExists(ByVal theTableName As String) As Boolean
        Dim TblCt As Integer
        Dim result As Boolean = False
        Try
            Dim schema As DataTable = Connection.GetSchema("Tables")
            For TblCt = 0 To schema.Rows.Count - 1
                If LCase(schema.Rows(TblCt).Item("TABLE_NAME")) = LCase(theTableName) Then
                    result = True
                    Exit For
                End If
            Next
        Catch
            Return False
        End Try
        Return result
    End Function

    Public Function GetDatabaseVersion() As Version
        dbConnect()
        ' This is the default version, and it is also the value written into an empty table.
        Dim theVersion As New Version(1, 0, 0, 0)
        If ConnectionState = ConnectionState.Open Then
            Using transaction As New TransactionScope
                Using command As Data.Common.DbCommand = NewCommand("SELECT * FROM dbversion")
                    Try
                        Using reader As Data.Common.DbDataReader = command.ExecuteReader
                            If reader.HasRows Then
                                reader.Read()
                                theVersion = New Version(reader("dbversion_num"))
                            Else
                                ' dbversion table exists in file but is empty; add an entry for this version
                                Dim commandText As String = "INSERT INTO dbversion " & _
                                    "(dbversion_num) VALUES ('" & theVersion.ToString & "')"
                                ' The insert runs while the reader on the same connection is still
                                ' in its Using block.
                                Using command2 As Data.Common.DbCommand = NewCommand(commandText)
                                    Try
                                        command2.ExecuteNonQuery()
                                    Catch ex As Exception
                                        My.Application.Log.WriteEntry("Could not save database version number: " & commandText)
                                        My.Application.Log.WriteException(ex)
                                        Throw New DataException("Error saving database version: " & ex.Message, ex)
                                    End Try
                                End Using
                            End If
                            reader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteEntry("Could not read database version number, using default.")
                        My.Application.Log.WriteException(ex)
                        ' Use the default version
                        theVersion = New Version(1, 0, 0, 0)
                    End Try
                End Using
                ' This completes the scope that wraps both the read and the possible insert.
                transaction.Complete()
            End Using
        End If
        dbDisconnect()
        Return theVersion
    End Function
    Public Sub SetDatabaseVersion(ByVal newVersion As Version)
        ' Note: there is a minimum acceptable version for the database. To prevent the
        ' database version from moving 'backwards' because of a mistake, we ignore updates
        ' to something LOWER than the current version number.
        If newVersion >= GetDatabaseVersion() Then
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                ' The UPDATE has no WHERE clause, so every row in dbversion is set to the new
                ' value.
                Dim commandText As String = "UPDATE dbversion SET " & _
                    "dbversion_num='" & newVersion.ToString & "'"
                Using command As Data.Common.DbCommand = NewCommand(commandText)
                    Try
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        ' A failed update is logged and then thrown, so callers can tell that
                        ' the version was not saved.
                        My.Application.Log.WriteEntry("Could not save database version number: " & commandText)
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error saving database version: " & ex.Message, ex)
                    End Try
                End Using
            End If
            ' This dbDisconnect is paired with the dbConnect above; GetDatabaseVersion handled its
            ' own pair during the comparison.
            dbDisconnect()
        End If
    End Sub

    Public Sub dbConnect()
        ' Ensures that the database is open. Note that when using database access
        ' helper routines the database is automatically kept open; as soon as the
        ' routine is finished the database is re-closed. The database should also
        ' be closed after account info is first retrieved in the program - when
        ' the login display is shown.
        Try
            ' OpenDatabase() does nothing when the connection is already open, so nested dbConnect
            ' calls only raise the counter.
            OpenDatabase()
        Catch ex As Exception
            ' Error connecting to the database.
            CloseDatabase()
            Throw New DataException(My.Application.Info.ProductName & " could not access the database. There may be a connection error, a problem with your license, or the database file itself may have been moved or deleted.", ex)
        End Try
        ' The counter is raised only after a successful open; a failed open throws the
        ' DataException above and leaves the count unchanged.
        ConnectionCount += 1
    End Sub

    Public Sub dbDisconnect()
        ' This lowers the count raised by the matching dbConnect.
        ConnectionCount -= 1
        ' we don't want to call the database CLOSE procedure more than once
        ' because it won't work; this is an issue with more than one report
        ' library running at a time in the case window.
        If ConnectionCount <= 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Reads every UserTemplates row into a UserTemplate and copies only the columns that are not
    ''' null, so a NULL leaves that property at its default value. The list is empty when the table
    ''' has no rows or the connection is not open after dbConnect.
    ''' </summary>
    Public Function GetOldUserTemplates() As ArrayList
        Dim templates As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            'Historic: Should no longer need this with Database Version # 1.1.1
            Using command As Data.Common.DbCommand = NewCommand("SELECT * FROM [UserTemplates]")
                Try
                    Using reader As Data.Common.DbDataReader = command.ExecuteReader
                        If reader.HasRows Then
                            Dim InfoRecord As UserTemplate
                            While reader.Read
                                InfoRecord = New UserTemplate
                                With InfoRecord
                                    ' Each column is tested for DBNull separately, so a row with
                                    ' some empty fields still produces a record that has the other
                                    ' fields filled.
                                    If Not IsDBNull(reader("id")) Then .id = reader("id")
                                    If Not IsDBNull(reader("state")) Then .state = reader("state")
                                    If Not IsDBNull(reader("aop")) Then .aop = reader("aop")
                                    If Not IsDBNull(reader("formType")) Then .formType = reader("formType")
                                    If Not IsDBNull(reader("documentFileName")) Then .documentFileName = reader("documentFileName")
                                    If Not IsDBNull(reader("fileType")) Then .fileType = reader("fileType")
                                    If Not IsDBNull(reader("pc")) Then .pc = reader("pc")
                                    If Not IsDBNull(reader("message")) Then .message = reader("message")
                                    If Not IsDBNull(reader("showMessage")) Then .showMessage = reader("showMessage")
                                End With
                                templates.Add(InfoRecord)
                            End While
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    ' Read failures are logged and thrown again as a DataException, and the partly
                    ' filled list is not returned.
                    Throw New DataException("Error getting old user templates data from database:" & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return templates
    End Function
    ''' <summary>
    ''' Returns every StateAbbreviation value in the order the provider returns the rows; the query
    ''' has no ORDER BY.
    ''' </summary>
    Public Function GetStateAbbreviations() As ArrayList
        ' Get a list of all of our state abbreviations.
        Dim stateabbreviations As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using command As Data.Common.DbCommand = NewCommand("SELECT * FROM [States]")
                Try
                    Using reader As Data.Common.DbDataReader = command.ExecuteReader
                        If reader.HasRows Then
                            While reader.Read
                                stateabbreviations.Add(reader("StateAbbreviation"))
                            End While
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error getting list of state abbreviations from the database: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return stateabbreviations
    End Function

    ''' <summary>
    ''' Looks up one abbreviation. For example, GetFullStateName("OH") sends WHERE
    ''' StateAbbreviation='OH' and returns the State value of the first matching row. No match, a
    ''' NULL State value or a closed connection gives an empty string.
    ''' </summary>
    Public Function GetFullStateName(ByVal theAbbreviation As String) As String
        ' Get the full state name for the given abbreviation.
        Dim thestate As String = String.Empty
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using command As Data.Common.DbCommand = NewCommand("SELECT * FROM [States] WHERE StateAbbreviation=" & QuoteStringSQL(theAbbreviation))
                Try
                    Using reader As Data.Common.DbDataReader = command.ExecuteReader
                        If reader.HasRows Then
                            reader.Read()
                            If Not IsDBNull(reader("State")) Then
                                thestate = reader("State")
                            End If
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error getting full state name from the database: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return thestate
    End Function

    ''' <summary>
    ''' Decides whether two people are the same person. Two non-empty SSNs that are equal match.
    ''' When either SSN is empty, the names decide instead. For example, ("111-22-3333",
    ''' "111-22-3333") is True; ("", "111-22-3333", "Ann Lee", "Ann Lee") is True; ("111-22-3333",
    ''' "222-33-4444", "Ann Lee", "Ann Lee") is False, because names are ignored when both SSNs are
    ''' present. The test is symmetric, so the order of the arguments does not change the result.
    ''' </summary>
    Private Function IsMatch(ByVal ssn1 As String, ByVal ssn2 As String, Optional ByVal name1 As String = "", Optional ByVal name2 As String = "") As Boolean
        ' And evaluates every operand, so both SSNs must be non-Nothing. Because of the length
        ' checks, two empty SSNs never match on this line.
        If ssn1 = ssn2 And ssn1.Length > 0 And ssn2.Length > 0 Then
            Return True
        ElseIf (ssn1.Length = 0 Or ssn2.Length = 0) And name1 = name2 Then
            ' Deal with cases where SSN isn't entered in one database.
            Return True
        End If
        ' Note that when one SSN is empty and both names are empty, the branch above returns True.
        Return False
    End Function

    ''' <summary>
    ''' Searches the people of every case type for matches to the given SSN or name and returns
    ''' display strings of the form "case name (person name)". People whose case reference equals
    ''' currentCaseID are skipped. Both arguments must be non-Nothing, because their Length is read.
    ''' Consultations are listed with a *Consultation List prefix instead of a case name.
    ''' </summary>
    Public Function CheckForConflictsOfInterest(ByVal theSSN As String, ByVal theName As String, ByVal currentCaseID As Integer) As ArrayList
        Dim coiList As New ArrayList
        Dim ID As Integer
        ' We don't do anything if the SSN or Name fields are blank.

        If ((theSSN.Length = 0 Or theSSN = "___-__-____") And theName.Length = 0) Then
            ' An unfilled SSN mask counts as blank here, so a masked SSN with an empty name
            ' returns an empty list instead of matching on the empty name.
            Return coiList
        End If
        ' Fix for Bug #369; check for SSN field having no entries.
        If theSSN = "___-__-____" Then theSSN = ""
        ' Look through all parties in the database and add each match.
        Dim ThisCase As TLCase
        ' Only people whose case reference parses as an integer are considered. A match adds the
        ' name of the case that person belongs to, looked up through TLCase.GetCase.
        For Each pY As RealEstate.Common.Person In RealEstate.Common.Person.GetPeople
            ' If this person matches the search, check which case # it attaches to.
            If Integer.TryParse(pY.cReference, ID) = True Then
                If ID <> currentCaseID Then ' Don't do this for the current case
                    If IsMatch(pY.ssn, theSSN, pY.fml, theName) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(pY.cReference) Then ThisCase = TLCase.GetCase(pY.cReference)
                        coiList.Add(ThisCase.caseName & " (" & pY.fml & ")")
                    End If
                End If
            End If
        Next
        For Each person As Criminal.MA.Person In Criminal.MA.Person.GetPeople
            ' Id here is the same variable as ID declared above, because VB names are not
            ' case-sensitive; each loop overwrites it.
            If Integer.TryParse(person.cRef, Id) = True Then
                If Id <> currentCaseID Then
                    If IsMatch(theSSN, person.ssn, theName, person.nameFML) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.cRef) Then ThisCase = TLCase.GetCase(person.cRef)
                        coiList.Add(ThisCase.caseName & " (" & person.nameFML & ")")
                    End If
                End If
            End If
        Next
        For Each person As PersonalInjury.MA.Person In PersonalInjury.MA.Person.GetPeople
            If Integer.TryParse(person.cReference, Id) = True Then
                If Id <> currentCaseID Then
                    If IsMatch(theSSN, person.ssn, theName, person.fml) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.cReference) Then ThisCase = TLCase.GetCase(person.cReference)
                        coiList.Add(ThisCase.caseName & " (" & person.fml & ")")
                    End If
                End If
            End If
        Next
        For Each person As GenLit.MA.Person In GenLit.MA.Person.GetPeople
            If Integer.TryParse(person.cReference, Id) = True Then
                If Id <> currentCaseID Then
                    If IsMatch(theSSN, person.ssn, theName, person.fml) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.cReference) Then ThisCase = TLCase.GetCase(person.cReference)
                        coiList.Add(ThisCase.caseName & " (" & person.fml & ")")
                    End If
                End If
            End If
        Next
        'Do the same with Probate Decedent Info
        For Each person As Probate.Common.Person In Probate.Common.Person.GetPeople
            ' For probate persons, IsMatch is given two empty SSNs, so a match depends on the
            ' names alone.
            Dim DecedentID As Integer
            If Integer.TryParse(person.cReference, DecedentID) = True Then
                If DecedentID <> currentCaseID Then
                    If IsMatch(String.Empty, String.Empty, theName, person.fml) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.cReference) Then ThisCase = TLCase.GetCase(person.cReference)
                        coiList.Add(ThisCase.caseName & " (" & person.fml & ")")
                    End If
                End If
            End If
        Next

        ' Add check for Worker's Comp Employees and Employers Implemented for Bug #167
        Dim casePeople As TLCase = TLCase.GetCase(currentCaseID)
        ' The Workers' Comp loops compare against the current case's own references instead of a
        ' case id parsed from each person. Each match is labelled with the current case's name,
        ' casePeople.caseName.
        For Each person As WorkersComp.MA.Employee In WorkersComp.MA.Employee.GetAllPeople
            ' Every Workers' Comp loop, the Employer, Insurer and ThirdParty ones included, adds
            ' entries only when the current case has a non-empty eReference.
            If Not String.IsNullOrEmpty(casePeople.eReference) Then
                If casePeople.eReference <> person.id Then
                    If IsMatch(theSSN, person.ssn, theName, person.nameFML) Then
                        ' We have a match
                        coiList.Add(casePeople.caseName & " (" & person.nameFML & ")")
                    End If
                End If
            End If
        Next
        For Each person As WorkersComp.MA.Employer In WorkersComp.MA.Employer.GetAllPeople
            If Not String.IsNullOrEmpty(casePeople.eReference) Then
                If casePeople.rReference <> person.id Then
                    ' For employers, the SSN searched for is compared with the employer's taxID.
                    If IsMatch(theSSN, person.taxID, theName, person.name) Then
                        ' We have a match
                        coiList.Add(casePeople.caseName & " (" & person.name & ")")
                    End If
                End If
            End If
        Next
        ' ThirdParty people are matched on name only, skipping the one whose id equals the case's
        ' tReference.
        For Each person As WorkersComp.MA.ThirdParty In WorkersComp.MA.ThirdParty.GetAllPeople
            If Not String.IsNullOrEmpty(casePeople.eReference) Then
                If casePeople.tReference <> person.id Then
                    If IsMatch(String.Empty, String.Empty, theName, person.name) Then
                        ' We have a match
                        coiList.Add(casePeople.caseName & " (" & person.name & ")")
                    End If
                End If
            End If
        Next
        For Each person As WorkersComp.MA.Insurer In WorkersComp.MA.Insurer.GetAllInsurers
            If Not String.IsNullOrEmpty(casePeople.eReference) Then
                ' Insurers are skipped when their id equals the case's cReference, and are
                ' otherwise compared by taxID and name.
                If casePeople.cReference <> person.id Then
                    If IsMatch(theSSN, person.taxID, theName, person.name) Then
                        ' We have a match
                        coiList.Add(casePeople.caseName & " (" & person.name & ")")
                    End If
                End If
            End If
        Next
        ' This is a second pass over the ThirdParty list. This time it skips the one whose id
        ' equals iReference, so a third party whose id matches neither reference appears once from
        ' each pass.
        For Each person As WorkersComp.MA.ThirdParty In WorkersComp.MA.ThirdParty.GetAllPeople
            If Not String.IsNullOrEmpty(casePeople.eReference) Then
                If casePeople.iReference <> person.id Then
                    If IsMatch(String.Empty, String.Empty, theName, person.name) Then
                        ' We have a match
                        coiList.Add(casePeople.caseName & " (" & person.name & ")")
                    End If
                End If
            End If
        Next
        ' Add check for Divorce Cases and implement for Bug #170, # 210
        For Each person As Divorce.Common.Party In Divorce.Common.Party.GetParties
            ' Divorce parties and children below are matched by SSN and full name and filtered by
            ' caseReference, in the same way as the case types above.
            If Integer.TryParse(person.caseReference, Id) = True Then
                If Id <> currentCaseID Then
                    If IsMatch(theSSN, person.ssn, theName, person.fullName) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.caseReference) Then ThisCase = TLCase.GetCase(person.caseReference)
                        coiList.Add(ThisCase.caseName & " (" & person.fullName & ")")
                    End If
                End If
            End If
        Next
        For Each person As Divorce.Common.Child In Divorce.Common.Child.GetChildren
            If Integer.TryParse(person.caseReference, Id) = True Then
                If Id <> currentCaseID Then
                    If IsMatch(theSSN, person.ssn, theName, person.fullName) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.caseReference) Then ThisCase = TLCase.GetCase(person.caseReference)
                        coiList.Add(ThisCase.caseName & " (" & person.fullName & ")")
                    End If
                End If
            End If
        Next
        For Each person As Corporate.MA.Party In Corporate.MA.Party.GetParties
            If Integer.TryParse(person.cRef, Id) = True Then
                If Id <> currentCaseID Then
                    ' Corporate parties are matched on name only.
                    If IsMatch(String.Empty, String.Empty, theName, person.fullName) Then
                        ' We have a match
                        ThisCase = New TLCase
                        If IsNumeric(person.cRef) Then ThisCase = TLCase.GetCase(person.cRef)
                        coiList.Add(ThisCase.caseName & " (" & person.fullName & ")")
                    End If
                End If
            End If
        Next

        ' Added Consultation for Bug #588
        For Each person As ConsultationData In ConsultationData.GetConsultations
            ' Consultations are not tied to a case, so there is no case-id filter; every matching
            ' consultation is listed.
            If IsMatch(theSSN, person.ssn, theName, person.name) Then
                ' We have a match
                coiList.Add("*Consultation List (" & person.name & ")")
            End If
        Next
        ' The list keeps the order of the loops above, and the same person can appear more than
        ' once if they match in several places.
        Return coiList
    End Function

    ''' <summary>
    ''' Gathers the people of every case type, plus consultations, into one list of
    ''' TLCommon.CommonParty, in the order of the loops below. Duplicates are skipped with
    ''' ArrayList.Contains, which calls Equals on the converted objects, so CommonParty's Equals
    ''' decides what counts as a duplicate. ConvertTo is called twice for each person that is added.
    ''' </summary>
    Public Function GetAllParties() As ArrayList
        Dim thelist As New ArrayList
        ' This'll cover Criminal Cases.
        For Each person As Criminal.MA.Person In Criminal.MA.Person.GetPeople
            ' The object that is tested and the object that is added come from two separate
            ' ConvertTo calls, so the comparison relies on Equals, not on object identity.
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover Divorce cases.
        For Each person As Divorce.Common.Child In Divorce.Common.Child.GetChildren
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        For Each person As Divorce.Common.Party In Divorce.Common.Party.GetParties
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover General Litigation cases.
        For Each person As GenLit.MA.Person In GenLit.MA.Person.GetPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover Personal Injury cases.
        For Each person As PersonalInjury.MA.Person In PersonalInjury.MA.Person.GetPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover Probate cases.
        For Each person As Probate.Common.Person In Probate.Common.Person.GetPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover Real Estate cases.
        For Each person As RealEstate.Common.Person In RealEstate.Common.Person.GetPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover Worker's Comp cases.
        For Each person As WorkersComp.MA.Employee In WorkersComp.MA.Employee.GetAllPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        For Each person As WorkersComp.MA.Employer In WorkersComp.MA.Employer.GetAllPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        For Each person As WorkersComp.MA.Insurer In WorkersComp.MA.Insurer.GetAllInsurers
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        For Each person As WorkersComp.MA.ThirdParty In WorkersComp.MA.ThirdParty.GetAllPeople
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        For Each person As WorkersComp.MA.ThirdPartyInsurer In WorkersComp.MA.ThirdPartyInsurer.GetAllInsurers
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        For Each person As WorkersComp.MA.VocationalRehabilitation In WorkersComp.MA.VocationalRehabilitation.GetAllVRInfo
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' Add ConsultationData list/case support.
        For Each person As ConsultationData In ConsultationData.GetConsultations
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        ' This'll cover Corporate cases.
        For Each person As Corporate.MA.Party In Corporate.MA.Party.GetParties
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonParty))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonParty)))
            End If
        Next
        Return thelist
    End Function

    ''' <summary>
    ''' Gathers attorneys from every case type into TLCommon.CommonAttorney objects. Attorneys from
    ''' the case types that have attorney records are converted and skipped when Contains finds one
    ''' already in the list. Workers' Comp attorneys are built field by field from the a* fields of
    ''' each employee, employer, insurer, third party and third-party insurer, and are added without
    ''' a duplicate check.
    ''' </summary>
    Public Function GetAllAttorneys() As ArrayList
        Dim thelist As New ArrayList
        ' This'll cover Criminal Cases.
        For Each person As Criminal.MA.Attorney In Criminal.MA.Attorney.GetAttorneys
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonAttorney))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonAttorney)))
            End If
        Next
        ' This'll cover Divorce cases.
        For Each person As Divorce.Common.OpposingCounsel In Divorce.Common.OpposingCounsel.GetOpposingCounsel
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonAttorney))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonAttorney)))
            End If
        Next
        ' This'll cover General Litigation cases.
        For Each person As GenLit.MA.Attorney In GenLit.MA.Attorney.GetAttorneys
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonAttorney))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonAttorney)))
            End If
        Next
        ' This'll cover Personal Injury cases.
        For Each person As PersonalInjury.MA.Attorney In PersonalInjury.MA.Attorney.GetAttorneys
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonAttorney))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonAttorney)))
            End If
        Next
        ' This'll cover Probate cases.
        For Each person As Probate.Common.Attorney In Probate.Common.Attorney.GetAttorneys
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonAttorney))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonAttorney)))
            End If
        Next
        ' This'll cover Real Estate cases.
        For Each person As RealEstate.Common.Attorney In RealEstate.Common.Attorney.GetAttorneys
            If Not thelist.Contains(person.ConvertTo(GetType(TLCommon.CommonAttorney))) Then
                thelist.Add(person.ConvertTo(GetType(TLCommon.CommonAttorney)))
            End If
        Next
        ' This'll cover Worker's Comp cases.
        For Each person As WorkersComp.MA.Employee In WorkersComp.MA.Employee.GetAllPeople
            ' Only records with a non-empty attorney name produce an entry; aFullName must be
            ' non-Nothing for this test.
            If person.aFullName.Length > 0 Then
                Dim anattorney As New TLCommon.CommonAttorney
                anattorney.case_id = person.case_id
                ' CType converts the record's id to the Integer client_id; an id that cannot be
                ' converted throws here.
                anattorney.client_id = CType(person.id, Integer)
                anattorney.nameFML = person.aFullName
                anattorney.firmName = person.aFirm
                anattorney.address1 = person.aAddress1
                anattorney.address2 = person.aAddress2
                anattorney.city = person.aCity
                anattorney.state = person.aState
                anattorney.stateFull = person.aStateFull
                anattorney.zip = person.aZip
                anattorney.phone = person.aPhone
                anattorney.fax = person.aFax
                anattorney.bbo = person.aBBONum
                ' SourceObject keeps the Workers' Comp record the entry was built from, so callers
                ' can return to it.
                anattorney.SourceObject = person
                thelist.Add(anattorney)
            End If
        Next
        For Each person As WorkersComp.MA.Employer In WorkersComp.MA.Employer.GetAllPeople
            If person.aFullName.Length > 0 Then
                Dim anattorney As New TLCommon.CommonAttorney
                anattorney.case_id = person.case_id
                anattorney.client_id = CType(person.id, Integer)
                anattorney.nameFML = person.aFullName
                anattorney.firmName = person.aFirm
                anattorney.address1 = person.aAddress1
                anattorney.address2 = person.aAddress2
                anattorney.city = person.aCity
                anattorney.state = person.aState
                anattorney.stateFull = person.aStateFull
                anattorney.zip = person.aZip
                anattorney.phone = person.aPhone
                anattorney.fax = person.aFax
                anattorney.bbo = person.aBBONum
                anattorney.SourceObject = person
                thelist.Add(anattorney)
            End If
        Next
        For Each person As WorkersComp.MA.Insurer In WorkersComp.MA.Insurer.GetAllInsurers
            If person.aFullName.Length > 0 Then
                Dim anattorney As New TLCommon.CommonAttorney
                anattorney.case_id = person.case_id
                anattorney.client_id = CType(person.id, Integer)
                anattorney.nameFML = person.aFullName
                anattorney.firmName = person.aFirm
                anattorney.address1 = person.aAddress1
                anattorney.address2 = person.aAddress2
                anattorney.city = person.aCity
                anattorney.state = person.aState
                anattorney.stateFull = person.aStateFull
                anattorney.zip = person.aZip
                anattorney.phone = person.aPhone
                anattorney.fax = person.aFax
                anattorney.bbo = person.aBBONum
                anattorney.SourceObject = person
                thelist.Add(anattorney)
            End If
        Next
        For Each person As WorkersComp.MA.ThirdParty In WorkersComp.MA.ThirdParty.GetAllPeople
            If person.aFullName.Length > 0 Then
                Dim anattorney As New TLCommon.CommonAttorney
                anattorney.case_id = person.case_id
                anattorney.client_id = CType(person.id, Integer)
                anattorney.nameFML = person.aFullName
                anattorney.firmName = person.aFirm
                anattorney.address1 = person.aAddress1
                anattorney.address2 = person.aAddress2
                anattorney.city = person.aCity
                anattorney.state = person.aState
                anattorney.stateFull = person.aStateFull
                anattorney.zip = person.aZip
                anattorney.phone = person.aPhone
                anattorney.fax = person.aFax
                anattorney.bbo = person.aBBONum
                anattorney.SourceObject = person
                thelist.Add(anattorney)
            End If
        Next
        For Each person As WorkersComp.MA.ThirdPartyInsurer In WorkersComp.MA.ThirdPartyInsurer.GetAllInsurers
            If person.aFullName.Length > 0 Then
                Dim anattorney As New TLCommon.CommonAttorney
                anattorney.case_id = person.case_id
                anattorney.client_id = CType(person.id, Integer)
                anattorney.nameFML = person.aFullName
                anattorney.firmName = person.aFirm
                anattorney.address1 = person.aAddress1
                anattorney.address2 = person.aAddress2
                anattorney.city = person.aCity
                anattorney.state = person.aState
                anattorney.stateFull = person.aStateFull
                anattorney.zip = person.aZip
                anattorney.phone = person.aPhone
                anattorney.fax = person.aFax
                anattorney.bbo = person.aBBONum
                anattorney.SourceObject = person
                thelist.Add(anattorney)
            End If
        Next
        Return thelist
    End Function

    ''' <summary>
    ''' Rewrites PPeople party types stored as Decedent's Heir to Decedent Heir. A COUNT query runs
    ''' first, and the UPDATE is issued only when that count is above zero. CheckDatabase calls it
    ''' on every open, right after CreateTables.
    ''' </summary>
    Public Sub FixProbateDecedentPTypes()
        ' In one version of Tracker, Decedents were being added with "Decedent's Heir"
        ' as the party type instead of "Decedent Heir" - this is a problem since the underlying
        ' party types are hard coded. This code searches the db for party types that are
        ' incorrect and fixes them to "Decedent Heir". We run this only for party types that
        ' we know are incorrect.
        Dim HoldsIncorrectPTypes As Boolean = False
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            ' QuoteStringSQL turns Decedent's Heir into 'Decedent''s Heir', so the apostrophe
            ' stays inside the SQL string literal.
            Using command As Data.Common.DbCommand = NewCommand("SELECT count(*) as incorrect_count FROM [PPeople] WHERE pType=" & QuoteStringSQL("Decedent's Heir"))
                Try
                    Using reader As Data.Common.DbDataReader = command.ExecuteReader
                        If reader.HasRows Then
                            reader.Read()
                            ' incorrect_count is the alias given in the SELECT; any count above
                            ' zero sets the flag.
                            If reader("incorrect_count") > 0 Then
                                HoldsIncorrectPTypes = True
                            End If
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message)
                    Throw New DataException("Error checking for incorrect Probate Party Types: " & ex.Message, ex)
                End Try
            End Using
            If HoldsIncorrectPTypes = True Then
                ' The UPDATE uses the same quoted value in its WHERE clause, so only rows carrying
                ' the misspelled type are changed.
                Using command As Data.Common.DbCommand = NewCommand("UPDATE [PPeople] " & _
                                                    "SET pType=" & QuoteStringSQL("Decedent Heir") & " " & _
                                                    "WHERE pType=" & QuoteStringSQL("Decedent's Heir"))
                    Try
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteEntry(ex.Message)
                        Throw New DataException("Error fixing incorrect Probate Party Types: " & ex.Message, ex)
                    End Try
                End Using
            End If
        End If
        ' This dbDisconnect is paired with the dbConnect at the top of this routine.
        dbDisconnect()
    End Sub

End Module
