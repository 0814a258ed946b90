' Stores UserTemplate records in the UserTemplates table through UserTemplatesDB and reads them
' back. Save checks by id whether a row exists, then runs either the update or the insert query;
' SaveAsNew always inserts. Both inserting paths then read the database-assigned key back into id.
' GetDocuments and GetDocument build SELECT statements and turn each row into an object through
' LoadData, while ResetMessages changes rows in bulk. Every method first calls dbConnect, and
' failures are logged and rethrown as a DataException that wraps the original exception.
Option Explicit On
Imports System.Data.Common
Imports System.Transactions
Imports System.Text.RegularExpressions
Imports System.Reflection

Partial Public Class UserTemplate
    Inherits Document

#Region "User Template Variables"
#Region "User Template Properties"

#End Region
#End Region




#Region "User Template Functions"
    ''' <summary>
    ''' Tests if two objects are the same by testing their primary keys
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(obj As Object) As Boolean
        'Return True if same type and primary keys
        'This might have weird results in objects similar in type (i.e. one derived from another)

        'return false if nothing or if not same type
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            ' The type test is exact, so an instance of a type derived from UserTemplate never
            ' equals a plain UserTemplate, even when every field matches.
            Return False
        End If

        'return false if hash codes don't match
        If Not Me.GetHashCode().Equals(obj.GetHashCode()) Then
            ' GetHashCode mixes id, state, aop and documentFileName, so a difference in any of
            ' those ends the test here before reflection runs.
            Return False
        End If


        'return true if anything still unchecked matches
        Dim t As Type = Me.[GetType]()
        Dim s As Type = obj.GetType()
        ' DeclaredOnly limits the comparison to public instance properties declared on
        ' UserTemplate itself. Members inherited from Document take part only through the hash
        ' check above.
        Dim tProps As PropertyInfo() = t.GetProperties(BindingFlags.DeclaredOnly Or BindingFlags.Public Or BindingFlags.Instance)
        Dim objProp As PropertyInfo
        Dim objVal As Object, localVal As Object
        ' Starts False, so if UserTemplate declares no public instance properties the loop never
        ' runs and Equals returns False even when the hashes match.
        Dim allEqual As Boolean = False
        For Each prop As PropertyInfo In tProps
            ' The exact type test above means s is the same type as t, so the lookup by name finds
            ' the same property on obj.
            objProp = s.GetProperty(prop.Name)
            objVal = prop.GetValue(Me, Nothing)
            localVal = objProp.GetValue(obj, Nothing)
            ' Two Nothing values count as equal, and exactly one Nothing counts as a difference.
            If objVal IsNot Nothing And localVal IsNot Nothing Then
                ' Uses the value's own Equals, so strings compare by content and boxed numbers or
                ' booleans compare by value.
                allEqual = objVal.Equals(localVal)
            ElseIf objVal Is Nothing And localVal Is Nothing Then
                allEqual = True
            Else
                allEqual = False
            End If
            ' Leaves the loop on the first mismatch, so allEqual stays False and is returned as
            ' is.
            If Not allEqual Then Exit For
        Next

        Return allEqual

    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Xor does not depend on order. For example, swapping the values of state and aop between
        ' two objects leaves the hash unchanged, which is why Equals still compares properties
        ' after the hashes match.
        Return Me.id.GetHashCode() Xor Me.state.GetHashCode() Xor Me.aop.GetHashCode() Xor Me.documentFileName.GetHashCode()
    End Function
    Public Overrides Function ToString() As String
        Return documentFileName
    End Function

    Public Overrides Sub Save()
        ' When the connection does not open, Save returns without writing anything and without
        ' raising an error.
        UserTemplatesDB.dbConnect()
        If UserTemplatesDB.ConnectionState = ConnectionState.Open Then
            ' If an exception leaves this block before Complete is called, disposing the scope
            ' rolls back any work enlisted in it.
            Using AppTrans As New TransactionScope
                Dim doesEntryExist As Boolean
                ' Only the presence of a row with this id decides between update and insert. An
                ' object whose id matches no row is inserted.
                Using checkCommand As DbCommand = UserTemplatesDB.NewCommand("SELECT id FROM [UserTemplates] WHERE id=" & Me.id)
                    Try
                        Using checkReader As DbDataReader = checkCommand.ExecuteReader()
                            doesEntryExist = checkReader.HasRows
                            checkReader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        ' The original exception is kept as the InnerException, so callers can
                        ' reach the underlying provider error.
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using

                If doesEntryExist = True Then
                    Using theCommand As DbCommand = UserTemplatesDB.NewCommand(MakeUpdateQuery())
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch reason As Exception
                            My.Application.Log.WriteException(reason)
                            ' The message carries the full SQL text built by MakeUpdateQuery, so
                            ' the log and the caller see exactly which statement failed.
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & Chr(13) & Chr(10) & theCommand.CommandText & Chr(13) & Chr(10) & "and the error was: " & reason.Message, reason)
                        End Try
                    End Using
                Else
                    Using theCommand As DbCommand = UserTemplatesDB.NewCommand(MakeInsertQuery())
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch reason As Exception
                            My.Application.Log.WriteException(reason)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & Chr(13) & Chr(10) & theCommand.CommandText & Chr(13) & Chr(10) & "and the error was: " & reason.Message, reason)
                        End Try
                    End Using

                    ' The insert leaves out id, so the database assigns it. Reading the key back
                    ' here means a later Save on this object finds the row and takes the update
                    ' path.
                    Using getNewID As DbCommand = UserTemplatesDB.NewCommand(UserTemplatesDB.GetLastRowIDQueryText())
                        Try
                            ' ExecuteScalar returns Object, which is converted implicitly to the
                            ' type of id.
                            Me.id = getNewID.ExecuteScalar()
                        Catch ex As Exception
                            My.Application.Log.WriteEntry(ex.Message)
                            Throw New DataException("Error reading ID of newly saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Reached only after every command has succeeded, so the existence check and the
                ' write commit together.
                AppTrans.Complete()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Inserts a copy even when a row with this id already exists. Afterwards id holds the new key,
    ''' so this object refers to the copy from then on.
    ''' </summary>
    Public Overrides Sub SaveAsNew()
        UserTemplatesDB.dbConnect()
        If UserTemplatesDB.ConnectionState = ConnectionState.Open Then
            Using AppTrans As New TransactionScope
                Using theCommand As DbCommand = UserTemplatesDB.NewCommand(MakeInsertQuery())
                    Try
                        theCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & Chr(13) & Chr(10) & theCommand.CommandText & Chr(13) & Chr(10) & "and the error was: " & ex.Message, ex)
                    End Try
                End Using

                Using getNewID As DbCommand = UserTemplatesDB.NewCommand(UserTemplatesDB.GetLastRowIDQueryText)
                    Try
                        Me.id = getNewID.ExecuteScalar()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using
                AppTrans.Complete()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Removes the row with a matching id. If no row matches, the command affects nothing and no
    ''' error is raised.
    ''' </summary>
    Public Overrides Sub Delete()
        UserTemplatesDB.dbConnect()
        Using AppTrans As New TransactionScope
            Using theCommand As DbCommand = UserTemplatesDB.NewCommand("DELETE FROM [UserTemplates] WHERE id=" & Me.id)
                Try
                    theCommand.ExecuteNonQuery()
                Catch reason As Exception
                    My.Application.Log.WriteException(reason)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & Chr(13) & Chr(10) & theCommand.CommandText & Chr(13) & Chr(10) & "and the error was: " & reason.Message, reason)
                End Try
            End Using
            AppTrans.Complete()
        End Using
    End Sub

    'The Make* functions should be kept in sync so that fields appear in the same order, to make things easier.
    Private Function MakeInsertQuery() As String
        ' Lists the columns in the same order as MakeUpdateQuery. Convert.ToInt32 writes the
        ' booleans pc and showMessage as integers: True becomes 1 and False becomes 0.
        Return "INSERT INTO [UserTemplates] (state, aop, formType, documentFileName, fileType, pc, message, showMessage) VALUES (" _
        & UserTemplatesDB.QuoteStringSQL(state) & ", " _
        & UserTemplatesDB.QuoteStringSQL(aop) & ", " _
        & UserTemplatesDB.QuoteStringSQL(formType) & ", " _
        & UserTemplatesDB.QuoteStringSQL(documentFileName) & ", " _
        & UserTemplatesDB.QuoteStringSQL(fileType) & ", " _
        & Convert.ToInt32(pc) & ", " _
        & UserTemplatesDB.QuoteStringSQL(message) & ", " _
        & Convert.ToInt32(showMessage) & ")"
    End Function
    ''' <summary>
    ''' Sets the same columns as MakeInsertQuery and limits the change to the row whose id equals
    ''' this object's id.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [UserTemplates] SET state=" _
        & UserTemplatesDB.QuoteStringSQL(state) & ", aop=" _
        & UserTemplatesDB.QuoteStringSQL(aop) & ", formType=" _
        & UserTemplatesDB.QuoteStringSQL(formType) & ", documentFileName=" _
        & UserTemplatesDB.QuoteStringSQL(documentFileName) & ", fileType=" _
        & UserTemplatesDB.QuoteStringSQL(fileType) & ", pc=" _
        & Convert.ToInt32(pc) & ", message=" _
        & UserTemplatesDB.QuoteStringSQL(message) & ", showMessage=" _
        & Convert.ToInt32(showMessage) & " WHERE id=" _
        & Me.id
    End Function

#End Region

#Region "User Template Class Methods"
    ''' <summary>
    ''' The caller must already have moved the reader onto a row with Read. A column holding DBNull
    ''' leaves its property at the default value of a freshly constructed UserTemplate.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As UserTemplate
        Dim theUserTemplate As New UserTemplate
        With theUserTemplate
            If IsDBNull(theData("id")) = False Then .id = theData("id")
            If IsDBNull(theData("state")) = False Then .state = theData("state")
            If IsDBNull(theData("aop")) = False Then .aop = theData("aop")
            If IsDBNull(theData("formType")) = False Then .formType = theData("formType")
            If IsDBNull(theData("documentFileName")) = False Then .documentFileName = theData("documentFileName")
            If IsDBNull(theData("fileType")) = False Then .fileType = theData("fileType")
            If IsDBNull(theData("pc")) = False Then .pc = theData("pc")
            If IsDBNull(theData("message")) = False Then .message = theData("message")
            If IsDBNull(theData("showMessage")) = False Then .showMessage = theData("showMessage")
        End With
        Return theUserTemplate
    End Function

    ''' <summary>
    ''' Filters are added in the order state, aop, search text. The first filter present opens the
    ''' WHERE clause and later ones are joined with AND. For example, a state of X with a search
    ''' text of abc adds WHERE state= followed by the quoted X, then AND with the two LIKE tests.
    ''' With no arguments the method returns every row.
    ''' </summary>
    Public Shared Function GetDocuments(Optional ByVal theState As String = "", Optional ByVal theAOP As String = "", Optional ByVal searchText As String = "") As ArrayList
        Dim theArrayList As New ArrayList
        UserTemplatesDB.dbConnect()

        If UserTemplatesDB.ConnectionState = ConnectionState.Open Then
            Dim theQuery As String = "SELECT * FROM [UserTemplates]"

            If String.IsNullOrEmpty(theState) = False Then  ' add filter for state
                theQuery &= " WHERE state=" & UserTemplatesDB.QuoteStringSQL(theState)
            End If

            If String.IsNullOrEmpty(theAOP) = False Then    ' add filter for aop
                If String.IsNullOrEmpty(theState) = False Then
                    theQuery &= " AND aop=" & UserTemplatesDB.QuoteStringSQL(theAOP)
                Else
                    theQuery &= " WHERE aop=" & UserTemplatesDB.QuoteStringSQL(theAOP)
                End If
            End If

            ' Search text that is empty or only whitespace adds no condition.
            If Not String.IsNullOrEmpty(searchText) And Not String.IsNullOrWhiteSpace(searchText) Then
                If Not String.IsNullOrEmpty(theState) Or Not String.IsNullOrEmpty(theAOP) Then 'If there are already filters...
                    ' The % on both sides makes this a substring match in either DocumentFileName
                    ' or FormType.
                    theQuery &= " AND (DocumentFileName LIKE " & DocumentsDB.QuoteStringSQL("%" & searchText & "%") & " OR FormType LIKE " & DocumentsDB.QuoteStringSQL("%" & searchText & "%") & ")"
                Else
                    theQuery &= " WHERE (DocumentFileName LIKE " & DocumentsDB.QuoteStringSQL("%" & searchText & "%") & " OR FormType LIKE " & DocumentsDB.QuoteStringSQL("%" & searchText & "%") & ")"
                End If

            End If


            Using getDocumentsCommand As DbCommand = UserTemplatesDB.NewCommand(theQuery)
                Try
                    Using theReader As DbDataReader = getDocumentsCommand.ExecuteReader
                        If theReader.HasRows Then
                            While theReader.Read = True
                                Dim theUserTemplate As UserTemplate = UserTemplate.LoadData(theReader)
                                theArrayList.Add(theUserTemplate)
                            End While
                        End If
                        theReader.Close()
                    End Using
                Catch reason As Exception
                    My.Application.Log.WriteEntry(reason.Message)
                    Throw New DataException("Error getting user templates data from database:" & reason.Message, reason)
                End Try
            End Using
        End If
        ' The list is empty when the connection did not open or no rows matched.
        Return theArrayList
    End Function

    ''' <summary>
    ''' When no row has this id, the method returns a new blank UserTemplate rather than Nothing, so
    ''' callers must inspect its fields to tell that nothing was found.
    ''' </summary>
    Public Shared Function GetDocument(ByVal theID As Long) As UserTemplate
        Dim theUserTemplate As New UserTemplate
        UserTemplatesDB.dbConnect()

        If UserTemplatesDB.ConnectionState = ConnectionState.Open Then
            Using getDocumentCommand As DbCommand = UserTemplatesDB.NewCommand("SELECT * FROM [UserTemplates] WHERE id=" & theID)
                Try
                    Using theReader As DbDataReader = getDocumentCommand.ExecuteReader
                        If theReader.HasRows = True Then
                            ' Only the first row is read, because id is treated as identifying a
                            ' single row.
                            theReader.Read()
                            theUserTemplate = UserTemplate.LoadData(theReader)
                        End If
                        theReader.Close()
                    End Using
                Catch reason As Exception
                    My.Application.Log.WriteEntry(reason.Message)
                    Throw New DataException("Error getting single user template data from database:" & reason.Message, reason)
                End Try
            End Using
        End If
        Return theUserTemplate
    End Function

    Public Shared Sub ResetMessages()
        UserTemplatesDB.dbConnect()
        If UserTemplatesDB.ConnectionState = ConnectionState.Open Then
            ' Sets showMessage to 1 on every row whose message is longer than one character. Rows
            ' with an empty or one-character message keep their current value. The change runs as
            ' one statement, outside any TransactionScope.
            Using resetDocumentsCommand As DbCommand = UserTemplatesDB.NewCommand("UPDATE [UserTemplates] SET showMessage=" & Convert.ToInt32(True) & " WHERE LENGTH(message) > 1")
                Try
                    resetDocumentsCommand.ExecuteNonQuery()
                Catch reason As Exception
                    My.Application.Log.WriteEntry(reason.Message)
                    Throw New DataException("Error resetting document messages on user templates:" & reason.Message, reason)
                End Try
            End Using
        End If
    End Sub
#End Region

End Class
