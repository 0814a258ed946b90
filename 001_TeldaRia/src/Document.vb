' Maps rows of the DocumentInfo table to Document objects and back, with value equality, saving,
' deleting and querying. Each database routine first calls dbConnect and, except Delete, returns
' or does nothing when ConnectionState is not Open. SQL text is built by string concatenation,
' with QuoteStringSQL for text values and Convert.ToInt32 for booleans, and runs through
' NewCommand. Reads go through the shared LoadData, which turns the reader's current row into a
' new Document. Writes run inside a TransactionScope that is completed only after every command
' has succeeded.
Imports System.Data.Common
Imports System.Transactions
Imports TeldaRia.DocumentsDB

Public Class Document : Implements ICommonDB

    ''' <summary>
    ''' Primary key of the DocumentInfo row; it stays 0 on a new object until Save or SaveAsNew
    ''' stores the database-assigned id, or LoadData copies it from a row.
    ''' </summary>
    Public Property id As Long
    Public Property state As String = String.Empty
    Public Property aop As String = String.Empty
    Public Property formType As String = String.Empty
    Public Property documentFileName As String = String.Empty
    Public Property fileType As String = String.Empty
    ''' <summary>
    ''' The three Boolean properties are written to the database as integers, so True is stored as 1
    ''' and False as 0.
    ''' </summary>
    Public Property childChooser As Boolean
    Public Property pc As Boolean
    Public Property message As String = String.Empty
    Public Property showMessage As Boolean

#Region " Equals overloads that allow comparison between two Document objects or between a document and another type of object."
    ''' <summary>
    ''' Two Documents are equal only when their runtime types are both exactly Document, their hash
    ''' codes match, and every public instance property declared on Document holds an equal value.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Comparing exact types rather than using TypeOf means an instance of a subclass never
        ' equals a plain Document.
        If obj Is Nothing OrElse Not GetType(Document).Equals(obj.GetType) Then

            Return False
        End If

        ' The hash code check is a fast early exit: differing id, state, aop or documentFileName
        ' usually give different hashes, so the slower reflection loop can be skipped.
        If Me.GetHashCode.Equals(obj.GetHashCode) = False Then
            Return False
        End If

        ' check the property info and compare its value for each property in the
        ' type.

        Dim this As Type = Me.GetType
        Dim comp As Type = obj.GetType
        ' DeclaredOnly limits the comparison to properties declared on Document itself; properties
        ' added by a subclass are not compared.
        Dim properties() As System.Reflection.PropertyInfo = This.GetProperties(System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
        Dim equal As Boolean = False

        For Each propInfo As System.Reflection.PropertyInfo In properties

            Dim propInfoComp As System.Reflection.PropertyInfo = comp.GetProperty(propInfo.Name)
            Dim thisValue As Object = propInfo.GetValue(Me, Nothing)
            Dim compValue As Object = propInfoComp.GetValue(obj, Nothing)

            ' Both values set compares them with Equals, both Nothing counts as equal, and exactly
            ' one Nothing counts as unequal.
            If Not thisValue Is Nothing And Not compValue Is Nothing Then
                equal = thisValue.Equals(compValue)
            ElseIf thisValue Is Nothing And compValue Is Nothing Then
                equal = True
            Else
                equal = False
            End If

            ' The first mismatching property ends the loop, so equal holds the result for the last
            ' property examined.
            If Not equal Then Exit For

        Next

        Return equal
    End Function

    ''' <summary>
    ''' Built only from id, state, aop and documentFileName. Every property feeding it is also
    ''' checked in Equals, so equal objects always share a hash code, and a change to any of these
    ''' four fields changes the object's hash.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        'use a primary key to build the hashcode from as objects are, by definition, equal if their primary key is the 
        ' same so the hashcode for primary key values would be equal.
        Return Me.id.GetHashCode Xor Me.state.GetHashCode Xor Me.aop.GetHashCode Xor Me.documentFileName.GetHashCode
    End Function

    Public Overrides Function ToString() As String
        Return Me.documentFileName
    End Function

#End Region

#Region "Database Functions; generally these do not need to be edited for simple cases"
    ''' <summary>
    ''' Updates the row when one with this id already exists, otherwise inserts a new row and reads
    ''' back its new id; nothing happens if the connection is not open.
    ''' </summary>
    Public Overridable Sub Save() Implements ICommonDB.Save
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            ' An exception thrown before Complete leaves the scope uncompleted, so disposing it
            ' rolls back every command issued inside it.
            Using ElderCareScope As New TransactionScope
                Dim itemExists As Boolean
                'check if an item already exists
                Using tCmd As DbCommand = NewCommand("SELECT id FROM [DocumentInfo] WHERE id=" & Me.id)
                    Try
                        Using tReader As DbDataReader = tCmd.ExecuteReader
                            itemExists = tReader.HasRows
                            tReader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using

                If itemExists Then
                    'item already exists in the database, so save using the update command
                    Using tCmd As DbCommand = NewCommand(Me.MakeUpdateQuery)
                        Try
                            tCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & tCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    'item does not yet exist, so save using the insert command
                    Using tCmd As DbCommand = NewCommand(Me.MakeInsertQuery)
                        Try
                            tCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & tCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    'since this is a new item, get the ID of the insert
                    Using tCmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' ExecuteScalar returns Object, which is converted implicitly to Long.
                            Me.id = tCmd.ExecuteScalar()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                        End Try
                    End Using
                End If
                ElderCareScope.Complete()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Saves this object as a new record (ID will be auto-allocated) regardless of whether or not it has been saved before.
    ''' </summary>
    Public Overridable Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ElderCareScope As New TransactionScope
                Using tCmd As DbCommand = NewCommand(Me.MakeInsertQuery)
                    Try
                        tCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & tCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                Using tCmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        Me.id = tCmd.ExecuteScalar()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                    End Try
                End Using
                ElderCareScope.Complete()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Removes the row whose id matches; an id of 0 or an id no longer present simply affects no
    ''' rows.
    ''' </summary>
    Public Overridable Sub Delete() Implements ICommonDB.Delete
        dbConnect()
        Using ElderCareScope As New TransactionScope
            Using tCmd As DbCommand = NewCommand("DELETE FROM [DocumentInfo] WHERE id=" & Me.id)
                Try
                    tCmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & tCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ElderCareScope.Complete()
        End Using
    End Sub

    ''' <summary>
    ''' The id column is left out, so the database assigns it. Example: childChooser True, pc False
    ''' and showMessage True give the values 1, 0 and 1.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [DocumentInfo] (state, aop, formType, documentFileName, fileType, childChooser, pc, message, showMessage) VALUES (" & _
        QuoteStringSQL(state) & ", " & QuoteStringSQL(aop) & ", " & QuoteStringSQL(formType) & ", " & QuoteStringSQL(documentFileName) & ", " & QuoteStringSQL(fileType) & ", " & Convert.ToInt32(childChooser) & ", " & Convert.ToInt32(pc) & ", " & _
        QuoteStringSQL(message) & ", " & Convert.ToInt32(showMessage) & ")"
    End Function

    ''' <summary>
    ''' Writes every column except id back to the row whose id matches this object's id.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [DocumentInfo] SET state=" & QuoteStringSQL(state) & ", aop=" & QuoteStringSQL(aop) & ", formType=" & QuoteStringSQL(formType) & ", documentFileName=" & QuoteStringSQL(documentFileName) & ", fileType=" & QuoteStringSQL(fileType) & ", childChooser=" & Convert.ToInt32(childChooser) & ", pc=" & Convert.ToInt32(pc) & ", message=" & QuoteStringSQL(message) & ", showMessage=" & Convert.ToInt32(showMessage) & " WHERE id=" & Me.id
    End Function

    ''' <summary>
    ''' Reads the reader's current row only, so the caller must already have called Read. A DBNull
    ''' column leaves the default in place: String.Empty for text, False for flags, 0 for id.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Document
        Dim returnValue As New Document
        With returnValue
            'standard database fields
            If Not IsDBNull(theData.Item("id")) Then .id = theData.Item("id")
            If Not IsDBNull(theData.Item("state")) Then .state = theData.Item("state")
            If Not IsDBNull(theData.Item("aop")) Then .aop = theData.Item("aop")
            If Not IsDBNull(theData.Item("formType")) Then .formType = theData.Item("formType")
            If Not IsDBNull(theData.Item("documentFileName")) Then .documentFileName = theData.Item("documentFileName")
            If Not IsDBNull(theData.Item("fileType")) Then .fileType = theData.Item("fileType")
            ' The stored integer is converted implicitly to Boolean, so 0 reads as False and any
            ' other value as True.
            If Not IsDBNull(theData.Item("childChooser")) Then .childChooser = theData.Item("childChooser")
            If Not IsDBNull(theData.Item("pc")) Then .pc = theData.Item("pc")
            If Not IsDBNull(theData.Item("message")) Then .message = theData.Item("message")
            If Not IsDBNull(theData.Item("showMessage")) Then .showMessage = theData.Item("showMessage")
        End With

        Return returnValue
    End Function
#End Region

#Region "Shared Functions"
    ''' <summary>
    ''' Returns every matching Document as an ArrayList, empty when nothing matches or the
    ''' connection is not open. Each filter that is non-empty is added to the WHERE clause, and the
    ''' filters are joined with AND.
    ''' </summary>
    Public Shared Function GetDocuments(Optional ByVal theState As String = "", Optional ByVal theAOP As String = "", Optional ByVal searchText As String = "") As ArrayList
        Dim returnValue As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Dim tSQL As String = "SELECT * FROM [DocumentInfo]"
            If Not String.IsNullOrEmpty(theState) Then
                ' The first filter applied opens the WHERE clause, and each later filter must add
                ' AND instead of opening a second WHERE.
                tSQL &= " WHERE state=" & QuoteStringSQL(theState)
            End If
            If Not String.IsNullOrEmpty(theAOP) Then
                If Not String.IsNullOrEmpty(theState) Then
                    tSQL &= " AND aop=" & QuoteStringSQL(theAOP)
                Else
                    tSQL &= " WHERE aop=" & QuoteStringSQL(theAOP)
                End If
            End If
            ' A whitespace-only searchText is ignored like an empty one; IsNullOrWhiteSpace
            ' already covers the empty case.
            If (Not String.IsNullOrEmpty(searchText)) And (Not String.IsNullOrWhiteSpace(searchText)) Then
                If (Not String.IsNullOrEmpty(theState)) Or (Not String.IsNullOrEmpty(theAOP)) Then
                    ' Example: theState "NY", an empty theAOP and searchText "form" give SELECT *
                    ' FROM [DocumentInfo] WHERE state=quoted NY AND (DocumentFileName LIKE quoted
                    ' %form% OR FormType LIKE quoted %form%). The search matches either column
                    ' anywhere in its text.
                    tSQL &= " AND (DocumentFileName LIKE " & QuoteStringSQL("%" & searchText & "%") & " OR FormType LIKE " & QuoteStringSQL("%" & searchText & "%") & ")"
                Else
                    tSQL &= " WHERE (DocumentFileName LIKE " & QuoteStringSQL("%" & searchText & "%") & " OR FormType LIKE " & QuoteStringSQL("%" & searchText & "%") & ")"
                End If
            End If
            Using tCmd As DbCommand = NewCommand(tSQL)
                Try
                    Using tReader As DbDataReader = tCmd.ExecuteReader
                        If tReader.HasRows Then
                            While tReader.Read
                                ' LoadData builds a fresh Document for each row read, so the list
                                ' holds independent objects.
                                returnValue.Add(LoadData(tReader))
                            End While
                        End If
                        tReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting documents data from database:" & ex.Message, ex)
                End Try
            End Using
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the row with the given id, or a blank Document with id 0 when no row matches or the
    ''' connection is not open, so callers can check for id 0 to detect a miss.
    ''' </summary>
    Public Shared Function GetDocument(ByVal theID As Long) As Document
        Dim returnValue As New Document
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using tCmd As DbCommand = NewCommand("SELECT * FROM [DocumentInfo] WHERE id=" & theID)
                Try
                    Using tReader As DbDataReader = tCmd.ExecuteReader
                        If tReader.HasRows Then
                            ' Only the first row is read; the id condition is expected to match at
                            ' most one row.
                            tReader.Read()
                            returnValue = LoadData(tReader)
                        End If
                        tReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single document data from database:" & ex.Message, ex)
                End Try
            End Using
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Resets the messages for all documents
    ''' </summary>
    Public Shared Sub ResetMessages()
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ElderCareScope As New TransactionScope
                Using tCmd As DbCommand = NewCommand("UPDATE [DocumentInfo] SET showMessage=" & Convert.ToInt32(True) & " WHERE LENGTH(message) > 1")
                    Try
                        tCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error resetting document messages:" & ex.Message, ex)
                    End Try
                End Using
                ElderCareScope.Complete()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Deletes every row whose state and aop both match the given values in a single statement; if
    ''' the connection is not open it returns without doing anything.
    ''' </summary>
    Public Shared Sub DeleteDocuments(ByVal theState As String, ByVal theAOP As String)
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ElderCareScope As New TransactionScope
                Using tCmd As DbCommand = NewCommand("DELETE FROM [DocumentInfo] WHERE state=" & QuoteStringSQL(theState) & " AND aop=" & QuoteStringSQL(theAOP))
                    Try
                        tCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error deleting documents for " & theState & "/" & theAOP & ":" & ex.Message, ex)
                    End Try
                End Using
                ElderCareScope.Complete()
            End Using
        End If
    End Sub

#End Region

End Class
