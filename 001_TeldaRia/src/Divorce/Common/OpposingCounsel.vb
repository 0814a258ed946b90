' Holds one opposing counsel's contact record and maps it to and from rows of the
' OpposingCounselInfo table. Property setters raise PropertyChanged on every assignment, and the
' id and text setters also mark hasChanged when the value differs. LoadData builds a fresh object
' from a reader row and then clears that flag. Save looks for a row with the current id and either
' updates it or inserts a new row and reads the new id back into the object; SaveAsNew always
' inserts. Read-only properties format the address fields in several layouts, and ConvertTo copies
' the fields into attorney objects of other practice areas.
Imports TeldaRia.TLCommon
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection

Namespace Divorce.Common
''' <summary>Represents a single OpposingCounsel entity.</summary>
''' <remarks>
'''     ClassId:    OpposingCounsel
''' TableName:   OpposingCounselInfo
''' </remarks>
Public Class OpposingCounsel
    Implements ICommonDB, INotifyPropertyChanged, ICommonAttorney

#Region "Member Variables"
    ''' <summary>
    ''' Dirty flag backing hasChanged. Setters only ever raise it to True; LoadData is the only
    ''' place in this class that lowers it.
    ''' </summary>
    Dim m_hasChanged As Boolean
    ''' <summary>
    ''' Represents the database unique key value.
    ''' </summary>
    Private m_id As Long

    ''' <summary>
    ''' Saved as plain numbers. Unlike the text fields, assigning case_id or client_id never sets
    ''' hasChanged.
    ''' </summary>
    Private m_case_id As Integer
    Private m_client_id As Integer
    ''' <summary>
    ''' Every text field starts as String.Empty, so a new object formats to empty strings and hashes
    ''' without meeting a null string.
    ''' </summary>
    Private m_fullName As String = String.Empty
    Private m_bboNum As String = String.Empty
    Private m_firm As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_fax As String = String.Empty
    Private m_email As String = String.Empty

#End Region

#Region "Properties"
    ''' <summary>
    ''' Public so callers and LoadData can reset it after the object is brought in line with the
    ''' database.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Set(ByVal value As Boolean)
            m_hasChanged = value
        End Set
        Get
            Return m_hasChanged
        End Get
    End Property
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal Value As Long)
            ' The flag is only ever raised here, never lowered, so it stays True after a change is
            ' reverted. PropertyChanged is raised whether or not the value actually changed.
            If m_id = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_id = Value
            NotifyPropertyChanged("id")
        End Set
    End Property

    Public Property case_id() As Integer
        Get
            Return m_case_id
        End Get
        Set(ByVal Value As Integer)
            m_case_id = Value
            NotifyPropertyChanged("case_id")
        End Set
    End Property

    Public Property client_id() As Integer
        Get
            Return m_client_id
        End Get
        Set(ByVal Value As Integer)
            m_client_id = Value
            NotifyPropertyChanged("client_id")
        End Set
    End Property
    Public Property fullName() As String
        Get
            Return m_fullName
        End Get
        Set(ByVal Value As String)
            ' VB string "=" treats Nothing and "" as equal, so assigning Nothing over an empty
            ' name does not set hasChanged. The same holds for every text setter below.
            If m_fullName = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_fullName = Value
            NotifyPropertyChanged("fullName")
        End Set
    End Property
    Public Property bboNum() As String
        Get
            Return m_bboNum
        End Get
        Set(ByVal Value As String)
            If m_bboNum = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_bboNum = Value
            NotifyPropertyChanged("bboNum")
        End Set
    End Property
    Public Property firm() As String
        Get
            Return m_firm
        End Get
        Set(ByVal Value As String)
            If m_firm = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_firm = Value
            NotifyPropertyChanged("firm")
        End Set
    End Property
    Public Property address1() As String
        Get
            Return m_address1
        End Get
        Set(ByVal Value As String)
            If m_address1 = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_address1 = Value
            NotifyPropertyChanged("address1")
        End Set
    End Property
    Public Property address2() As String
        Get
            Return m_address2
        End Get
        Set(ByVal Value As String)
            If m_address2 = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_address2 = Value
            NotifyPropertyChanged("address2")
        End Set
    End Property
    Public Property city() As String
        Get
            Return m_city
        End Get
        Set(ByVal Value As String)
            If m_city = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_city = Value
            NotifyPropertyChanged("city")
        End Set
    End Property
    Public Property state() As String
        Get
            Return m_state
        End Get
        Set(ByVal Value As String)
            If m_state = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_state = Value
            NotifyPropertyChanged("state")
        End Set
    End Property
    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get
        Set(ByVal Value As String)
            If m_stateFull = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_stateFull = Value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
    Public Property zip() As String
        Get
            Return m_zip
        End Get
        Set(ByVal Value As String)
            If m_zip = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_zip = Value
            NotifyPropertyChanged("zip")
        End Set
    End Property
    Public Property phone() As String
        Get
            Return m_phone
        End Get
        Set(ByVal Value As String)
            If m_phone = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_phone = Value
            NotifyPropertyChanged("phone")
        End Set
    End Property
    Public Property fax() As String
        Get
            Return m_fax
        End Get
        Set(ByVal Value As String)
            If m_fax = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_fax = Value
            NotifyPropertyChanged("fax")
        End Set
    End Property
    Public Property email() As String
        Get
            Return m_email
        End Get
        Set(ByVal Value As String)
            If m_email = Value Then
                ' This is the same case - no change
            Else
                ' The index value has changed
                hasChanged = True
            End If
            m_email = Value
            NotifyPropertyChanged("email")
        End Set
    End Property

    ''' <summary>
    ''' Builds a one-line address, adding ", " before each non-empty part except zip, which gets a
    ''' single space. Example: address1 "1 Elm St", address2 empty, city "Springfield", state "MA",
    ''' zip "01101" gives "1 Elm St, Springfield, MA 01101".
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim sb As New System.Text.StringBuilder

            If Not String.IsNullOrEmpty(address1) Then sb.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If sb.Length > 0 Then sb.Append(" ")
                sb.Append(zip)
            End If

            Return sb.ToString

        End Get
    End Property

    ''' <summary>
    ''' Builds a multi-line address in which each line is joined to the previous one with
    ''' vbVerticalTab. Example: "1 Elm St" with city "Springfield", state "MA", zip "01101" gives "1
    ''' Elm St", then a vbVerticalTab, then "Springfield, MA 01101". With city empty it gives "1 Elm
    ''' St", then a vbVerticalTab, then "MA 01101".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim sb As New System.Text.StringBuilder

            If Not String.IsNullOrEmpty(address1) Then sb.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(address2)
            End If
            ' City always opens its own line when anything precedes it, so state and zip are the
            ' only parts that can share a line.
            If Not String.IsNullOrEmpty(city) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' State shares the city line. When city is empty, state starts a new line.
                If Not String.IsNullOrEmpty(city) Then sb.Append(", ") Else If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' Zip follows city or state after a space, for example "city, ST zip". When both
                ' are empty, zip starts a new line.
                If (Not String.IsNullOrEmpty(city)) Or (Not String.IsNullOrEmpty(state)) Then sb.Append(" ") Else If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(zip)
            End If

            Return sb.ToString

        End Get
    End Property

    ''' <summary>
    ''' Same layout as AddressBlock, with the firm name as the first line. It then adds the BBO
    ''' number, phone and email as labelled trailing lines. Fax and stateFull are not included.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressBlock() As String
        Get
            Dim sb As New System.Text.StringBuilder

            If Not String.IsNullOrEmpty(firm) Then sb.Append(firm)

            If Not String.IsNullOrEmpty(address1) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(address1)
            End If
            If Not String.IsNullOrEmpty(address2) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' State and zip placement follows the same rules as in AddressBlock, so both
                ' blocks lay out the city line identically.
                If Not String.IsNullOrEmpty(city) Then sb.Append(", ") Else If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If (Not String.IsNullOrEmpty(city)) Or (Not String.IsNullOrEmpty(state)) Then sb.Append(" ") Else If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append(zip)
            End If
            ' Each labelled line is added only when its field is non-empty, so missing values
            ' leave no blank line or bare label behind.
            If Not String.IsNullOrEmpty(bboNum) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append("BBO # ")
                sb.Append(bboNum)
            End If
            If Not String.IsNullOrEmpty(phone) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append("Phone: ")
                sb.Append(phone)
            End If
            If Not String.IsNullOrEmpty(email) Then
                If sb.Length > 0 Then sb.Append(vbVerticalTab)
                sb.Append("Email: ")
                sb.Append(email)
            End If

            Return sb.ToString

        End Get
    End Property

    ''' <summary>
    ''' Two-line street address. The vbVerticalTab is added only when both parts are non-empty, so a
    ''' lone address1 or a lone address2 comes back on its own with no separator.
    ''' </summary>
    Public ReadOnly Property StreetAddressBlock() As String
        Get
            Dim sb As New System.Text.StringBuilder

            sb.Append(address1)
            If (sb.Length > 0) AndAlso (address2.Length > 0) Then sb.Append(vbVerticalTab)
            sb.Append(address2)

            Return sb.ToString

        End Get
    End Property

    ''' <summary>
    ''' Same as StreetAddressBlock but joined with ", ", for example "1 Elm St, Suite 4".
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim sb As New System.Text.StringBuilder

            sb.Append(address1)
            If (sb.Length > 0) AndAlso (address2.Length > 0) Then sb.Append(", ")
            sb.Append(address2)

            Return sb.ToString

        End Get
    End Property

    ''' <summary>
    ''' Formats "city, ST zip" and skips empty parts with their separators. Example: city empty,
    ''' state "MA", zip "01101" gives "MA 01101", and zip alone gives "01101".
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim sb As New System.Text.StringBuilder

            If Not String.IsNullOrEmpty(city) Then sb.Append(city)
            If Not String.IsNullOrEmpty(state) Then
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If sb.Length > 0 Then sb.Append(" ")
                sb.Append(zip)
            End If

            Return sb.ToString

        End Get
    End Property

#End Region

#Region "New  /  Copy  /  Equals"

    ''' <summary>
    ''' Create a new copy of the current object.
    ''' </summary>
    Public Function ShallowCopy() As OpposingCounsel
        ' MemberwiseClone copies every field, including hasChanged and the PropertyChanged
        ' delegate field. The copy therefore starts with the same subscribers and the same id, so
        ' calling Save on it targets the same row.
        Return DirectCast(Me.MemberwiseClone(), OpposingCounsel)
    End Function

    ''' <summary>
    ''' Compares two items to see if they are the same.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Objects of a different runtime type, including subclasses, are never equal.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        ' A quick filter: objects whose id, fullName and bboNum hash differently are rejected
        ' before the reflection walk.
        Dim theObjectID As Integer = GetHashCode()
        If Not theObjectID.Equals(obj.GetHashCode) Then
            Return False
        End If
        Dim myType As Type = Me.GetType()
        Dim myObjectType As Type = obj.GetType()

        ' Get all public instance properties declared on this type
        Dim myProps() As PropertyInfo
        ' DeclaredOnly with Public Instance takes every public property declared here. That
        ' includes hasChanged and the read-only address formats, so two objects that differ only
        ' in their change flag compare unequal.
        myProps = myType.GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
        Dim result As Boolean = False
        For Each myProp As PropertyInfo In myProps
            ' For each property, does MyB also have that property?
            Dim myA_prop As PropertyInfo = myObjectType.GetProperty(myProp.Name)
            Dim myA_value As Object = myProp.GetValue(Me, Nothing)
            Dim myB_value As Object = myA_prop.GetValue(obj, Nothing)
            ' Two Nothing values count as equal, and exactly one Nothing counts as unequal.
            ' Otherwise the values' own Equals decides; strings compare by content.
            If myA_value IsNot Nothing And myB_value IsNot Nothing Then
                result = (myA_value.Equals(myB_value))
            ElseIf (myA_value Is Nothing And myB_value Is Nothing) Then
                result = True
            Else
                result = False
            End If
            ' Stops at the first mismatching property, so result holds the last comparison, which
            ' is True only if every property matched.
            If Not result Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Unique hashcode for this object.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' Combines the same three values in every call. Objects that Equals treats as equal
        ' therefore share a hash, because those properties are among the compared ones.
        Return id.GetHashCode Xor fullName.GetHashCode Xor bboNum.GetHashCode
    End Function

    ''' <summary>
    ''' This object as a string, useful for list boxes.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Lists and combo boxes show the counsel's full name.
        Return fullName
    End Function

#End Region

#Region "Database"
    ''' <summary>
    ''' Deletes this item from the database.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete

        ' Removes the row whose id matches this object. The object itself keeps its id and field
        ' values after the delete.
        dbConnect()

        ' The delete runs inside a TransactionScope; an exception leaves the scope without
        ' Complete, so the scope's work is not committed.
        Using scope As New Transactions.TransactionScope

            Using cmd As DbCommand = NewCommand("DELETE FROM [OpposingCounselInfo] WHERE id=" & id)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' The error is logged, then rethrown as a DataException whose message carries
                    ' the SQL text and the original message, with the original kept as the inner
                    ' exception.
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using

            ' Complete is reached only when ExecuteNonQuery succeeded.
            scope.Complete()

        End Using

        dbDisconnect()

    End Sub

    ''' <summary>
    ''' Saves this item as a new entry or updates it as needed.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save

        ' Chooses UPDATE or INSERT by checking whether a row with the current id exists. A new
        ' object has id 0, so the lookup searches for id=0 and normally falls through to the
        ' insert.
        dbConnect()
        ' When the connection did not open, nothing is saved and no error is raised; the object is
        ' left unchanged.
        If ConnectionState = ConnectionState.Open Then

            Using scope As New Transactions.TransactionScope

                Dim prevEntry As Boolean

                ' Only HasRows is read; the reader is closed before the next command is created on
                ' the same connection.
                Using checkCMD As DbCommand = NewCommand("SELECT id FROM [OpposingCounselInfo] WHERE id=" & id)
                    Try
                        Using theData As DbDataReader = checkCMD.ExecuteReader
                            prevEntry = theData.HasRows
                            theData.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using

                ' The insert and the read of the new id both happen inside the same transaction
                ' scope, so the id is read before Complete is called.
                If prevEntry Then
                    ' Update the data
                    Using cmd As DbCommand = NewCommand(MakeUpdateQuery)
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' New entry
                    Using cmd As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' Get the new ID
                    Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' Assigning through the id property raises PropertyChanged and sets
                            ' hasChanged when the value differs, for example when id moves from 0
                            ' to the new row number. The flag is not cleared afterwards.
                            id = CType(cmd.ExecuteScalar, Long)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' Reached only when every command succeeded; any exception above skips it.
                scope.Complete()

            End Using

        End If
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Saves this item as a new item, regardless if it is already in the database
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew

        ' Always inserts, even if a row with this id exists, then replaces id with the new row's
        ' id. The object now points at the copy, and the old row stays as it was.
        dbConnect()

        If ConnectionState = ConnectionState.Open Then

            Using scope As New Transactions.TransactionScope

                ' New entry
                Using cmd As DbCommand = NewCommand(MakeInsertQuery)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                ' Get the new ID
                Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        ' After this assignment, later Save calls update the new row rather than
                        ' the one the object was loaded from.
                        id = CType(cmd.ExecuteScalar, Long)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                    End Try
                End Using

                scope.Complete()

            End Using

        End If
        dbDisconnect()

    End Sub

#End Region

#Region "INotifyPropertyChanged Members"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised by every property setter, even when the new value equals the old one.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Converts this opposing counsel to one of the attorney classes of the other practice areas.
    ''' </summary>
    ''' <param name="theType">The class to convert to.</param>
    ''' <returns>A new object as type specified.</returns>
    ''' <exception cref="InvalidCastException">Thrown if the two classes are not compatible.</exception>
    Public Function ConvertTo(theType As System.Type) As Object Implements ICommonAttorney.ConvertTo

        ' Returns this same instance, not a copy, so changes to the result change this object.
        If theType Is GetType(OpposingCounsel) Then
            Return Me
        ElseIf theType Is GetType(TeldaRia.Criminal.MA.Attorney) Then
            ' This class names its fields differently: the name goes to nameFML and the BBO number
            ' to bbo. Only contact fields are copied, not id, case_id or client_id.
            Dim newAttorney As New TeldaRia.Criminal.MA.Attorney With {
                .bbo = bboNum,
                .nameFML = fullName,
                .firmName = firm,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .phone = phone,
                .fax = fax,
                .email = email}
            Return newAttorney

            ' ==========================================================
            ' Begin: TeldaRia.TLCommon.CommonAttorney
        ElseIf theType Is GetType(TLCommon.CommonAttorney) Then
            ' Only this branch copies case_id and client_id, splits the name into parts, and sets
            ' SourceObject back to this instance.
            Dim comAttorney As New TLCommon.CommonAttorney
            comAttorney.case_id = Me.case_id
            comAttorney.client_id = Me.client_id

            comAttorney.bbo = Me.bboNum

            ' Parse full name into parts
            Dim aryName() As String
            ' Splits on single spaces and drops empty entries, so runs of spaces and leading or
            ' trailing spaces do not create empty name parts.
            aryName = Me.fullName.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            If aryName.Length = 2 Then
                comAttorney.firstName = aryName(0)
                comAttorney.lastName = aryName(1)
            ElseIf aryName.Length = 3 Then
                comAttorney.firstName = aryName(0)
                comAttorney.middleName = aryName(1)
                comAttorney.lastName = aryName(2)
            ElseIf aryName.Length > 3 Then
                ' With four or more words, the first two become first and middle name and the rest
                ' are joined into the last name. Example: "Ann B de la Cruz" gives first "Ann",
                ' middle "B", last "de la Cruz".
                comAttorney.firstName = aryName(0)
                comAttorney.middleName = aryName(1)
                comAttorney.lastName = aryName(2)
                For i As Integer = 3 To aryName.Length - 1
                    comAttorney.lastName = comAttorney.lastName & " " & aryName(i)
                Next
            Else
                ' Zero or one word: the untrimmed fullName goes into firstName, and middleName and
                ' lastName are left as the new object set them.
                comAttorney.firstName = Me.fullName
            End If

            comAttorney.nameFML = Me.fullName
            comAttorney.firmName = Me.firm
            comAttorney.address1 = Me.address1
            comAttorney.address2 = Me.address2
            comAttorney.city = Me.city
            comAttorney.state = Me.state
            comAttorney.stateFull = Me.stateFull
            comAttorney.zip = Me.zip
            comAttorney.phone = Me.phone
            comAttorney.fax = Me.fax
            comAttorney.email = Me.email

            ' Set the source object
            comAttorney.SourceObject = Me

            ' nameFML keeps the original full string, so the name is preserved even when the split
            ' above gave only a first name.
            Return comAttorney

            ' ==========================================================
            ' Begin: General Litigation

        ElseIf theType Is GetType(TeldaRia.GenLit.MA.Attorney) Then
            ' The GenLit, Personal Injury, Probate and Real Estate branches share one mapping with
            ' fullName, bboNum and firmName. None of them copies the case or client ids.
            Dim GLattorney As New TeldaRia.GenLit.MA.Attorney With {
                .bboNum = Me.bboNum,
                .fullName = Me.fullName,
                .firmName = Me.firm,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip,
                .phone = Me.phone,
                .fax = Me.fax,
                .email = Me.email}
            Return GLattorney

            ' ==========================================================
            ' Begin: Personal Injury

        ElseIf theType Is GetType(TeldaRia.PersonalInjury.MA.Attorney) Then
            Dim PIattorney As New TeldaRia.PersonalInjury.MA.Attorney With {
                .bboNum = Me.bboNum,
                .fullName = Me.fullName,
                .firmName = Me.firm,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip,
                .phone = Me.phone,
                .fax = Me.fax,
                .email = Me.email}
            Return PIattorney

            ' ===============================================================
            ' Begin: Probate

        ElseIf theType Is GetType(TeldaRia.Probate.Common.Attorney) Then
            Dim PCattorney As New TeldaRia.Probate.Common.Attorney With {
                .bboNum = Me.bboNum,
                .fullName = Me.fullName,
                .firmName = Me.firm,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip,
                .phone = Me.phone,
                .fax = Me.fax,
                .email = Me.email}
            Return PCattorney

            ' ===============================================================
            ' Begin: Real Estate

        ElseIf theType Is GetType(TeldaRia.RealEstate.Common.Attorney) Then
            Dim REattorney As New TeldaRia.RealEstate.Common.Attorney With {
                .bboNum = Me.bboNum,
                .fullName = Me.fullName,
                .firmName = Me.firm,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip,
                .phone = Me.phone,
                .fax = Me.fax,
                .email = Me.email}
            Return REattorney

        Else
            ' Any other target type, including one not listed here, ends in InvalidCastException
            ' naming both types.
            Throw New InvalidCastException("Attorney of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
        End If


    End Function

#End Region

#Region "Make Queries"

    ''' <summary>
    ''' Lists columns and values in the same order, so a column added on one side must be added at
    ''' the same position on the other. id is left out, and the callers read it back afterwards with
    ''' GetLastRowIDQueryText.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("INSERT INTO [OpposingCounselInfo] (")
        sb.Append("case_id, ")
        sb.Append("client_id, ")
        sb.Append("FullName, ")
        sb.Append("BBONum, ")
        sb.Append("Firm, ")
        sb.Append("Address1, ")
        sb.Append("Address2, ")
        sb.Append("City, ")
        sb.Append("State, ")
        sb.Append("StateFull, ")
        sb.Append("Zip, ")
        sb.Append("Phone, ")
        sb.Append("Fax, ")
        sb.Append("Email")
        sb.Append(") VALUES (")
        ' The integer ids are appended as bare numbers, while every text field goes through
        ' QuoteStringSQL.
        sb.Append(case_id)
        sb.Append(", ")
        sb.Append(client_id)
        sb.Append(", ")
        sb.Append(QuoteStringSQL(fullName))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(bboNum))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(firm))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(address1))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(address2))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(city))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(state))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(stateFull))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(zip))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(phone))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(fax))
        sb.Append(", ")
        sb.Append(QuoteStringSQL(email))
        sb.Append(")")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Writes every column, not just the changed ones, and matches the row by the current id.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("UPDATE [OpposingCounselInfo] SET ")
        sb.Append("case_id=")
        sb.Append(case_id)
        sb.Append(", client_id=")
        sb.Append(client_id)
        sb.Append(", FullName=")
        sb.Append(QuoteStringSQL(fullName))
        sb.Append(", BBONum=")
        sb.Append(QuoteStringSQL(bboNum))
        sb.Append(", Firm=")
        sb.Append(QuoteStringSQL(firm))
        sb.Append(", Address1=")
        sb.Append(QuoteStringSQL(address1))
        sb.Append(", Address2=")
        sb.Append(QuoteStringSQL(address2))
        sb.Append(", City=")
        sb.Append(QuoteStringSQL(city))
        sb.Append(", State=")
        sb.Append(QuoteStringSQL(state))
        sb.Append(", StateFull=")
        sb.Append(QuoteStringSQL(stateFull))
        sb.Append(", Zip=")
        sb.Append(QuoteStringSQL(zip))
        sb.Append(", Phone=")
        sb.Append(QuoteStringSQL(phone))
        sb.Append(", Fax=")
        sb.Append(QuoteStringSQL(fax))
        sb.Append(", Email=")
        sb.Append(QuoteStringSQL(email))
        ' If no row has this id, the UPDATE affects nothing and raises no error. Save avoids that
        ' case by checking for the row first.
        sb.Append(" WHERE id=")
        sb.Append(id)
        Return sb.ToString
    End Function

#End Region

#Region "Private Shared Load methods"

    ''' <summary>
    ''' Loads a single OpposingCounsel object from the given DataReader.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As OpposingCounsel
        ' Expects the reader to be positioned on a row that has every column named below; a
        ' missing column makes the Item lookup fail. A NULL column leaves that field at its
        ' default.
        Dim newData As New OpposingCounsel
        With newData
            If Not IsDBNull(theData.Item("ID")) Then .id = CType(theData.Item("ID"), Long)
            ' The two ids also require a numeric value, so a non-numeric entry leaves the field at
            ' 0 instead of failing the cast.
            If Not IsDBNull(theData.Item("case_id")) AndAlso IsNumeric(theData.Item("case_id")) Then .case_id = CType(theData.Item("case_id"), Integer)
            If Not IsDBNull(theData.Item("client_id")) AndAlso IsNumeric(theData.Item("client_id")) Then .client_id = CType(theData.Item("client_id"), Integer)
            If Not IsDBNull(theData.Item("FullName")) Then .fullName = CType(theData.Item("FullName"), String)
            If Not IsDBNull(theData.Item("BBONum")) Then .bboNum = CType(theData.Item("BBONum"), String)
            If Not IsDBNull(theData.Item("Firm")) Then .firm = CType(theData.Item("Firm"), String)
            If Not IsDBNull(theData.Item("Address1")) Then .address1 = CType(theData.Item("Address1"), String)
            If Not IsDBNull(theData.Item("Address2")) Then .address2 = CType(theData.Item("Address2"), String)
            If Not IsDBNull(theData.Item("City")) Then .city = CType(theData.Item("City"), String)
            If Not IsDBNull(theData.Item("State")) Then .state = CType(theData.Item("State"), String)
            If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CType(theData.Item("StateFull"), String)
            If Not IsDBNull(theData.Item("Zip")) Then .zip = CType(theData.Item("Zip"), String)
            If Not IsDBNull(theData.Item("Phone")) Then .phone = CType(theData.Item("Phone"), String)
            If Not IsDBNull(theData.Item("Fax")) Then .fax = CType(theData.Item("Fax"), String)
            If Not IsDBNull(theData.Item("Email")) Then .email = CType(theData.Item("Email"), String)
        End With
        ' The setters above raised hasChanged for every differing value, so it is cleared here to
        ' mark the object as matching the stored row.
        newData.hasChanged = False
        Return newData
    End Function

#End Region

#Region "Shared Get and Search Methods"

    ''' <summary>
    ''' Gets a single person from the database.
    ''' </summary>
    Public Shared Function GetOpposingCounsel(ByVal theID As String) As OpposingCounsel

        ' The fallback for bad input and for no matching row is a blank object with id 0. Callers
        ' cannot tell this apart from a failed lookup except by that id.
        Dim result As New OpposingCounsel

        ' IsNumeric also rejects Nothing and "", so the length test is only reached for numeric
        ' strings.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return result

        dbConnect()

        If ConnectionState = ConnectionState.Open Then
            ' theID has already passed IsNumeric before it is concatenated into the query.
            Using cmd As DbCommand = NewCommand("SELECT * FROM [OpposingCounselInfo] WHERE id=" & theID)
                Try
                    Using theData As DbDataReader = cmd.ExecuteReader
                        ' Only the first returned row is loaded; any others are ignored.
                        If theData.HasRows Then
                            theData.Read()
                            result = LoadData(theData)
                        End If
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single opposing counsel: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()

        Return result

    End Function

    ''' <summary>
    ''' Gets all existing opposing counsel
    ''' </summary>
    Public Shared Function GetOpposingCounsel() As ArrayList

        ' The function name serves as the result variable, so an empty ArrayList comes back when
        ' the connection is not open or the table is empty.
        GetOpposingCounsel = New ArrayList

        dbConnect()

        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT * FROM [OpposingCounselInfo]")
                Try
                    Using theData As DbDataReader = cmd.ExecuteReader
                        If theData.HasRows Then
                            ' Each row becomes its own OpposingCounsel with hasChanged cleared,
                            ' added in the order the reader returns rows, since the query has no
                            ' ORDER BY.
                            While theData.Read
                                Dim nextClient As OpposingCounsel = LoadData(theData)
                                GetOpposingCounsel.Add(nextClient)
                            End While
                        End If
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting all opposing counsel: " & ex.Message, ex)
                End Try
            End Using
        End If
        ' On an exception the DataException is thrown before this line is reached.
        dbDisconnect()

    End Function

#End Region

End Class
End Namespace
