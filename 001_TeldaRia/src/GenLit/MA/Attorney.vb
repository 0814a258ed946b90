' Holds one attorney's contact details, keeps them in the glAttorneyInfo table, and builds display
' strings and copies of them for other attorney types. Every notifying setter raises
' PropertyChanged and sets hasChanged, so loading, saving a new row or any edit leaves the object
' marked changed. Each database method calls dbConnect, works inside a TransactionScope using
' commands from NewCommand, and calls dbDisconnect at the end. Save inserts or updates depending
' on whether the id already has a row. GetAttorney and GetAttorneys build objects row by row
' through LoadData.
Imports System.Transactions
Imports TeldaRia.TL2Database
Imports System.Data.Common
Imports System.Text
Imports System.ComponentModel

Namespace GenLit.MA
''' <summary>
''' Each string field starts as String.Empty, so a freshly constructed attorney formats to empty
''' strings and hashes without error until a setter assigns Nothing.
''' </summary>
Public Class Attorney
    Implements ICommonDB
    Implements INotifyPropertyChanged
    Implements ICommonAttorney

    ''' <summary>
    ''' Set to True by NotifyPropertyChanged on every notifying setter; no code in this class sets
    ''' it back to False, so callers reset it themselves.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Stays 0 on a new object until Save or SaveAsNew stores the database-assigned id; Save,
    ''' Delete and the update query all select the row by this value.
    ''' </summary>
    Private m_id As Long
    ''' <summary>
    ''' Written into the insert and update statements as bare numbers, and copied only into the
    ''' CommonAttorney conversion.
    ''' </summary>
    Private m_case_id As Integer
    Private m_client_id As Integer
    ''' <summary>
    ''' GetHashCode calls members on fullName and bboNum, and StreetAddress on address2, directly,
    ''' so those three rely on never holding Nothing.
    ''' </summary>
    Private m_fullName As String = String.Empty
    Private m_firmName As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_county As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_fax As String = String.Empty
    Private m_email As String = String.Empty
    Private m_bboNum As String = String.Empty

    ''' <summary>
    ''' Its setter does not notify, so clearing the flag raises no PropertyChanged and does not set
    ''' itself back to True.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(ByVal value As Boolean)
            m_hasChanged = value
        End Set
    End Property

    ''' <summary>
    ''' This and every setter below store the value first and then call NotifyPropertyChanged with
    ''' the property's own name, so handlers read the new value and hasChanged becomes True.
    ''' </summary>
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal value As Long)
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property
    Public Property case_id() As Integer
        Get
            Return m_case_id
        End Get
        Set(ByVal value As Integer)
            m_case_id = value
            NotifyPropertyChanged("case_id")
        End Set
    End Property
    Public Property client_id() As Integer
        Get
            Return m_client_id
        End Get
        Set(ByVal value As Integer)
            m_client_id = value
            NotifyPropertyChanged("client_id")
        End Set
    End Property
    Public Property fullName() As String
        Get
            Return m_fullName
        End Get
        Set(ByVal value As String)
            m_fullName = value
            NotifyPropertyChanged("fullName")
        End Set
    End Property
    Public Property firmName() As String
        Get
            Return m_firmName
        End Get
        Set(ByVal value As String)
            m_firmName = value
            NotifyPropertyChanged("firmName")
        End Set
    End Property
    Public Property address1() As String
        Get
            Return m_address1
        End Get
        Set(ByVal value As String)
            m_address1 = value
            NotifyPropertyChanged("address1")
        End Set
    End Property
    Public Property address2() As String
        Get
            Return m_address2
        End Get
        Set(ByVal value As String)
            m_address2 = value
            NotifyPropertyChanged("address2")
        End Set
    End Property
    Public Property city() As String
        Get
            Return m_city
        End Get
        Set(ByVal value As String)
            m_city = value
            NotifyPropertyChanged("city")
        End Set
    End Property
    Public Property state() As String
        Get
            Return m_state
        End Get
        Set(ByVal value As String)
            m_state = value
            NotifyPropertyChanged("state")
        End Set
    End Property
    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get
        Set(ByVal value As String)
            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
    Public Property county() As String
        Get
            Return m_county
        End Get
        Set(ByVal value As String)
            m_county = value
            NotifyPropertyChanged("county")
        End Set
    End Property
    Public Property zip() As String
        Get
            Return m_zip
        End Get
        Set(ByVal value As String)
            m_zip = value
            NotifyPropertyChanged("zip")
        End Set
    End Property
    Public Property phone() As String
        Get
            Return m_phone
        End Get
        Set(ByVal value As String)
            m_phone = value
            NotifyPropertyChanged("phone")
        End Set
    End Property
    Public Property fax() As String
        Get
            Return m_fax
        End Get
        Set(ByVal value As String)
            m_fax = value
            NotifyPropertyChanged("fax")
        End Set
    End Property
    Public Property email() As String
        Get
            Return m_email
        End Get
        Set(ByVal value As String)
            m_email = value
            NotifyPropertyChanged("email")
        End Set
    End Property
    Public Property bboNum() As String
        Get
            Return m_bboNum
        End Get
        Set(ByVal value As String)
            m_bboNum = value
            NotifyPropertyChanged("bboNum")
        End Set
    End Property


    ''' <summary>
    ''' Joins the non-empty parts on one line, with commas between street, city and state and a
    ''' space before the zip, and no leading separator when earlier parts are empty. Example:
    ''' address1 "1 Main St", address2 empty, city "Springfield", state "MA", zip "01101" gives "1
    ''' Main St, Springfield, MA 01101".
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim theString As New Text.StringBuilder
            If Not String.IsNullOrEmpty(Me.address1) Then theString.Append(Me.address1)
            If Not String.IsNullOrEmpty(Me.address2) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(Me.city) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                If theString.Length > 0 Then theString.Append(" ")
                theString.Append(Me.zip)
            End If
            Return theString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Multi-line form that uses vbVerticalTab as the line break. Street lines and city each start
    ''' a new line, state joins the city line with ", ", and zip joins with a space when city or
    ''' state is present. Example: "1 Main St", "", "Springfield", "MA", "01101" gives "1 Main St",
    ''' a break, then "Springfield, MA 01101".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(Me.address1) Then theString.Append(Me.address1)
            If Not String.IsNullOrEmpty(Me.address2) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(Me.city) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                ' State stays on the city's line only when a city exists; otherwise it starts its
                ' own line, or leads the string if nothing came before it.
                If Not String.IsNullOrEmpty(Me.city) Then
                    theString.Append(", ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                ' Zip follows city or state with a space; with neither present, it goes on its own
                ' line after the street lines.
                If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
                    theString.Append(" ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.zip)
            End If
            Return theString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Same layout as AddressBlock, but with the firm name first and labelled BBO, phone and email
    ''' lines after the zip. fullName and fax never appear here.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressBlock() As String
        Get
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(Me.firmName) Then theString.Append(Me.firmName)
            If Not String.IsNullOrEmpty(Me.address1) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(Me.address1)
            End If
            If Not String.IsNullOrEmpty(Me.address2) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(Me.city) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                If Not String.IsNullOrEmpty(Me.city) Then
                    theString.Append(", ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
                    theString.Append(" ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.zip)
            End If
            If Not String.IsNullOrEmpty(Me.bboNum) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append("BBO # ")
                theString.Append(Me.bboNum)
            End If
            If Not String.IsNullOrEmpty(Me.phone) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append("Phone: ")
                theString.Append(Me.phone)
            End If
            If Not String.IsNullOrEmpty(Me.email) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append("Email: ")
                theString.Append(Me.email)
            End If
            Return theString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Appends both street lines without empty checks, because StringBuilder.Append adds nothing
    ''' for an empty string. The comma is added only when both lines have text. address2.Length
    ''' needs address2 not to be Nothing.
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim theString As New System.Text.StringBuilder
            theString.Append(Me.address1)
            If theString.Length > 0 AndAlso Me.address2.Length > 0 Then theString.Append(", ")
            theString.Append(Me.address2)
            Return theString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Produces the tail of AddressString alone. Example: city empty, state "MA", zip "01101" gives
    ''' "MA 01101" with no leading comma.
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim theString As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(Me.city) Then
                theString.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                If theString.Length > 0 Then theString.Append(" ")
                theString.Append(Me.zip)
            End If
            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every field, including the PropertyChanged handler list, so handlers
    ''' attached to the original also receive change notifications raised by the copy.
    ''' </summary>
    Public Function ShallowCopy() As Attorney
        Return Me.MemberwiseClone
    End Function
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' If parameter is null return false.
        If (obj Is Nothing) OrElse (Not Me.GetType() Is obj.GetType()) Then
            Return False
        End If

        ' Quick reject: unequal hashes mean id, fullName or bboNum differ, and those three are
        ' also compared field by field below.
        Dim oH As Integer = Me.GetHashCode()
        Dim mH As Integer = obj.GetHashCode()
        If Not oH.Equals(mH) Then
            Return False
        End If

        ' Return true if the fields match:
        Dim typeSelf As Type = Me.GetType()
        Dim typeObj As Type = obj.GetType()
        ' DeclaredOnly with Public and Instance picks up hasChanged and the computed address
        ' strings as well as the data properties. Two objects with identical data but different
        ' hasChanged flags compare as unequal.
        Dim propArray() As Reflection.PropertyInfo = typeSelf.GetProperties(Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
        Dim returnBoolean As Boolean = False
        For Each pi As Reflection.PropertyInfo In propArray
            Dim piOther As Reflection.PropertyInfo = typeObj.GetProperty(pi.Name)
            Dim myValue As Object = pi.GetValue(Me, Nothing)
            Dim otherValue As Object = piOther.GetValue(obj, Nothing)

            ' Two Nothing values count as a match, and exactly one Nothing counts as a mismatch.
            ' Otherwise the value's own Equals decides, which is ordinal for strings.
            If (myValue IsNot Nothing) And (otherValue IsNot Nothing) Then
                returnBoolean = myValue.Equals(otherValue)
            ElseIf (myValue Is Nothing) And (otherValue Is Nothing) Then
                returnBoolean = True
            Else
                returnBoolean = False
            End If
            ' Stops at the first mismatch, so the result reflects only the last property compared.
            If Not returnBoolean Then Exit For

        Next
        Return returnBoolean
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' XOR of the three hashes. Throws if fullName or bboNum has been set to Nothing.
        Return (Me.id.GetHashCode Xor Me.fullName.GetHashCode Xor Me.bboNum.GetHashCode)
    End Function

    Public Overrides Function ToString() As String
        ' Returns the name alone, so wherever the object is turned into text it shows as its full
        ' name.
        Return fullName
    End Function


    ''' <summary>
    ''' Unlike Save, Delete does not check ConnectionState before building the command. The id goes
    ''' into the SQL as a number, so a new object with id 0 targets only a row with id 0.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        dbConnect()

        Using ts As New TransactionScope
            Using newDelete As DbCommand = NewCommand("DELETE FROM [glAttorneyInfo] WHERE id=" & Me.id)
                Try
                    newDelete.ExecuteNonQuery()
                Catch ex As Exception
                    ' The failure is logged and then rethrown as a DataException carrying the
                    ' command text. The scope is left without Complete, so it rolls back, and
                    ' dbDisconnect below is not reached on this path.
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(
                        My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & newDelete.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' Only reached when the delete succeeded; Complete is what lets the scope commit when
            ' the Using block disposes it.
            ts.Complete()
        End Using
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' Saves by update or insert. It checks for a row with this id; if one exists it runs the
    ''' update, otherwise it inserts and reads back the new id. If the connection is not Open after
    ''' dbConnect, nothing is written and no error is raised.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                Dim foundExisting As Boolean
                Using checkExisting As DbCommand = NewCommand("SELECT id FROM [glAttorneyInfo] WHERE id=" & Me.id)
                    Try
                        Using existingReader As DbDataReader = checkExisting.ExecuteReader
                            ' Only row existence matters, so the reader is closed as soon as
                            ' HasRows is known.
                            foundExisting = existingReader.HasRows
                            existingReader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using
                ' A new object's id of 0 sends it down the insert branch unless a row with id 0
                ' exists.
                If foundExisting Then
                    Using newSave As DbCommand = NewCommand(MakeUpdateQuery)
                        Try
                            newSave.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(
                                My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & newSave.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    Using newSave As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            newSave.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(
                                My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & newSave.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' Runs right after the insert and before the scope completes. The value it
                    ' returns becomes this object's id, so the next Save takes the update path.
                    ' Assigning id also raises PropertyChanged and sets hasChanged.
                    Using getNewID As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            Me.id = CLng(getNewID.ExecuteScalar())
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Skipped when any step throws, so a failed insert or id read rolls the whole save
                ' back.
                ts.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Always inserts, even when a row with the current id exists, and then replaces id with the
    ''' new row's id. Afterwards this object refers to the new copy, and the original row is left as
    ''' it was.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                Using newSave As DbCommand = NewCommand(MakeInsertQuery)
                    Try
                        newSave.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(
                            My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & newSave.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                Using getNewID As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        Me.id = CLng(getNewID.ExecuteScalar())
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                    End Try
                End Using
                ts.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises the event before setting the flag, so handlers running inside the event still see the
    ''' previous hasChanged value.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        Me.hasChanged = True
    End Sub

    ''' <summary>
    ''' Picks a branch by the requested type. Asking for this same type returns this instance
    ''' itself, not a copy. Every other supported type gets a new object with the contact fields
    ''' copied. county and id are never carried across, and case_id and client_id reach only
    ''' CommonAttorney. Any other type throws InvalidCastException.
    ''' </summary>
    Public Function ConvertTo(ByVal theType As Type) As Object Implements ICommonAttorney.ConvertTo
        Select Case theType
            Case GetType(Attorney)
                Return Me

            Case GetType(Criminal.MA.Attorney)
                Dim newAttorney As New Criminal.MA.Attorney
                newAttorney.bbo = Me.bboNum
                newAttorney.nameFML = Me.fullName
                newAttorney.firmName = Me.firmName
                newAttorney.address1 = Me.address1
                newAttorney.address2 = Me.address2
                newAttorney.city = Me.city
                newAttorney.state = Me.state
                newAttorney.stateFull = Me.stateFull
                newAttorney.zip = Me.zip
                newAttorney.phone = Me.phone
                newAttorney.fax = Me.fax
                newAttorney.email = Me.email
                Return newAttorney

            Case GetType(Divorce.Common.OpposingCounsel)
                Dim newAttorney As New Divorce.Common.OpposingCounsel
                newAttorney.bboNum = Me.bboNum
                newAttorney.fullName = Me.fullName
                newAttorney.firm = Me.firmName
                newAttorney.address1 = Me.address1
                newAttorney.address2 = Me.address2
                newAttorney.city = Me.city
                newAttorney.state = Me.state
                newAttorney.stateFull = Me.stateFull
                newAttorney.zip = Me.zip
                newAttorney.phone = Me.phone
                newAttorney.fax = Me.fax
                newAttorney.email = Me.email
                Return newAttorney

            Case GetType(TLCommon.CommonAttorney)
                Dim newAttorney As New TLCommon.CommonAttorney
                newAttorney.case_id = Me.case_id
                newAttorney.client_id = Me.client_id
                newAttorney.bbo = Me.bboNum
                ' Splits on spaces and drops empty entries, so repeated spaces don't create empty
                ' name parts. Example: "A B C D" gives first "A", middle "B", last "C D"; "A B"
                ' gives first "A", last "B".
                Dim splitVals() As String = Me.fullName.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                If splitVals.Length = 2 Then
                    newAttorney.firstName = splitVals(0)
                    newAttorney.lastName = splitVals(1)
                ElseIf splitVals.Length = 3 Then
                    newAttorney.firstName = splitVals(0)
                    newAttorney.middleName = splitVals(1)
                    newAttorney.lastName = splitVals(2)
                ElseIf splitVals.Length > 3 Then
                    newAttorney.firstName = splitVals(0)
                    newAttorney.middleName = splitVals(1)
                    newAttorney.lastName = splitVals(2)
                    ' Words after the third are all appended to the last name, each preceded by
                    ' one space.
                    For i As Integer = 3 To splitVals.Length - 1
                        newAttorney.lastName &= " " & splitVals(i)
                    Next
                Else
                    ' One word or an empty name leaves middle and last names unset and copies the
                    ' whole fullName into firstName.
                    newAttorney.firstName = Me.fullName
                End If
                newAttorney.nameFML = Me.fullName
                newAttorney.firmName = Me.firmName
                newAttorney.address1 = Me.address1
                newAttorney.address2 = Me.address2
                newAttorney.city = Me.city
                newAttorney.state = Me.state
                newAttorney.stateFull = Me.stateFull
                newAttorney.zip = Me.zip
                newAttorney.phone = Me.phone
                newAttorney.fax = Me.fax
                newAttorney.email = Me.email
                ' Keeps a reference back to this attorney on the converted object. It is not a
                ' copy, so later edits to this instance are visible through it.
                newAttorney.SourceObject = Me
                Return newAttorney

            Case GetType(PersonalInjury.MA.Attorney)
                Dim newAttorney As New PersonalInjury.MA.Attorney
                newAttorney.bboNum = Me.bboNum
                newAttorney.fullName = Me.fullName
                newAttorney.firmName = Me.firmName
                newAttorney.address1 = Me.address1
                newAttorney.address2 = Me.address2
                newAttorney.city = Me.city
                newAttorney.state = Me.state
                newAttorney.stateFull = Me.stateFull
                newAttorney.zip = Me.zip
                newAttorney.phone = Me.phone
                newAttorney.fax = Me.fax
                newAttorney.email = Me.email
                Return newAttorney

            Case GetType(Probate.Common.Attorney)
                Dim newAttorney As New Probate.Common.Attorney
                newAttorney.bboNum = Me.bboNum
                newAttorney.fullName = Me.fullName
                newAttorney.firmName = Me.firmName
                newAttorney.address1 = Me.address1
                newAttorney.address2 = Me.address2
                newAttorney.city = Me.city
                newAttorney.state = Me.state
                newAttorney.stateFull = Me.stateFull
                newAttorney.zip = Me.zip
                newAttorney.phone = Me.phone
                newAttorney.fax = Me.fax
                newAttorney.email = Me.email
                Return newAttorney

            Case GetType(RealEstate.Common.Attorney)
                Dim newAttorney As New RealEstate.Common.Attorney
                newAttorney.bboNum = Me.bboNum
                newAttorney.fullName = Me.fullName
                newAttorney.firmName = Me.firmName
                newAttorney.address1 = Me.address1
                newAttorney.address2 = Me.address2
                newAttorney.city = Me.city
                newAttorney.state = Me.state
                newAttorney.stateFull = Me.stateFull
                newAttorney.zip = Me.zip
                newAttorney.phone = Me.phone
                newAttorney.fax = Me.fax
                newAttorney.email = Me.email
                Return newAttorney

            Case Else
                Throw New InvalidCastException("Attorney of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
        End Select
    End Function

    ''' <summary>
    ''' Builds literal SQL. Numbers are concatenated directly and every string goes through
    ''' QuoteStringSQL. id is left out so the database assigns it. The 15 column names and the 15
    ''' values must stay in the same order.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [glAttorneyInfo] (case_id, client_id, FullName, FirmName, Address1, Address2, City, State, StateFull, County, Zip, Phone, Fax, Email, BBONum) VALUES (" & Me.case_id & ", " & Me.client_id & ", " & QuoteStringSQL(Me.fullName) & ", " & _
                QuoteStringSQL(Me.firmName) & ", " & QuoteStringSQL(Me.address1) & ", " & QuoteStringSQL(Me.address2) & ", " & QuoteStringSQL(Me.city) & ", " & QuoteStringSQL(Me.state) & ", " & _
                QuoteStringSQL(Me.stateFull) & ", " & QuoteStringSQL(Me.county) & ", " & QuoteStringSQL(Me.zip) & ", " & QuoteStringSQL(Me.phone) & ", " & _
                QuoteStringSQL(Me.fax) & ", " & QuoteStringSQL(Me.email) & ", " & QuoteStringSQL(Me.bboNum) & ")"
    End Function
    ''' <summary>
    ''' Writes every column except id from the current fields, and targets the single row whose id
    ''' equals this object's id.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [glAttorneyInfo] SET case_id=" & Me.case_id & ", client_id=" & Me.client_id & ", FullName=" & QuoteStringSQL(Me.fullName) & ", FirmName=" & QuoteStringSQL(Me.firmName) & ", Address1=" & QuoteStringSQL(Me.address1) & ", " & _
                "Address2=" & QuoteStringSQL(Me.address2) & ", City=" & QuoteStringSQL(Me.city) & ", State=" & QuoteStringSQL(Me.state) & ", StateFull=" & QuoteStringSQL(Me.stateFull) & ", County=" & QuoteStringSQL(Me.county) & ", Zip=" & _
                QuoteStringSQL(Me.zip) & ", Phone=" & QuoteStringSQL(Me.phone) & ", Fax=" & QuoteStringSQL(Me.fax) & ", Email=" & QuoteStringSQL(Me.email) & ", BBONum=" & QuoteStringSQL(Me.bboNum) & " WHERE id=" & Me.id
    End Function

    ''' <summary>
    ''' Load data from the DataReader object
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Attorney
        ' Expects the reader to already be on a row. Each column is read only when not DBNull, so
        ' a NULL column keeps the empty-string or zero default. The numeric keys also need
        ' IsNumeric to pass. Because values go through the setters, the returned object has
        ' hasChanged True.
        Dim MyAttorney As New Attorney
        With MyAttorney
            If Not IsDBNull(theData("id")) Then .id = CLng(theData("id"))
            If Not IsDBNull(theData("case_id")) AndAlso IsNumeric(theData("case_id")) Then .case_id = CInt(theData("case_id"))
            If Not IsDBNull(theData("client_id")) AndAlso IsNumeric(theData("client_id")) Then .client_id = CInt(theData("client_id"))
            If Not IsDBNull(theData("FullName")) Then .fullName = CStr(theData("FullName"))
            If Not IsDBNull(theData("FirmName")) Then .firmName = CStr(theData("FirmName"))
            If Not IsDBNull(theData("Address1")) Then .address1 = CStr(theData("Address1"))
            If Not IsDBNull(theData("Address2")) Then .address2 = CStr(theData("Address2"))
            If Not IsDBNull(theData("City")) Then .city = CStr(theData("City"))
            If Not IsDBNull(theData("State")) Then .state = CStr(theData("State"))
            If Not IsDBNull(theData("StateFull")) Then .stateFull = CStr(theData("StateFull"))
            If Not IsDBNull(theData("County")) Then .county = CStr(theData("County"))
            If Not IsDBNull(theData("Zip")) Then .zip = CStr(theData("Zip"))
            If Not IsDBNull(theData("Phone")) Then .phone = CStr(theData("Phone"))
            If Not IsDBNull(theData("Fax")) Then .fax = CStr(theData("Fax"))
            If Not IsDBNull(theData("Email")) Then .email = CStr(theData("Email"))
            If Not IsDBNull(theData("BBONum")) Then .bboNum = CStr(theData("BBONum"))
        End With
        Return MyAttorney
    End Function

    ''' <summary>
    ''' Get attorney from database
    ''' </summary>
    Public Shared Function GetAttorney(ByVal theID As String) As Attorney
        Dim MyAttorney As New Attorney
        ' OrElse short-circuits, and IsNumeric is False for Nothing and for an empty string, so
        ' Length is never called on Nothing. Non-numeric input returns a blank attorney with id 0
        ' without touching the database.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then
            Return MyAttorney
        End If
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            ' theID is concatenated into the SQL only after the IsNumeric check above has passed.
            Using getItem As DbCommand = NewCommand("SELECT * FROM [glAttorneyInfo] WHERE id=" & theID)
                Try
                    Using itemReader As DbDataReader = getItem.ExecuteReader
                        ' Only the first matching row is read. With no row, or a connection that
                        ' is not Open, the caller gets the blank attorney, whose id of 0 is the
                        ' only sign nothing was found.
                        If itemReader.HasRows Then
                            itemReader.Read()
                            MyAttorney = LoadData(itemReader)
                        End If
                        itemReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single party:" & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return MyAttorney
    End Function

    ''' <summary>
    ''' Returns an untyped ArrayList of Attorney objects, one per table row in reader order, so
    ''' callers must cast each element. The list is empty when the table has no rows or the
    ''' connection is not Open.
    ''' </summary>
    Public Shared Function GetAttorneys() As ArrayList
        Dim returnArray As New ArrayList
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using getItems As DbCommand = NewCommand("SELECT * FROM [glAttorneyInfo]")
                Try
                    Using itemReader As DbDataReader = getItems.ExecuteReader
                        If itemReader.HasRows Then
                            ' Read advances before each LoadData call, so every row, including the
                            ' first, is loaded exactly once.
                            Do While itemReader.Read
                                Dim thisAttorney As Attorney = LoadData(itemReader)
                                returnArray.Add(thisAttorney)
                            Loop
                        End If
                        itemReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting attorneys:" & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return returnArray
    End Function

End Class
End Namespace
