Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection


Namespace Divorce.Common
''' <summary>
''' One row of the [ChildInfo] table: a child of the parties of a divorce case, tied to the case by
''' caseReference. Setters raise PropertyChanged; only a differing value sets hasChanged.
''' </summary>
Public Class Child
    Implements ICommonDB, INotifyPropertyChanged, ICommonParty

    ''' <summary>
    ''' Within this class only LoadData clears this flag. Save, SaveAsNew and Delete leave it as it
    ''' is, so code that tracks unsaved edits must reset it itself after saving.
    ''' </summary>
    Private m_hasChanged As Boolean
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(ByVal Value As Boolean)
            ' This setter raises no PropertyChanged, so the other setters and the fullName getter
            ' can set it without raising further events.
            m_hasChanged = Value
        End Set
    End Property

    Private m_id As Long
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal Value As Long)
            ' Each setter compares before assigning, so assigning the same value leaves hasChanged
            ' alone. PropertyChanged is still raised on every assignment. InsertRow assigns the
            ' new row's id through this setter, which marks the object changed after an insert.
            If m_id <> Value Then hasChanged = True
            m_id = Value
            NotifyPropertyChanged("id")
        End Set
    End Property

    Private m_caseReference As Long
    Public Property caseReference() As Long
        Get
            Return m_caseReference
        End Get
        Set(ByVal Value As Long)
            ' caseReference links the child to its case. It is written as an unquoted number in
            ' both the INSERT and the UPDATE.
            If m_caseReference <> Value Then hasChanged = True
            m_caseReference = Value
            NotifyPropertyChanged("caseReference")
        End Set
    End Property

    Private m_fullName As String = String.Empty
    ''' <summary>
    ''' Built from first, middle and last name, joined with single spaces, once any of them is set;
    ''' the stored full name is used only when all three are empty.
    ''' </summary>
    Public Property fullName() As String
        Get
            ' Empty or Nothing parts are skipped. First "Ann" and last "Lee" with no middle name
            ' give "Ann Lee", not "Ann  Lee".
            Dim parts As New List(Of String)
            For Each part As String In New String() {firstName, middleName, lastName}
                If Not String.IsNullOrEmpty(part) Then parts.Add(part)
            Next
            If parts.Count > 0 Then
                Dim tempName As String = String.Join(" ", parts)
                ' Reading the property can therefore set hasChanged. A row loaded with FullName
                ' "A. Lee" and first and last names "Ann" and "Lee" reports hasChanged = True the
                ' first time fullName is read, for example by ConvertTo or by the query builders.
                ' No PropertyChanged is raised for this.
                If tempName <> m_fullName Then
                    m_fullName = tempName
                    hasChanged = True
                End If
            End If
            Return m_fullName
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing as equal to "", so assigning Nothing to an empty
            ' name marks no change. The next line stores it as String.Empty. Once any name part is
            ' set, the getter overrides whatever is assigned here.
            If m_fullName <> Value Then hasChanged = True
            m_fullName = If(Value, String.Empty)
            NotifyPropertyChanged("fullName")
        End Set
    End Property

    Private m_firstName As String = String.Empty
    Public Property firstName() As String
        Get
            Return m_firstName
        End Get
        Set(ByVal Value As String)
            If m_firstName <> Value Then hasChanged = True
            ' Unlike fullName, these setters store Nothing exactly as given. The fullName getter
            ' uses String.IsNullOrEmpty, so it tolerates that.
            m_firstName = Value
            NotifyPropertyChanged("firstName")
        End Set
    End Property
    Private m_middleName As String = String.Empty
    Public Property middleName() As String
        Get
            Return m_middleName
        End Get
        Set(ByVal Value As String)
            If m_middleName <> Value Then hasChanged = True
            m_middleName = Value
            NotifyPropertyChanged("middleName")
        End Set
    End Property
    Private m_lastName As String = String.Empty
    Public Property lastName() As String
        Get
            Return m_lastName
        End Get
        Set(ByVal Value As String)
            If m_lastName <> Value Then hasChanged = True
            m_lastName = Value
            NotifyPropertyChanged("lastName")
        End Set
    End Property
    Private m_ssn As String = String.Empty
    Public Property ssn() As String
        Get
            Return m_ssn
        End Get
        Set(ByVal Value As String)
            If m_ssn <> Value Then hasChanged = True
            m_ssn = Value
            NotifyPropertyChanged("ssn")
        End Set
    End Property
    Private m_dob As String = String.Empty
    Public Property dob() As String
        Get
            Return m_dob
        End Get
        Set(ByVal Value As String)
            If m_dob <> Value Then hasChanged = True
            m_dob = Value
            NotifyPropertyChanged("dob")
        End Set
    End Property
    Private m_gender As String = String.Empty
    Public Property gender() As String
        Get
            Return m_gender
        End Get
        Set(ByVal Value As String)
            If m_gender <> Value Then hasChanged = True
            m_gender = Value
            NotifyPropertyChanged("gender")
        End Set
    End Property
    Private m_address1 As String = String.Empty
    Public Property address1() As String
        Get
            Return m_address1
        End Get
        Set(ByVal Value As String)
            If m_address1 <> Value Then hasChanged = True
            m_address1 = Value
            NotifyPropertyChanged("address1")
        End Set
    End Property
    Private m_address2 As String = String.Empty
    Public Property address2() As String
        Get
            Return m_address2
        End Get
        Set(ByVal Value As String)
            If m_address2 <> Value Then hasChanged = True
            m_address2 = Value
            NotifyPropertyChanged("address2")
        End Set
    End Property
    Private m_city As String = String.Empty
    Public Property city() As String
        Get
            Return m_city
        End Get
        Set(ByVal Value As String)
            If m_city <> Value Then hasChanged = True
            m_city = Value
            NotifyPropertyChanged("city")
        End Set
    End Property
    Private m_state As String = String.Empty
    Public Property state() As String
        Get
            Return m_state
        End Get
        Set(ByVal Value As String)
            If m_state <> Value Then hasChanged = True
            m_state = Value
            NotifyPropertyChanged("state")
        End Set
    End Property
    Private m_stateFull As String = String.Empty
    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get
        Set(ByVal Value As String)
            If m_stateFull <> Value Then hasChanged = True
            m_stateFull = Value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
    Private m_zip As String = String.Empty
    Public Property zip() As String
        Get
            Return m_zip
        End Get
        Set(ByVal Value As String)
            If m_zip <> Value Then hasChanged = True
            m_zip = Value
            NotifyPropertyChanged("zip")
        End Set
    End Property

    Public Sub Delete() Implements ICommonDB.Delete
        dbConnect()
        Using theScope As New Transactions.TransactionScope
            ' Deleting an id with no row, such as 0 for a child never saved, affects nothing and
            ' raises no error. The object keeps its id afterwards.
            Using deleteComm As DbCommand = NewCommand("DELETE FROM [ChildInfo] WHERE id=" & id)
                Try
                    deleteComm.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & deleteComm.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' If the DELETE throws, Complete is skipped and the scope rolls the deletion back.
            theScope.Complete()
        End Using
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Updates the row when one with this id exists, otherwise inserts one and takes the new id.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        dbConnect()
        ' If the connection does not open, nothing is written and no error is raised, and the
        ' method still disconnects.
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using theScope As New Transactions.TransactionScope
                Dim isExistingEntry As Boolean
                ' A child that has never been saved has id 0, which matches no row, so its first
                ' Save goes to InsertRow. After that, id names the stored row and later saves
                ' UPDATE it.
                Using existComm As DbCommand = NewCommand("SELECT id FROM [ChildInfo] WHERE id=" & id)
                    Try
                        Using r As DbDataReader = existComm.ExecuteReader
                            ' Only whether any row exists matters here. The reader is closed
                            ' before the UPDATE or INSERT runs on the same connection.
                            isExistingEntry = r.HasRows
                            r.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using
                If isExistingEntry Then
                    Using saveComm As DbCommand = NewCommand(MakeUpdateQuery)
                        Try
                            saveComm.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & saveComm.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    InsertRow()
                End If
                ' This line is reached only when every command succeeded. An exception leaves the
                ' scope without Complete, so the check together with the insert or update is
                ' rolled back.
                theScope.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Always inserts a new row; afterwards id refers to the new row.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using theScope As New Transactions.TransactionScope
                ' A new row is inserted even when id already names a stored row, and id is then
                ' replaced. This object then refers to the copy, and the earlier row stays
                ' unchanged.
                InsertRow()
                theScope.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' The caller must have opened the connection and the transaction scope first, as Save and
    ''' SaveAsNew both do.
    ''' </summary>
    Private Sub InsertRow()
        Using saveComm As DbCommand = NewCommand(MakeInsertQuery)
            Try
                saveComm.ExecuteNonQuery()
            Catch ex As Exception
                My.Application.Log.WriteException(ex)
                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & saveComm.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
            End Try
        End Using
        ' This query must run right after the INSERT, on the same open connection and before
        ' dbDisconnect, so that it returns the id of the row just written.
        Using idComm As DbCommand = NewCommand(GetLastRowIDQueryText)
            Try
                ' CLng throws on a DBNull or non-numeric scalar, and that error is reported as a
                ' DataException. Because the caller's Complete is then never reached, the insert
                ' is rolled back too.
                id = CLng(idComm.ExecuteScalar)
            Catch ex As Exception
                My.Application.Log.WriteException(ex)
                Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
            End Try
        End Using
    End Sub

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The event is raised for every setter call, whether or not the value differed, so a listener
    ''' cannot tell from the event alone whether anything changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Converts to the divorce party or the common party that the conflict check and the
    ''' other areas work with; CommonParty keeps a link back to this child in SourceObject.
    ''' </summary>
    Public Function ConvertTo(ByVal theType As Type) As Object Implements ICommonParty.ConvertTo
        ' Each test is an exact Is comparison, so a subclass of a listed type falls through to the
        ' Throw below.
        If theType Is GetType(Child) Then Return Me
        ' The Party receives every data field except id.
        If theType Is GetType(Party) Then Return New Party With _
            {.caseReference = Me.caseReference, .fullName = Me.fullName, .firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip}
        ' CInt throws OverflowException for a caseReference outside the Integer range. The role is
        ' fixed to "Child", and SourceObject holds this same instance, not a copy. Reading
        ' fullName here can set hasChanged, as the fullName getter describes.
        If theType Is GetType(TeldaRia.TLCommon.CommonParty) Then Return New TeldaRia.TLCommon.CommonParty With _
            {.case_id = CInt(Me.caseReference), .role = "Child", .nameFML = Me.fullName, .firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .SourceObject = Me}
        Throw New InvalidCastException("Object of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
    End Function

    ''' <summary>
    ''' The column list and the VALUES list must stay in the same order, one for one. id is left
    ''' out, and InsertRow reads the assigned id afterwards.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [ChildInfo] (CaseReference, FullName, FirstName, MiddleName, LastName, SSN, dob, Gender, Address1, Address2, City, State, StateFull, Zip) VALUES (" & _
            caseReference & ", " & _
            QuoteStringSQL(fullName) & ", " & _
            QuoteStringSQL(firstName) & ", " & _
            QuoteStringSQL(middleName) & ", " & _
            QuoteStringSQL(lastName) & ", " & _
            QuoteStringSQL(ssn) & ", " & _
            QuoteStringSQL(dob) & ", " & _
            QuoteStringSQL(gender) & ", " & _
            QuoteStringSQL(address1) & ", " & _
            QuoteStringSQL(address2) & ", " & _
            QuoteStringSQL(city) & ", " & _
            QuoteStringSQL(state) & ", " & _
            QuoteStringSQL(stateFull) & ", " & _
            QuoteStringSQL(zip) & _
            ")"
    End Function

    ''' <summary>
    ''' Every column of the row named by id is rewritten, not only the changed ones, because
    ''' hasChanged is never consulted.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [ChildInfo] SET " & _
            "CaseReference=" & caseReference & ", " & _
            "FullName=" & QuoteStringSQL(fullName) & ", " & _
            "FirstName=" & QuoteStringSQL(firstName) & ", " & _
            "MiddleName=" & QuoteStringSQL(middleName) & ", " & _
            "LastName=" & QuoteStringSQL(lastName) & ", " & _
            "SSN=" & QuoteStringSQL(ssn) & ", " & _
            "dob=" & QuoteStringSQL(dob) & ", " & _
            "Gender=" & QuoteStringSQL(gender) & ", " & _
            "Address1=" & QuoteStringSQL(address1) & ", " & _
            "Address2=" & QuoteStringSQL(address2) & ", " & _
            "City=" & QuoteStringSQL(city) & ", " & _
            "State=" & QuoteStringSQL(state) & ", " & _
            "StateFull=" & QuoteStringSQL(stateFull) & ", " & _
            "Zip=" & QuoteStringSQL(zip) & _
            " WHERE id=" & id
    End Function

    ''' <summary>
    ''' The caller must already have called Read. A column missing from the result makes the
    ''' reader's indexer throw, and a NULL column leaves the String.Empty or 0 default in place.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Child
        Dim newChild As New Child
        With newChild
            If Not IsDBNull(theData("id")) Then .id = CLng(theData("id"))
            If Not IsDBNull(theData("CaseReference")) Then .caseReference = CLng(theData("CaseReference"))
            ' FullName is set before the name parts, so in the getter the parts take precedence
            ' whenever any of them is non-empty.
            If Not IsDBNull(theData("FullName")) Then .fullName = CStr(theData("FullName"))
            If Not IsDBNull(theData("FirstName")) Then .firstName = CStr(theData("FirstName"))
            If Not IsDBNull(theData("MiddleName")) Then .middleName = CStr(theData("MiddleName"))
            If Not IsDBNull(theData("LastName")) Then .lastName = CStr(theData("LastName"))
            If Not IsDBNull(theData("SSN")) Then .ssn = CStr(theData("SSN"))
            If Not IsDBNull(theData("dob")) Then .dob = CStr(theData("dob"))
            If Not IsDBNull(theData("Gender")) Then .gender = CStr(theData("Gender"))
            If Not IsDBNull(theData("Address1")) Then .address1 = CStr(theData("Address1"))
            If Not IsDBNull(theData("Address2")) Then .address2 = CStr(theData("Address2"))
            If Not IsDBNull(theData("City")) Then .city = CStr(theData("City"))
            If Not IsDBNull(theData("State")) Then .state = CStr(theData("State"))
            If Not IsDBNull(theData("StateFull")) Then .stateFull = CStr(theData("StateFull"))
            If Not IsDBNull(theData("Zip")) Then .zip = CStr(theData("Zip"))
        End With
        ' The setters above set hasChanged for every value that differs from its default. It is
        ' cleared here so that a freshly loaded child reads as unchanged.
        newChild.hasChanged = False
        Return newChild
    End Function

    ''' <summary>
    ''' The children of every case.
    ''' </summary>
    Public Shared Function GetChildren() As ArrayList
        ' The list comes back empty, not Nothing, when the table has no rows or the connection
        ' does not open.
        Dim Children As New ArrayList
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            ' There is no WHERE clause, so the rows of every case are returned. A caller that
            ' wants the children of one case must filter the list by caseReference.
            Using clsComm As DbCommand = NewCommand("SELECT * FROM [ChildInfo]")
                Try
                    Using clsReader As DbDataReader = clsComm.ExecuteReader
                        ' No ORDER BY is given, so the list follows whatever order the database
                        ' returns the rows in.
                        Do While clsReader.Read
                            Children.Add(LoadData(clsReader))
                        Loop
                        clsReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting children: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return Children
    End Function
End Class
End Namespace
