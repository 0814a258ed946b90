' Holds one MTInfo row as three address groups: the unprefixed fields (F columns), the P-prefixed
' fields (P columns) and the a-prefixed fields (RQA columns) with a name, BBONum, firm, phone, fax
' and email. Every notifying setter raises PropertyChanged and sets hasChanged, and read-only
' properties turn each group into one-line, street, block and city-state-zip text. Save checks
' whether the id already has a row, then runs an UPDATE, or an INSERT followed by a query for the
' new id. SaveAsNew always inserts, and Delete removes the row by id. The shared loaders run a
' SELECT and build objects through LoadData, and each database call is wrapped in
' TL2Database.dbConnect and dbDisconnect, with writes inside a TransactionScope.
Imports System.Text
Imports System.Transactions

Namespace WorkersComp.MA
''' <summary>
''' Fulfils ICommonDB through Delete, Save and SaveAsNew, and INotifyPropertyChanged through
''' NotifyPropertyChanged, which every notifying setter below calls.
''' </summary>
Public Class MedicalTreatment
    Implements ICommonDB
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Becomes True through NotifyPropertyChanged whenever a notifying setter runs, and nothing in
    ''' this class sets it back to False, so callers must clear it themselves. Its own setter raises
    ''' no event. Objects built by LoadData pass through the setters, so they come back with this
    ''' already True whenever any column was non-null.
    ''' </summary>
    Public Property hasChanged As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(value As Boolean)
            m_hasChanged = value
        End Set
    End Property
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Key of the MTInfo row. It is 0 on a new object, Save looks the row up by it, and after any
    ''' insert it is overwritten with the id the database reports.
    ''' </summary>
    Public Property id As Long
        Get
            Return m_id
        End Get
        Set(ByVal value As Long)
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property
    Private m_id As Long
    Public Property name As String
        Get
            Return m_name
        End Get
        Set(value As String)
            m_name = value
            NotifyPropertyChanged("name")
        End Set
    End Property
    ''' <summary>
    ''' Starting at String.Empty rather than Nothing matters: GetHashCode and StreetAddress call
    ''' members on these strings directly, so they must never hold Nothing.
    ''' </summary>
    Private m_name As String = String.Empty
    Public Property address1 As String
        Get
            Return m_address1
        End Get
        Set(value As String)
            m_address1 = value
            NotifyPropertyChanged("address1")
            ' Also raises AddressString, because that read-only value is built from this field and
            ' a binding to it would otherwise keep showing the old text. The city, state and zip
            ' setters follow the same pattern.
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    Private m_address1 As String = String.Empty
    Public Property address2 As String
        Get
            Return m_address2
        End Get
        Set(value As String)
            m_address2 = value
            NotifyPropertyChanged("address2")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    Private m_address2 As String = String.Empty
    Public Property city As String
        Get
            Return m_city
        End Get
        Set(value As String)
            m_city = value
            NotifyPropertyChanged("city")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    Private m_city As String = String.Empty
    Public Property state As String
        Get
            Return m_state
        End Get
        Set(value As String)
            m_state = value
            NotifyPropertyChanged("state")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    Private m_state As String = String.Empty
    ''' <summary>
    ''' Not part of AddressString, so unlike state this setter raises only its own name. It is still
    ''' stored in the FStateFull column.
    ''' </summary>
    Public Property stateFull As String
        Get
            Return m_stateFull
        End Get
        Set(value As String)
            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
    Private m_stateFull As String = String.Empty
    Public Property zip As String
        Get
            Return m_zip
        End Get
        Set(value As String)
            m_zip = value
            NotifyPropertyChanged("zip")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    Private m_zip As String = String.Empty

    ''' <summary>
    ''' Unlike the unprefixed group, the P-prefixed setters notify only their own property name.
    ''' </summary>
    Public Property Pname As String
        Get
            Return m_Pname
        End Get
        Set(value As String)
            m_Pname = value
            NotifyPropertyChanged("Pname")
        End Set
    End Property
    Private m_Pname As String = String.Empty
    Public Property Paddress1 As String
        Get
            Return m_Paddress1
        End Get
        Set(value As String)
            m_Paddress1 = value
            NotifyPropertyChanged("Paddress1")
        End Set
    End Property
    Private m_Paddress1 As String = String.Empty
    Public Property Paddress2 As String
        Get
            Return m_Paddress2
        End Get
        Set(value As String)
            m_Paddress2 = value
            NotifyPropertyChanged("Paddress2")
        End Set
    End Property
    Private m_Paddress2 As String = String.Empty
    Public Property Pcity As String
        Get
            Return m_Pcity
        End Get
        Set(value As String)
            m_Pcity = value
            NotifyPropertyChanged("Pcity")
        End Set
    End Property
    Private m_Pcity As String = String.Empty
    Public Property Pstate As String
        Get
            Return m_Pstate
        End Get
        Set(value As String)
            m_Pstate = value
            NotifyPropertyChanged("Pstate")
        End Set
    End Property
    Private m_Pstate As String = String.Empty
    Public Property PstateFull As String
        Get
            Return m_PstateFull
        End Get
        Set(value As String)
            m_PstateFull = value
            NotifyPropertyChanged("PstateFull")
        End Set
    End Property
    Private m_PstateFull As String = String.Empty
    Public Property Pzip As String
        Get
            Return m_Pzip
        End Get
        Set(value As String)
            m_Pzip = value
            NotifyPropertyChanged("Pzip")
        End Set
    End Property
    Private m_Pzip As String = String.Empty

    ''' <summary>
    ''' Joins the non-empty parts of address1, address2, city and state with ", ", then adds zip
    ''' after a single space. For example, "12 Main St", "", "Springfield", "MA", "01101" gives "12
    ''' Main St, Springfield, MA 01101". If every part is empty, the result is "".
    ''' </summary>
    Public ReadOnly Property AddressString As String
        Get
            Dim ret As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then
                ret.Append(address1)
            End If

            If Not String.IsNullOrEmpty(address2) Then
                ' The length test keeps a separator from leading the text when earlier parts were
                ' empty. With only city "Lowell" and zip "01850" set, the result is "Lowell
                ' 01850".
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(address2)
            End If

            If Not String.IsNullOrEmpty(city) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(city)
            End If

            If Not String.IsNullOrEmpty(state) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(state)
            End If

            If Not String.IsNullOrEmpty(zip) Then
                If ret.Length > 0 Then
                    ret.Append(" ")
                End If
                ret.Append(zip)
            End If

            Return ret.ToString
        End Get
    End Property
    ''' <summary>
    ''' Uses the same joining rules as AddressString, applied to the P-prefixed fields.
    ''' </summary>
    Public ReadOnly Property PAddressString As String
        Get
            Dim ret As New StringBuilder
            If Not String.IsNullOrEmpty(Paddress1) Then
                ret.Append(Paddress1)
            End If

            If Not String.IsNullOrEmpty(Paddress2) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(Paddress2)
            End If

            If Not String.IsNullOrEmpty(Pcity) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(Pcity)
            End If

            If Not String.IsNullOrEmpty(Pstate) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(Pstate)
            End If

            If Not String.IsNullOrEmpty(Pzip) Then
                If ret.Length > 0 Then
                    ret.Append(" ")
                End If
                ret.Append(Pzip)
            End If

            Return ret.ToString
        End Get
    End Property
    ''' <summary>
    ''' Appends both lines unconditionally, because appending an empty string adds nothing. The ", "
    ''' goes in only when both lines are non-empty. For example, "" and "Suite 4" gives "Suite 4",
    ''' and "1 Elm St" and "Suite 4" gives "1 Elm St, Suite 4".
    ''' </summary>
    Public ReadOnly Property StreetAddress As String
        Get
            Dim ret As New StringBuilder
            ret.Append(address1)
            If ret.Length > 0 AndAlso address2.Length > 0 Then
                ret.Append(", ")
            End If
            ret.Append(address2)
            Return ret.ToString
        End Get
    End Property
    Public ReadOnly Property PStreetAddress As String
        Get
            Dim ret As New StringBuilder
            ret.Append(Paddress1)
            If ret.Length > 0 AndAlso Paddress2.Length > 0 Then
                ret.Append(", ")
            End If
            ret.Append(Paddress2)
            Return ret.ToString
        End Get
    End Property
    ''' <summary>
    ''' Builds a multi-line block separated by the vertical-tab character. Address1, address2 and
    ''' city each start a line, state and zip follow the city on its line, and empty parts produce
    ''' no line. For example, "1 Elm St", "", "Boston", "MA", "02101" gives "1 Elm St" + VT +
    ''' "Boston, MA 02101".
    ''' </summary>
    Public ReadOnly Property AddressBlock As String
        Get
            Dim ret As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then
                ret.Append(address1)
            End If

            If Not String.IsNullOrEmpty(address2) Then
                If ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(address2)
            End If

            If Not String.IsNullOrEmpty(city) Then
                If ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(city)
            End If

            If Not String.IsNullOrEmpty(state) Then
                ' When a city is present, state joins its line after ", ". Without a city, state
                ' starts a new line, or opens the block if nothing came before it.
                If Not String.IsNullOrEmpty(city) Then
                    ret.Append(", ")
                ElseIf ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(state)
            End If

            If Not String.IsNullOrEmpty(zip) Then
                ' The zip stays on the city/state line after a space when either city or state is
                ' non-empty. Otherwise it gets its own line. With address1 "PO Box 9" and only zip
                ' "02101" set, the result is "PO Box 9" + VT + "02101".
                If Not (String.IsNullOrEmpty(city) = True And String.IsNullOrEmpty(state) = True) Then
                    ret.Append(" ")
                ElseIf ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(zip)
            End If

            Return ret.ToString
        End Get
    End Property

    ''' <summary>
    ''' Uses the same block layout as AddressBlock, applied to the P-prefixed fields.
    ''' </summary>
    Public ReadOnly Property PAddressBlock As String
        Get
            Dim ret As New StringBuilder
            If Not String.IsNullOrEmpty(Paddress1) Then
                ret.Append(Paddress1)
            End If

            If Not String.IsNullOrEmpty(Paddress2) Then
                If ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(Paddress2)
            End If

            If Not String.IsNullOrEmpty(Pcity) Then
                If ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(Pcity)
            End If

            If Not String.IsNullOrEmpty(Pstate) Then
                If Not String.IsNullOrEmpty(Pcity) Then
                    ret.Append(", ")
                ElseIf ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(Pstate)
            End If

            If Not String.IsNullOrEmpty(Pzip) Then
                If Not (String.IsNullOrEmpty(Pcity) = True And String.IsNullOrEmpty(Pstate) = True) Then
                    ret.Append(" ")
                ElseIf ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(Pzip)
            End If

            Return ret.ToString
        End Get
    End Property

    ''' <summary>
    ''' Produces "City, ST ZIP" with missing parts and their separators dropped. Only state "MA" and
    ''' zip "02101" gives "MA 02101", and only city "Boston" gives "Boston".
    ''' </summary>
    Public ReadOnly Property CityStateZip As String
        Get
            Dim ret As New StringBuilder

            If Not String.IsNullOrEmpty(city) Then
                ret.Append(city)
            End If

            If Not String.IsNullOrEmpty(state) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(state)
            End If

            If Not String.IsNullOrEmpty(zip) Then
                If ret.Length > 0 Then
                    ret.Append(" ")
                End If
                ret.Append(zip)
            End If

            Return ret.ToString
        End Get
    End Property
    ''' <summary>
    ''' Uses the same city-state-zip rules as CityStateZip, applied to the P-prefixed fields.
    ''' </summary>
    Public ReadOnly Property PCityStateZip As String
        Get
            Dim ret As New StringBuilder

            If Not String.IsNullOrEmpty(Pcity) Then
                ret.Append(Pcity)
            End If

            If Not String.IsNullOrEmpty(Pstate) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(Pstate)
            End If

            If Not String.IsNullOrEmpty(Pzip) Then
                If ret.Length > 0 Then
                    ret.Append(" ")
                End If
                ret.Append(Pzip)
            End If

            Return ret.ToString
        End Get
    End Property


    ''' <summary>
    ''' The a-prefixed fields map to the RQA columns in the queries and LoadData. Their setters
    ''' notify only their own name, so no Attorney formatting property is raised when they change.
    ''' </summary>
    Public Property aFullName As String
        Get
            Return m_aFullName
        End Get
        Set(value As String)
            m_aFullName = value
            NotifyPropertyChanged("aFullName")
        End Set
    End Property
    Private m_aFullName As String = String.Empty

    Public Property aBBONum As String
        Get
            Return m_aBBONum
        End Get
        Set(value As String)
            m_aBBONum = value
            NotifyPropertyChanged("aBBONum")
        End Set
    End Property
    Private m_aBBONum As String = String.Empty

    Public Property aFirm As String
        Get
            Return m_aFirm
        End Get
        Set(value As String)
            m_aFirm = value
            NotifyPropertyChanged("aFirm")
        End Set
    End Property
    Private m_aFirm As String = String.Empty

    Public Property aAddress1 As String
        Get
            Return m_aAddress1
        End Get
        Set(value As String)
            m_aAddress1 = value
            NotifyPropertyChanged("aAddress1")
        End Set
    End Property
    Private m_aAddress1 As String = String.Empty

    Public Property aAddress2 As String
        Get
            Return m_aAddress2
        End Get
        Set(value As String)
            m_aAddress2 = value
            NotifyPropertyChanged("aAddress2")
        End Set
    End Property
    Private m_aAddress2 As String = String.Empty

    Public Property aCity As String
        Get
            Return m_aCity
        End Get
        Set(value As String)
            m_aCity = value
            NotifyPropertyChanged("aCity")
        End Set
    End Property
    Private m_aCity As String = String.Empty

    Public Property aState As String
        Get
            Return m_aState
        End Get
        Set(value As String)
            m_aState = value
            NotifyPropertyChanged("aState")
        End Set
    End Property
    Private m_aState As String = String.Empty

    Public Property aStateFull As String
        Get
            Return m_aStateFull
        End Get
        Set(value As String)
            m_aStateFull = value
            NotifyPropertyChanged("aStateFull")
        End Set
    End Property
    Private m_aStateFull As String = String.Empty

    Public Property aZip As String
        Get
            Return m_aZip
        End Get
        Set(value As String)
            m_aZip = value
            NotifyPropertyChanged("aZip")
        End Set
    End Property
    Private m_aZip As String = String.Empty

    Public Property aPhone As String
        Get
            Return m_aPhone
        End Get
        Set(value As String)
            m_aPhone = value
            NotifyPropertyChanged("aPhone")
        End Set
    End Property
    Private m_aPhone As String = String.Empty

    Public Property aFax As String
        Get
            Return m_aFax
        End Get
        Set(value As String)
            m_aFax = value
            NotifyPropertyChanged("aFax")
        End Set
    End Property
    Private m_aFax As String = String.Empty

    Public Property aEmail As String
        Get
            Return m_aEmail
        End Get
        Set(value As String)
            m_aEmail = value
            NotifyPropertyChanged("aEmail")
        End Set
    End Property
    Private m_aEmail As String = String.Empty

    ''' <summary>
    ''' Uses the same one-line rules as AddressString, applied to the a-prefixed address fields.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressString As String
        Get
            Dim ret As New StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then
                ret.Append(aAddress1)
            End If

            If Not String.IsNullOrEmpty(aAddress2) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(aAddress2)
            End If

            If Not String.IsNullOrEmpty(aCity) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(aCity)
            End If

            If Not String.IsNullOrEmpty(aState) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(aState)
            End If

            If Not String.IsNullOrEmpty(aZip) Then
                If ret.Length > 0 Then
                    ret.Append(" ")
                End If
                ret.Append(aZip)
            End If

            Return ret.ToString
        End Get
    End Property

    ''' <summary>
    ''' Uses the same rule as StreetAddress. The separator depends on aAddress2.Length, so aAddress2
    ''' must not hold Nothing.
    ''' </summary>
    Public ReadOnly Property AttorneyStreetAddress As String
        Get
            Dim ret As New StringBuilder
            ret.Append(aAddress1)
            If ret.Length > 0 AndAlso aAddress2.Length > 0 Then
                ret.Append(", ")
            End If
            ret.Append(aAddress2)
            Return ret.ToString
        End Get
    End Property

    ''' <summary>
    ''' Uses the same block layout as AddressBlock, applied to aAddress1, aAddress2, aCity, aState
    ''' and aZip.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressBlock As String
        Get
            Dim ret As New StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then
                ret.Append(aAddress1)
            End If

            If Not String.IsNullOrEmpty(aAddress2) Then
                If ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(aAddress2)
            End If

            If Not String.IsNullOrEmpty(aCity) Then
                If ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(aCity)
            End If

            If Not String.IsNullOrEmpty(aState) Then
                If Not String.IsNullOrEmpty(aCity) Then
                    ret.Append(", ")
                ElseIf ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(aState)
            End If

            If Not String.IsNullOrEmpty(aZip) Then
                If Not (String.IsNullOrEmpty(aCity) = True And String.IsNullOrEmpty(aState) = True) Then
                    ret.Append(" ")
                ElseIf ret.Length > 0 Then
                    ret.Append(CChar(vbVerticalTab))
                End If
                ret.Append(aZip)
            End If

            Return ret.ToString
        End Get
    End Property

    ''' <summary>
    ''' Uses the same city-state-zip rules as CityStateZip, applied to the a-prefixed fields.
    ''' </summary>
    Public ReadOnly Property AttorneyCityStateZip As String
        Get
            Dim ret As New StringBuilder

            If Not String.IsNullOrEmpty(aCity) Then
                ret.Append(aCity)
            End If

            If Not String.IsNullOrEmpty(aState) Then
                If ret.Length > 0 Then
                    ret.Append(", ")
                End If
                ret.Append(aState)
            End If

            If Not String.IsNullOrEmpty(aZip) Then
                If ret.Length > 0 Then
                    ret.Append(" ")
                End If
                ret.Append(aZip)
            End If

            Return ret.ToString
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every field, including m_hasChanged and the event's backing delegate.
    ''' Handlers subscribed to the original are therefore also subscribed to the copy, and both
    ''' objects share the same id until one of them is saved as new.
    ''' </summary>
    Public Function ShallowCopy() As MedicalTreatment
        Return CType(Me.MemberwiseClone(), MedicalTreatment)
    End Function

    ''' <summary>
    ''' Requires the exact same runtime type, so an instance of a derived class never equals a base
    ''' instance. It then compares every public instance property declared on that type by
    ''' reflection. This includes hasChanged and the read-only formatted strings, so two objects
    ''' with the same data but different hasChanged values are not equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        Else
            ' GetHashCode covers only id and the unprefixed fields, so a different hash proves
            ' inequality and skips the reflection work. Matching hashes still require the full
            ' property comparison.
            Dim myCode As Integer = Me.GetHashCode()
            Dim objCode As Integer = obj.GetHashCode()
            If Not myCode.Equals(objCode) Then
                Return False
            End If
            Dim pInfoMe As Reflection.PropertyInfo = Nothing
            Dim pInfoObj As Reflection.PropertyInfo = Nothing

            Dim myType As Type = Me.GetType()
            Dim objType As Type = obj.GetType()

            ' DeclaredOnly limits the list to properties written in this class, and because both
            ' types matched above, GetProperty on objType finds each one by name.
            Dim theProperties() As Reflection.PropertyInfo = myType.GetProperties(Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

            Dim Val As Boolean = False
            For Each p As Reflection.PropertyInfo In theProperties
                pInfoMe = p
                pInfoObj = objType.GetProperty(p.Name)
                Dim M As Object = pInfoMe.GetValue(Me, Nothing)
                Dim O As Object = pInfoObj.GetValue(obj, Nothing)
                ' If both values are present, they are compared with Equals, which means content
                ' equality for strings and value equality for the boxed Long and Boolean. If both
                ' are Nothing they count as equal, and if only one is Nothing the objects differ.
                If M IsNot Nothing And O IsNot Nothing Then
                    Val = M.Equals(O)
                ElseIf M Is Nothing And O Is Nothing Then
                    Val = True
                Else
                    Val = False
                End If
                If Not Val Then Return False
            Next
            ' Reached only after every declared property matched, so the returned value is True.
            Return Val
        End If
    End Function

    ''' <summary>
    ''' XORs the hash of id with the hashes of the seven unprefixed strings. The P- and a-prefixed
    ''' fields are left out, so objects that differ only there share a hash and Equals separates
    ''' them. Because the value is built from mutable fields, it changes whenever one of them is
    ''' set.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return id.GetHashCode Xor name.GetHashCode Xor address1.GetHashCode Xor address2.GetHashCode Xor city.GetHashCode Xor state.GetHashCode Xor stateFull.GetHashCode Xor zip.GetHashCode
    End Function

    ''' <summary>
    ''' Returns only name, so an entry with only Pname filled shows as empty text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function

    ''' <summary>
    ''' Deletes the stored item from the database
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        ' Runs a single DELETE keyed on id inside a TransactionScope. If no row has that id,
        ' nothing is removed and no error is raised.
        TL2Database.dbConnect()
        Using myScope As New TransactionScope
            Using mDeleteCmd As Data.Common.DbCommand = TL2Database.NewCommand("DELETE FROM [MTInfo] WHERE id=" & id)
                Try
                    mDeleteCmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' Logs the original exception, then rethrows it wrapped in a DataException
                    ' that includes the SQL text. Leaving the block this way skips
                    ' myScope.Complete, so the scope is disposed without committing.
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & mDeleteCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' Reached only after the DELETE succeeded, so the removal is committed when the scope
            ' is disposed.
            myScope.Complete()
        End Using
        TL2Database.dbDisconnect()
    End Sub

    ''' <summary>
    ''' Saves the specified entry to the database
    ''' </summary>
    ''' <remarks>Will Create a new entry if the ID is invalid or no entry with it exists,
    ''' otherwise will UPDATE the existing entry.</remarks>
    Public Sub Save() Implements ICommonDB.Save
        'NOTE: Make sure you update this function if you change ANY values!
        TL2Database.dbConnect()
        ' If dbConnect did not leave the connection open, Save does nothing apart from calling
        ' dbDisconnect. It raises no error and leaves id unchanged.
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using myScope As New TransactionScope
                Dim idFound As Boolean
                ' Checks only whether the row exists. An id with no matching row, such as the
                ' default 0 when no row has it, leads to the INSERT branch.
                Using getCmd As Data.Common.DbCommand = TL2Database.NewCommand("SELECT id FROM [MTInfo] WHERE id=" & id)
                    Try
                        Using getResults As Data.Common.DbDataReader = getCmd.ExecuteReader()
                            ' Only HasRows is read. The row's contents are ignored, because the
                            ' UPDATE overwrites every stored column anyway.
                            idFound = getResults.HasRows
                            getResults.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using

                ' An existing row gets all 26 data columns rewritten by MakeUpdateQuery. Otherwise
                ' a new row is inserted and its id is fetched.
                If idFound Then
                    Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(MakeUpdateQuery())
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery())
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using

                    ' Runs right after the INSERT inside the same scope and asks TL2Database for
                    ' the last-inserted id. The result is converted with CLng, and any failure is
                    ' logged and rethrown as a DataException.
                    Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText())
                        Try
                            ' Assigning through the property raises PropertyChanged("id") and sets
                            ' hasChanged, so an object that has just been inserted reports itself
                            ' as changed.
                            id = CLng(cmd.ExecuteScalar())
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' Reached only when every command succeeded. Any exception above leaves the scope
                ' uncompleted, so the insert or update is not committed.
                myScope.Complete()
            End Using
        End If
        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Saves the currently-selected item as a new entry
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        'NOTE: Make sure this function stays up-to-date!
        TL2Database.dbConnect()
        ' Always inserts, whatever the current id is. Afterwards this object carries the new row's
        ' id and no longer refers to the row it was loaded from, which stays in the table
        ' unchanged.
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using myScope As New TransactionScope
                Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery())
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using

                Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText())
                    Try
                        ' Replaces id through the setter, so PropertyChanged fires and hasChanged
                        ' becomes True, just as in Save.
                        id = CLng(cmd.ExecuteScalar)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using

                myScope.Complete()
            End Using
        End If
        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Raised by NotifyPropertyChanged with the name of the property that changed, or of the
    ''' derived AddressString.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises the event first and then sets hasChanged. Handlers therefore run while hasChanged
    ''' still holds its earlier value, and because hasChanged's own setter does not notify, no
    ''' recursion occurs.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        hasChanged = True
    End Sub

    ''' <summary>
    ''' Lists 26 columns with 26 values in matching order. id is left out so the database assigns
    ''' it. Every value goes through TL2Database.QuoteStringSQL. A new stored property must be added
    ''' here, in MakeUpdateQuery and in LoadData, all at the same position.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [MTInfo] (" & _
            "FName, " & _
            "FAddress1, " & _
            "FAddress2, " & _
            "FCity, " & _
            "FState, " & _
            "FStateFull, " & _
            "FZip, " & _
            "PName, " & _
            "PAddress1, " & _
            "PAddress2, " & _
            "PCity, " & _
            "PState, " & _
            "PStateFull, " & _
            "PZip, " & _
            "RQAFullName, " & _
            "RQABBONum, " & _
            "RQAFirm, " & _
            "RQAAddress1, " & _
            "RQAAddress2, " & _
            "RQACity, " & _
            "RQAState, " & _
            "RQAStateFull, " & _
            "RQAZip, " & _
            "RQAPhone, " & _
            "RQAFax, " & _
            "RQAemail) VALUES (" & _
            TL2Database.QuoteStringSQL(name) & ", " & _
            TL2Database.QuoteStringSQL(address1) & ", " & _
            TL2Database.QuoteStringSQL(address2) & ", " & _
            TL2Database.QuoteStringSQL(city) & ", " & _
            TL2Database.QuoteStringSQL(state) & ", " & _
            TL2Database.QuoteStringSQL(stateFull) & ", " & _
            TL2Database.QuoteStringSQL(zip) & ", " & _
            TL2Database.QuoteStringSQL(Pname) & ", " & _
            TL2Database.QuoteStringSQL(Paddress1) & ", " & _
            TL2Database.QuoteStringSQL(Paddress2) & ", " & _
            TL2Database.QuoteStringSQL(Pcity) & ", " & _
            TL2Database.QuoteStringSQL(Pstate) & ", " & _
            TL2Database.QuoteStringSQL(PstateFull) & ", " & _
            TL2Database.QuoteStringSQL(Pzip) & ", " & _
            TL2Database.QuoteStringSQL(aFullName) & ", " & _
            TL2Database.QuoteStringSQL(aBBONum) & ", " & _
            TL2Database.QuoteStringSQL(aFirm) & ", " & _
            TL2Database.QuoteStringSQL(aAddress1) & ", " & _
            TL2Database.QuoteStringSQL(aAddress2) & ", " & _
            TL2Database.QuoteStringSQL(aCity) & ", " & _
            TL2Database.QuoteStringSQL(aState) & ", " & _
            TL2Database.QuoteStringSQL(aStateFull) & ", " & _
            TL2Database.QuoteStringSQL(aZip) & ", " & _
            TL2Database.QuoteStringSQL(aPhone) & ", " & _
            TL2Database.QuoteStringSQL(aFax) & ", " & _
            TL2Database.QuoteStringSQL(aEmail) & ")"
    End Function

    ''' <summary>
    ''' Sets the same 26 columns as the insert, each from the same property. The WHERE clause
    ''' appends id without quotes because it is a Long, so the update affects only the row that Save
    ''' found.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [MTInfo] SET " & _
    "FName=" & TL2Database.QuoteStringSQL(name) & ", " & _
    "FAddress1=" & TL2Database.QuoteStringSQL(address1) & ", " & _
    "FAddress2=" & TL2Database.QuoteStringSQL(address2) & ", " & _
    "FCity=" & TL2Database.QuoteStringSQL(city) & ", " & _
    "FState=" & TL2Database.QuoteStringSQL(state) & ", " & _
    "FStateFull=" & TL2Database.QuoteStringSQL(stateFull) & ", " & _
    "FZip=" & TL2Database.QuoteStringSQL(zip) & ", " & _
    "PName=" & TL2Database.QuoteStringSQL(Pname) & ", " & _
    "PAddress1=" & TL2Database.QuoteStringSQL(Paddress1) & ", " & _
    "PAddress2=" & TL2Database.QuoteStringSQL(Paddress2) & ", " & _
    "PCity=" & TL2Database.QuoteStringSQL(Pcity) & ", " & _
    "PState=" & TL2Database.QuoteStringSQL(Pstate) & ", " & _
    "PStateFull=" & TL2Database.QuoteStringSQL(PstateFull) & ", " & _
    "PZip=" & TL2Database.QuoteStringSQL(Pzip) & ", " & _
    "RQAFullName=" & TL2Database.QuoteStringSQL(aFullName) & ", " & _
            "RQABBONum=" & TL2Database.QuoteStringSQL(aBBONum) & ", " & _
            "RQAFirm=" & TL2Database.QuoteStringSQL(aFirm) & ", " & _
            "RQAAddress1=" & TL2Database.QuoteStringSQL(aAddress1) & ", " & _
            "RQAAddress2=" & TL2Database.QuoteStringSQL(aAddress2) & ", " & _
            "RQACity=" & TL2Database.QuoteStringSQL(aCity) & ", " & _
            "RQAState=" & TL2Database.QuoteStringSQL(aState) & ", " & _
            "RQAStateFull=" & TL2Database.QuoteStringSQL(aStateFull) & ", " & _
            "RQAZip=" & TL2Database.QuoteStringSQL(aZip) & ", " & _
            "RQAPhone=" & TL2Database.QuoteStringSQL(aPhone) & ", " & _
            "RQAFax=" & TL2Database.QuoteStringSQL(aFax) & ", " & _
            "RQAemail=" & TL2Database.QuoteStringSQL(aEmail) & " WHERE id=" & id
    End Function

    ''' <summary>
    ''' Reads the current row of a reader on which the caller has already called Read. Each column
    ''' is looked up by name, so the SELECT must return all of them. A DBNull column is skipped,
    ''' leaving that field at String.Empty, or 0 for id. Values are assigned through the setters, so
    ''' the new object ends up with hasChanged True if any column had a value.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As Data.Common.DbDataReader) As MedicalTreatment
        Dim ret As New MedicalTreatment
        With ret
            If Not IsDBNull(theData("id")) Then
                .id = CLng(theData("id"))
            End If
            If Not IsDBNull(theData("FName")) Then
                .name = CStr(theData("FName"))
            End If
            If Not IsDBNull(theData("FAddress1")) Then
                .address1 = CStr(theData("FAddress1"))
            End If
            If Not IsDBNull(theData("FAddress2")) Then
                .address2 = CStr(theData("FAddress2"))
            End If
            If Not IsDBNull(theData("FCity")) Then
                .city = CStr(theData("FCity"))
            End If
            If Not IsDBNull(theData("FState")) Then
                .state = CStr(theData("FState"))
            End If
            If Not IsDBNull(theData("FStateFull")) Then
                .stateFull = CStr(theData("FStateFull"))
            End If
            If Not IsDBNull(theData("FZip")) Then
                .zip = CStr(theData("FZip"))
            End If
            If Not IsDBNull(theData("PName")) Then
                .Pname = CStr(theData("PName"))
            End If
            If Not IsDBNull(theData("PAddress1")) Then
                .Paddress1 = CStr(theData("PAddress1"))
            End If
            If Not IsDBNull(theData("PAddress2")) Then
                .Paddress2 = CStr(theData("PAddress2"))
            End If
            If Not IsDBNull(theData("PCity")) Then
                .Pcity = CStr(theData("PCity"))
            End If
            If Not IsDBNull(theData("PState")) Then
                .Pstate = CStr(theData("PState"))
            End If
            If Not IsDBNull(theData("PStateFull")) Then
                .PstateFull = CStr(theData("PStateFull"))
            End If
            If Not IsDBNull(theData("PZip")) Then
                .Pzip = CStr(theData("PZip"))
            End If
            If Not IsDBNull(theData("RQAFullName")) Then
                .aFullName = CStr(theData("RQAFullName"))
            End If
            If Not IsDBNull(theData("RQABBONum")) Then
                .aBBONum = CStr(theData("RQABBONum"))
            End If
            If Not IsDBNull(theData("RQAFirm")) Then
                .aFirm = CStr(theData("RQAFirm"))
            End If
            If Not IsDBNull(theData("RQAAddress1")) Then
                .aAddress1 = CStr(theData("RQAAddress1"))
            End If
            If Not IsDBNull(theData("RQAAddress2")) Then
                .aAddress2 = CStr(theData("RQAAddress2"))
            End If
            If Not IsDBNull(theData("RQACity")) Then
                .aCity = CStr(theData("RQACity"))
            End If
            If Not IsDBNull(theData("RQAState")) Then
                .aState = CStr(theData("RQAState"))
            End If
            If Not IsDBNull(theData("RQAStateFull")) Then
                .aStateFull = CStr(theData("RQAStateFull"))
            End If
            If Not IsDBNull(theData("RQAZip")) Then
                .aZip = CStr(theData("RQAZip"))
            End If
            If Not IsDBNull(theData("RQAPhone")) Then
                .aPhone = CStr(theData("RQAPhone"))
            End If
            If Not IsDBNull(theData("RQAFax")) Then
                .aFax = CStr(theData("RQAFax"))
            End If
            If Not IsDBNull(theData("RQAemail")) Then
                .aEmail = CStr(theData("RQAemail"))
            End If

        End With
        Return ret
    End Function

    ''' <summary>
    ''' Gets a copy of the specified item
    ''' </summary>
    ''' <param name="theID">the ID of the item to be retrieved</param>
    ''' <returns>A new, empty item if the specified item does not exist, otherwise the specified item</returns>
    Public Shared Function GetMedicalTreatment(ByVal theID As String) As MedicalTreatment
        ' The empty object returned for an invalid ID or a missing row has id 0 and every string
        ' set to String.Empty.
        Dim ret As New MedicalTreatment
        ' IsNumeric is tested first and returns False for Nothing, so the OrElse only reaches
        ' theID.Length with a non-null string. Only input that IsNumeric accepts is ever
        ' concatenated into the query.
        If Not (IsNumeric(theID) = True) OrElse theID.Length = 0 Then
            Return ret
        End If

        TL2Database.dbConnect()
        ' If the connection is not open, no query runs and the caller gets the empty object rather
        ' than an error.
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using getCmd As Data.Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [MTInfo] WHERE id=" & theID)
                Try
                    Using myResult As Data.Common.DbDataReader = getCmd.ExecuteReader
                        ' Only the first matching row is loaded. When there are no rows, ret stays
                        ' as the empty object created above.
                        If myResult.HasRows() = True Then
                            myResult.Read()
                            ret = LoadData(myResult)
                        End If
                        myResult.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' Errors from the query or from LoadData are logged and rethrown as a
                    ' DataException. Control then leaves the method before dbDisconnect is
                    ' reached.
                    Throw New DataException("Error getting Medical Treatment info: " & ex.Message, ex)
                End Try
            End Using
        End If
        TL2Database.dbDisconnect()

        Return ret
    End Function

    ''' <summary>
    ''' Returns an untyped ArrayList in which every element is a MedicalTreatment, in the order the
    ''' reader supplies the rows. The list is empty when the connection is not open or no row
    ''' matches.
    ''' </summary>
    Public Shared Function GetAllMedicalTreatments() As ArrayList
        Dim ret As New ArrayList

        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            ' Keeps rows where FName or PName has a positive length, so a row with both names
            ' empty is never listed. A NULL name contributes no match under SQL's NULL rules.
            Using getCmd As Data.Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [MTInfo] WHERE LEN(FName) > 0 OR LEN(PName) > 0")
                Try
                    Using myResult As Data.Common.DbDataReader = getCmd.ExecuteReader()
                        If myResult.HasRows() = True Then
                            ' Each Read advances to the next row, and LoadData builds a separate
                            ' object from it, so no element shares state with another.
                            Do While myResult.Read()
                                Dim theEntry As MedicalTreatment = LoadData(myResult)
                                ret.Add(theEntry)
                            Loop
                        End If
                        myResult.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        TL2Database.dbDisconnect()
        Return ret
    End Function
End Class
End Namespace
