' Holds one vocational rehabilitation provider record for a case, stores it in the VRInfo table,
' and converts it into the other party types used across the program. Every editable property
' setter stores its value and then calls NotifyPropertyChanged, which raises PropertyChanged and
' sets the hasChanged dirty flag. Save looks up the current id and then runs either an UPDATE or
' an INSERT, each built by joining quoted field values into SQL text. After an INSERT it reads the
' new key back into id; SaveAsNew always inserts. The shared readers GetVRInfo and GetAllVRInfo
' run a SELECT, turn each row into an object through LoadData, and bracket the work with dbConnect
' and dbDisconnect, as the write methods do.
Imports System.Text
Imports System.Data.Common
Imports TeldaRia.TL2Database
Imports TeldaRia.TLCommon
Imports System.Transactions

Namespace WorkersComp.MA
Public Class VocationalRehabilitation
    Implements ICommonDB
    Implements System.ComponentModel.INotifyPropertyChanged
    Implements ICommonParty

#Region " Fields and Properties "
    ''' <summary>
    ''' Dirty flag, set by NotifyPropertyChanged on every property change. Objects built by LoadData
    ''' pass through the setters, so they also come back with the flag True.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Zero for an object that has never been saved. Save (after an insert) and SaveAsNew overwrite
    ''' it with the key read back from the database, and Delete and MakeUpdateQuery use it to find
    ''' the row.
    ''' </summary>
    Private m_id As Long
    ''' <summary>
    ''' Written to the case_id column on every insert and update, and copied into CommonParty by
    ''' ConvertTo. It is not part of GetHashCode.
    ''' </summary>
    Private m_case_id As Integer
    ''' <summary>
    ''' The string fields start as String.Empty rather than Nothing. GetHashCode and StreetAddress
    ''' call members on them directly and depend on that, so assigning Nothing through a setter
    ''' breaks those two members.
    ''' </summary>
    Private m_name As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_goal As String = String.Empty
    Private m_dotCode As String = String.Empty
    Private m_specialist As String = String.Empty
    Private m_counselor As String = String.Empty
    ''' <summary>
    ''' Kept as plain text. It goes to the database quoted like every other string and is read back
    ''' with a String cast, so no date parsing or formatting happens here.
    ''' </summary>
    Private m_referralDate As String = String.Empty

    ''' <summary>
    ''' The setter does not call NotifyPropertyChanged. That keeps NotifyPropertyChanged, which
    ''' assigns this property, from recursing into itself, and it means clearing the flag raises no
    ''' PropertyChanged event.
    ''' </summary>
    Public Property hasChanged As Boolean
        Get
            Return Me.m_hasChanged
        End Get
        Set(ByVal value As Boolean)
            Me.m_hasChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the id, including the assignment Save makes after an insert, counts as a change and
    ''' marks the object dirty.
    ''' </summary>
    Public Property id As Long
        Get
            Return Me.m_id
        End Get
        Set(ByVal value As Long)
            Me.m_id = value
            Me.NotifyPropertyChanged("id")
        End Set
    End Property

    Public Property case_id As Integer
        Get
            Return Me.m_case_id
        End Get
        Set(ByVal value As Integer)
            Me.m_case_id = value
            Me.NotifyPropertyChanged("case_id")
        End Set
    End Property

    Public Property name As String
        Get
            Return Me.m_name
        End Get
        Set(ByVal value As String)
            Me.m_name = value
            Me.NotifyPropertyChanged("name")
        End Set
    End Property

    Public Property address1 As String
        Get
            Return Me.m_address1
        End Get
        Set(ByVal value As String)
            ' AddressString is computed from this field, so bound listeners are also told that it
            ' changed. The same second notification appears in the address2, city, state and zip
            ' setters.
            Me.m_address1 = value
            Me.NotifyPropertyChanged("address1")
            Me.NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property address2 As String
        Get
            Return Me.m_address2
        End Get
        Set(ByVal value As String)
            Me.m_address2 = value
            Me.NotifyPropertyChanged("address2")
            Me.NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property city As String
        Get
            Return Me.m_city
        End Get
        Set(ByVal value As String)
            Me.m_city = value
            Me.NotifyPropertyChanged("city")
            Me.NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property state As String
        Get
            Return Me.m_state
        End Get
        Set(ByVal value As String)
            Me.m_state = value
            Me.NotifyPropertyChanged("state")
            Me.NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property stateFull As String
        Get
            Return Me.m_stateFull
        End Get
        Set(ByVal value As String)
            ' No AddressString notification here, because AddressString does not read stateFull.
            Me.m_stateFull = value
            Me.NotifyPropertyChanged("stateFull")
        End Set
    End Property

    Public Property zip As String
        Get
            Return Me.m_zip
        End Get
        Set(ByVal value As String)
            Me.m_zip = value
            Me.NotifyPropertyChanged("zip")
            Me.NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property phone As String
        Get
            Return Me.m_phone
        End Get
        Set(ByVal value As String)
            Me.m_phone = value
            Me.NotifyPropertyChanged("phone")
        End Set
    End Property

    Public Property goal As String
        Get
            Return Me.m_goal
        End Get
        Set(ByVal value As String)
            Me.m_goal = value
            Me.NotifyPropertyChanged("goal")
        End Set
    End Property

    Public Property dotCode As String
        Get
            Return Me.m_dotCode
        End Get
        Set(ByVal value As String)
            Me.m_dotCode = value
            Me.NotifyPropertyChanged("dotCode")
        End Set
    End Property

    Public Property specialist As String
        Get
            Return Me.m_specialist
        End Get
        Set(ByVal value As String)
            Me.m_specialist = value
            Me.NotifyPropertyChanged("specialist")
        End Set
    End Property

    Public Property counselor As String
        Get
            Return Me.m_counselor
        End Get
        Set(ByVal value As String)
            Me.m_counselor = value
            Me.NotifyPropertyChanged("counselor")
        End Set
    End Property

    Public Property referralDate As String
        Get
            Return Me.m_referralDate
        End Get
        Set(ByVal value As String)
            Me.m_referralDate = value
            Me.NotifyPropertyChanged("referralDate")
        End Set
    End Property

#Region " Read-Only Properties "
    ''' <summary>
    ''' Returns a string that consists of as much of the address as is available.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AddressString As String
        Get
            ' Each non-empty part is appended, and a separator is added only when something is
            ' already in the buffer. The empty parts therefore leave no stray commas. For example,
            ' address1 "12 Main St", address2 "", city "Springfield", state "MA" and zip "01101"
            ' give "12 Main St, Springfield, MA 01101". All parts empty give "".
            Dim adr As New StringBuilder
            If Not String.IsNullOrEmpty(Me.address1) Then adr.Append(Me.address1)
            If Not String.IsNullOrEmpty(Me.address2) Then
                If adr.Length > 0 Then adr.Append(", ")
                adr.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(Me.city) Then
                If adr.Length > 0 Then adr.Append(", ")
                adr.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                If adr.Length > 0 Then adr.Append(", ")
                adr.Append(Me.state)
            End If
            ' The zip follows with a space instead of a comma. With only a zip present it is
            ' returned alone, with no leading space.
            If Not String.IsNullOrEmpty(Me.zip) Then
                If adr.Length > 0 Then adr.Append(" ")
                adr.Append(Me.zip)
            End If
            Return adr.ToString
        End Get
    End Property

    Public ReadOnly Property StreetAddress As String
        Get
            ' Unlike the other address builders, this appends both lines without an emptiness
            ' check. StringBuilder.Append adds nothing for an empty string, but address2.Length
            ' needs address2 to be non-Nothing.
            Dim adr As New StringBuilder
            adr.Append(Me.address1)
            ' The comma goes in only when both lines have text. Address1 "" with address2 "Suite
            ' 4" gives just "Suite 4".
            If adr.Length > 0 AndAlso Me.address2.Length > 0 Then adr.Append(", ")
            adr.Append(Me.address2)
            Return adr.ToString
        End Get
    End Property

    Public ReadOnly Property AddressBlock As String
        Get
            ' Builds a multi-line block that uses ControlChars.VerticalTab as the line break. Each
            ' street line gets its own line, and city, state and zip share the last line.
            Dim tmp As New StringBuilder
            If Not String.IsNullOrEmpty(Me.address1) Then tmp.Append(Me.address1)
            If Not String.IsNullOrEmpty(Me.address2) Then
                If tmp.Length > 0 Then tmp.Append(ControlChars.VerticalTab)
                tmp.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tmp.Length > 0 Then tmp.Append(ControlChars.VerticalTab)
                tmp.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                ' State joins the city on its line with ", ". Without a city, state starts a new
                ' line if anything comes before it. For example, address1 "12 Main St", city "",
                ' state "MA" and zip "01101" give "12 Main St", a vertical tab, then "MA 01101".
                If Not String.IsNullOrEmpty(Me.city) Then
                    tmp.Append(", ")
                ElseIf tmp.Length > 0 Then
                    tmp.Append(ControlChars.VerticalTab)
                End If
                tmp.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                ' The zip stays on the city/state line after a space when either of those exists;
                ' otherwise it starts its own line. Or evaluates both tests, which here has no
                ' side effects.
                If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
                    tmp.Append(" ")
                ElseIf tmp.Length > 0 Then
                    tmp.Append(ControlChars.VerticalTab)
                End If
                tmp.Append(Me.zip)
            End If
            Return tmp.ToString
        End Get
    End Property

    Public ReadOnly Property CityStateZip As String
        Get
            ' Produces the same last line as AddressBlock, using the same separators: city
            ' "Springfield", state "" and zip "01101" give "Springfield 01101".
            Dim tmp As New StringBuilder
            If Not String.IsNullOrEmpty(Me.city) Then tmp.Append(Me.city)
            If Not String.IsNullOrEmpty(Me.state) Then
                If tmp.Length > 0 Then tmp.Append(", ")
                tmp.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                If tmp.Length > 0 Then tmp.Append(" ")
                tmp.Append(Me.zip)
            End If
            Return tmp.ToString
        End Get
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Duplicates the record, but not as a reference.
    ''' <strong>NOTE</strong>: Does NOT alter the <c>id</c>. The duplicate record
    ''' has the same id as the original.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShallowCopy() As VocationalRehabilitation
        ' MemberwiseClone copies every field, including m_id and m_hasChanged. Calling Save on the
        ' copy therefore updates the original's row, while SaveAsNew stores the copy as a separate
        ' row. The PropertyChanged delegate field is copied as well, so handlers attached to the
        ' original also receive the copy's notifications.
        Return CType(Me.MemberwiseClone, VocationalRehabilitation)
    End Function

    ''' <summary>
    ''' Checks to see if the object is value-equal to the current instance.
    ''' </summary>
    ''' <param name="obj">The obj.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' The type test is exact. A subclass instance is never equal to a base instance, and the
        ' reverse holds too.
        If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then Return False
        ' If the hashcodes are different, it's impossible for the two objects
        ' to be the same.
        If Not GetHashCode.Equals(obj.GetHashCode) Then Return False
        ' Because other has the same type, other.GetProperty always finds the matching property,
        ' so otherProp cannot be Nothing here.
        Dim t As Type = Me.GetType
        Dim other As Type = obj.GetType
        ' DeclaredOnly with Public and Instance covers every public property of this class,
        ' including hasChanged and the read-only address strings. Two records with identical data
        ' compare unequal when only one of them is marked dirty.
        Dim props As Reflection.PropertyInfo() = _
            t.GetProperties(Reflection.BindingFlags.Public Or _
                            Reflection.BindingFlags.Instance Or _
                            Reflection.BindingFlags.DeclaredOnly)
        Dim result As Boolean = False
        ' Properties are compared in turn, and the loop stops at the first mismatch. Two Nothing
        ' values count as equal, and one Nothing paired with a value counts as unequal.
        For Each propInfo As Reflection.PropertyInfo In props
            Dim otherProp As Reflection.PropertyInfo = other.GetProperty(propInfo.Name)
            Dim thisValue As Object = propInfo.GetValue(Me, Nothing)
            Dim otherValue As Object = otherProp.GetValue(obj, Nothing)
            If thisValue IsNot Nothing And otherValue IsNot Nothing Then
                result = thisValue.Equals(otherValue)
            ElseIf thisValue Is Nothing And otherValue Is Nothing Then
                result = True
            Else
                result = False
            End If
            If Not result Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Serves as a hash function for a particular type.
    ''' </summary>
    ''' <returns>
    ''' A hash code for the current <see cref="T:System.Object"></see>.
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function GetHashCode() As Integer
        ' XORs the hashes of id and the name, address and phone strings. case_id, goal, dotCode,
        ' specialist, counselor and referralDate are left out, so records that differ only in
        ' those collide, and Equals then tells them apart by reflection. XOR cancels equal terms,
        ' so the hashes of equal address1 and address2 strings remove each other. The value
        ' changes whenever a hashed property changes, so an instance edited while held as a key in
        ' a hashed collection can no longer be found.
        Return _
            Me.id.GetHashCode Xor _
            Me.name.GetHashCode Xor _
            Me.address1.GetHashCode Xor _
            Me.address2.GetHashCode Xor _
            Me.city.GetHashCode Xor _
            Me.state.GetHashCode Xor _
            Me.stateFull.GetHashCode Xor _
            Me.zip.GetHashCode Xor _
            Me.phone.GetHashCode
    End Function

    ''' <summary>
    ''' Returns a <see cref="T:System.String"></see> that represents the current <see cref="T:System.Object"></see>.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="T:System.String"></see> that represents the current <see cref="T:System.Object"></see>.
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' Returns only the name, which is String.Empty for a new or unnamed record.
        Return Me.name
    End Function

#Region " Public Methods "
    ''' <summary>
    ''' Deletes a Vocational Rehabilitation Provider from the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Delete() Implements ICommonDB.Delete
        ' Unlike Save, this does not check ConnectionState before running the command.
        dbConnect()
        Using ts As New TransactionScope
            ' The numeric id is concatenated straight into the statement. An id of zero normally
            ' matches no row, and the command then succeeds with nothing deleted.
            Using cmd As DbCommand = NewCommand("DELETE FROM [VRInfo] WHERE id=" & Me.id)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' The failure is logged and rethrown with the SQL text attached. Because of
                    ' the throw, ts.Complete is never reached, and disposing the scope rolls the
                    ' transaction back.
                    Throw New DataException(My.Application.Info.ProductName & _
                                            " could not delete this item. The command was:" & vbNewLine & _
                                            cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' Delete leaves id and hasChanged as they were. A later Save on this object finds no
            ' row and therefore inserts it again under a new key.
            ts.Complete()
        End Using
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Saves the Vocational Rehabilitation Provider to the database. If the object has an ID, the method
    ''' will first verify that a record with that ID exists in the table. If so, it will update. If not, it will
    ''' insert (because the object was probably copied from another and then had its ID removed). If the object
    ''' has a 0 ID, the method will simply insert the record in the database. In all cases, a primary key is
    ''' obtained from the database and assigned to the object, so subsequent saves will update rather than insert.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Save() Implements ICommonDB.Save
        ' If the connection did not open, the method returns quietly. Nothing is written and id
        ' keeps its value.
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                ' First, we need to see if this record even exists
                Dim recordFound As Boolean
                ' The existence check decides between update and insert. If a record loaded with
                ' id 17 has since lost its row, the check finds nothing and Save inserts it again,
                ' replacing 17 with the new key.
                Using cmd As DbCommand = NewCommand("SELECT id FROM [VRInfo] WHERE id=" & Me.id)
                    Try
                        Using dr As DbDataReader = cmd.ExecuteReader
                            ' Only HasRows matters; the selected id value itself is never read.
                            recordFound = dr.HasRows
                            dr.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using
                ' When the row exists, the id stays the same and no key is read back.
                If recordFound Then
                    ' Found the record in the database
                    Using cmd As DbCommand = NewCommand(MakeUpdateQuery())
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & _
                                                    " could not save this item. The command was:" & vbNewLine & _
                                                    cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' Record not found; insert...
                    Using cmd As DbCommand = NewCommand(MakeInsertQuery())
                        Try
                            ' The insert omits id, and the value returned by the next command
                            ' becomes the key.
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & _
                                                    " could not save this item. The command was:" & vbNewLine & _
                                                    cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' ... and assign a new ID
                    Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' The cast to Long throws if the query yields DBNull or a non-numeric
                            ' value. That exception is caught, wrapped and rethrown, so the scope
                            ' is not completed. Assigning id goes through the setter and therefore
                            ' raises PropertyChanged("id").
                            Me.id = CType(cmd.ExecuteScalar, Long)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Reached only if the lookup, the write and any key read all succeeded; any
                ' exception before this point leaves the transaction uncommitted.
                ts.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Saves the Vocational Rehabilitation Provider to the database, explicitly as a new record. If the object
    ''' has an ID, the ID is ignored and the object is inserted; a new primary key is obtained from the database
    ''' and assigned to the object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        ' Skips the existence check entirely, so a record that already has an id is inserted as an
        ' extra row. The old row is left untouched and this object's id moves to the new key,
        ' which makes this the companion to ShallowCopy.
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                ' Insert...
                Using cmd As DbCommand = NewCommand(MakeInsertQuery())
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & _
                                                " could not save this item. The command was:" & vbNewLine & _
                                                cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                ' ... and assign a new ID
                Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        ' Same key read as in Save: a missing or non-numeric result raises a
                        ' DataException, and the transaction is not completed.
                        Me.id = CType(cmd.ExecuteScalar, Long)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using
                ts.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' Raised by NotifyPropertyChanged for every editable property, plus AddressString when an
    ''' address part changes.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Notifies all listeners that a property's value has changed. Also sets the hasChanged
    ''' flag for the object.
    ''' </summary>
    ''' <param name="propertyName">String containing the name of the property
    ''' whose value has changed.</param>
    ''' <remarks>This method should be called by every Property Let in the 
    ''' class that needs to maintain dirty state.</remarks>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' The event is raised before the flag is set. A handler that reads hasChanged during the
        ' first change of a clean object still sees False.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        Me.hasChanged = True
    End Sub

    ''' <summary>
    ''' Converts this object to one of a different class. An exception is thrown if the
    ''' object cannot be converted. In many cases, conversion will result is a loss of 
    ''' some or all data; for example, converting a Person object to an Employee does NOT
    ''' copy the Person.employer or Person.status, since an Employee object has neither
    ''' an <c>employer</c> nor <c>status</c> property. For this reason, we recommend
    ''' implementing this function in a non-destructive way - cloning the original record
    ''' and converting the clone.
    ''' </summary>
    ''' <param name="theType">Type to which we're converting.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertTo(ByVal theType As System.Type) As Object Implements ICommonParty.ConvertTo
        ' Converting to this class returns the same instance, not a copy, so edits made through
        ' the result change this object.
        If theType Is GetType(VocationalRehabilitation) Then
            Return Me
        ElseIf theType Is GetType(Criminal.MA.Person) Then
            ' The provider's single name fills both the first-name field and the full-name field
            ' of each person-like target. goal, dotCode, specialist, counselor, referralDate, id
            ' and case_id are not carried over to any of the person types.
            Return New Criminal.MA.Person With {.firstName = Me.name, _
                                                .nameFML = Me.name, _
                                                .address1 = Me.address1, _
                                                .address2 = Me.address2, _
                                                .city = Me.city, _
                                                .state = Me.state, _
                                                .stateFull = Me.stateFull, _
                                                .zip = Me.zip, _
                                                .workPhone = Me.phone}
        ElseIf theType Is GetType(Divorce.Common.Child) Then
            ' The Child conversion carries no phone number.
            Return New Divorce.Common.Child With {.firstName = Me.name, _
                                                  .fullName = Me.name, _
                                                  .address1 = Me.address1, _
                                                  .address2 = Me.address2, _
                                                  .city = Me.city, _
                                                  .state = Me.state, _
                                                  .stateFull = Me.stateFull, _
                                                  .zip = Me.zip}
        ElseIf theType Is GetType(Divorce.Common.Party) Then
            Return New Divorce.Common.Party With {.firstName = Me.name, _
                                                  .fullName = Me.name, _
                                                  .address1 = Me.address1, _
                                                  .address2 = Me.address2, _
                                                  .city = Me.city, _
                                                  .state = Me.state, _
                                                  .stateFull = Me.stateFull, _
                                                  .zip = Me.zip, _
                                                  .phone = Me.phone}
        ElseIf theType Is GetType(GenLit.MA.Person) Then
            Return New GenLit.MA.Person With {.firstName = Me.name, _
                                             .fml = Me.name, _
                                             .address1 = Me.address1, _
                                             .address2 = Me.address2, _
                                             .city = Me.city, _
                                             .state = Me.state, _
                                             .stateFull = Me.stateFull, _
                                             .zip = Me.zip, _
                                             .phone = Me.phone}
        ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
            Return New PersonalInjury.MA.Person With {.firstName = Me.name, _
                                                      .fml = Me.name, _
                                                      .address1 = Me.address1, _
                                                      .address2 = Me.address2, _
                                                      .city = Me.city, _
                                                      .state = Me.state, _
                                                      .stateFull = Me.stateFull, _
                                                      .zip = Me.zip, _
                                                      .phone = Me.phone}
        ElseIf theType Is GetType(Probate.Common.Person) Then
            Return New Probate.Common.Person With {.firstName = Me.name, _
                                                   .fml = Me.name, _
                                                   .address1 = Me.address1, _
                                                   .address2 = Me.address2, _
                                                   .city = Me.city, _
                                                   .state = Me.state, _
                                                   .stateFull = Me.stateFull, _
                                                   .zip = Me.zip, _
                                                   .phone = Me.phone}
        ElseIf theType Is GetType(RealEstate.Common.Person) Then
            Return New RealEstate.Common.Person With {.firstName = Me.name, _
                                                      .fml = Me.name, _
                                                      .address1 = Me.address1, _
                                                      .address2 = Me.address2, _
                                                      .city = Me.city, _
                                                      .state = Me.state, _
                                                      .stateFull = Me.stateFull, _
                                                      .zip = Me.zip, _
                                                      .phone = Me.phone}
        ElseIf theType Is GetType(Employee) Then
            Return New Employee With {.firstName = Me.name, _
                                      .nameFML = Me.name, _
                                      .address1 = Me.address1, _
                                      .address2 = Me.address2, _
                                      .city = Me.city, _
                                      .state = Me.state, _
                                      .stateFull = Me.stateFull, _
                                      .zip = Me.zip, _
                                      .phone = Me.phone}
        ElseIf theType Is GetType(Employer) Then
            ' Employer, Insurer, ThirdParty and ThirdPartyInsurer each receive the name, the full
            ' address and the phone through a With block on a new instance.
            Dim tmp As New Employer
            With tmp
                .name = Me.name
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return tmp
        ElseIf theType Is GetType(Insurer) Then
            Dim tmp As New Insurer
            With tmp
                .name = Me.name
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return tmp
        ElseIf theType Is GetType(ThirdParty) Then
            Dim tmp As New ThirdParty
            With tmp
                .name = Me.name
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return tmp
        ElseIf theType Is GetType(ThirdPartyInsurer) Then
            Dim tmp As New ThirdPartyInsurer
            With tmp
                .name = Me.name
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return tmp
        ElseIf theType Is GetType(CommonParty) Then
            ' CommonParty is the only target that keeps case_id. It also gets a fixed role label
            ' and a SourceObject reference back to this instance, so it stays linked to the record
            ' it came from.
            Return New CommonParty With {.case_id = Me.case_id, _
                                         .role = "Vocational Rehabilitation Provider", _
                                         .nameFML = Me.name, _
                                         .address1 = Me.address1, _
                                         .address2 = Me.address2, _
                                         .city = Me.city, _
                                         .state = Me.state, _
                                         .stateFull = Me.stateFull, _
                                         .zip = Me.zip, _
                                         .work_phone = Me.phone, _
                                         .SourceObject = Me}
        ElseIf theType Is GetType(ConsultationData) Then
            ' ConsultationData receives only the name.
            Return New ConsultationData With {.name = Me.name}
        Else  ' type not handled
            ' Types are matched with Is, so a subclass of a listed type is not accepted and ends
            ' up here.
            Throw New InvalidCastException("Object of type " & Me.GetType.Name & _
                                            " cannot be converted to " & theType.Name & ".")
        End If
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Creates an INSERT query with the fields set to the object's values.
    ''' </summary>
    ''' <returns>String containing an INSERT query.</returns>
    ''' <remarks>Does <b>NOT</b> set the ID.</remarks>
    Private Function MakeInsertQuery() As String
        ' The column list and the VALUES list must stay in the same order. Each field is added as
        ' one fixed-position pair of text fragments. case_id is written unquoted as a number,
        ' every string goes through QuoteStringSQL, and id is left for the database to assign.
        Return "INSERT INTO [VRInfo] " & _
               "(case_id, Name, Address1, Address2, City, State, StateFull, Zip, Phone, Goal, DOTCode, " & _
               "Specialist, Counselor, ReferralDate) " & _
               "VALUES (" & _
                    Me.case_id & ", " & _
                    QuoteStringSQL(Me.name) & ", " & _
                    QuoteStringSQL(Me.address1) & ", " & _
                    QuoteStringSQL(Me.address2) & ", " & _
                    QuoteStringSQL(Me.city) & ", " & _
                    QuoteStringSQL(Me.state) & ", " & _
                    QuoteStringSQL(Me.stateFull) & ", " & _
                    QuoteStringSQL(Me.zip) & ", " & _
                    QuoteStringSQL(Me.phone) & ", " & _
                    QuoteStringSQL(Me.goal) & ", " & _
                    QuoteStringSQL(Me.dotCode) & ", " & _
                    QuoteStringSQL(Me.specialist) & ", " & _
                    QuoteStringSQL(Me.counselor) & ", " & _
                    QuoteStringSQL(Me.referralDate) & _
               ")"
    End Function

    ''' <summary>
    ''' Creates an UPDATE query with the fields set to the object's values.
    ''' </summary>
    ''' <returns>String containing an UPDATE query.</returns>
    ''' <remarks></remarks>
    Private Function MakeUpdateQuery() As String
        ' Overwrites every data column of the row whose id matches, so any value changed elsewhere
        ' since loading is replaced. The leading space in " WHERE" is needed because the
        ' referralDate fragment ends without one.
        Return "UPDATE [VRInfo] SET case_id=" & Me.case_id & ", " & _
                                    "Name=" & QuoteStringSQL(Me.name) & ", " & _
                                    "Address1=" & QuoteStringSQL(Me.address1) & ", " & _
                                    "Address2=" & QuoteStringSQL(Me.address2) & ", " & _
                                    "City=" & QuoteStringSQL(Me.city) & ", " & _
                                    "State=" & QuoteStringSQL(Me.state) & ", " & _
                                    "StateFull=" & QuoteStringSQL(Me.stateFull) & ", " & _
                                    "Zip=" & QuoteStringSQL(Me.zip) & ", " & _
                                    "Phone=" & QuoteStringSQL(Me.phone) & ", " & _
                                    "Goal=" & QuoteStringSQL(Me.goal) & ", " & _
                                    "DOTCode=" & QuoteStringSQL(Me.dotCode) & ", " & _
                                    "Specialist=" & QuoteStringSQL(Me.specialist) & ", " & _
                                    "Counselor=" & QuoteStringSQL(Me.counselor) & ", " & _
                                    "ReferralDate=" & QuoteStringSQL(Me.referralDate) & _
               " WHERE id=" & Me.id
    End Function

    ''' <summary>
    ''' Loads data from the currently-selected record in the current data reader into the current
    ''' instance of the VocationalRehabilitation object.
    ''' </summary>
    ''' <param name="theData">Data reader that has the VocationalRehabilitation data already
    ''' selected and is ready to Read().</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As VocationalRehabilitation
        ' The reader must already be positioned on a row, because this method never calls Read.
        ' The row must contain every named column, which the callers' SELECT * provides.
        Dim tmp As New VocationalRehabilitation
        With tmp
            ' A DBNull column leaves the field at its default, 0 or String.Empty, so loaded
            ' strings are never Nothing.
            If Not IsDBNull(theData.Item("id")) Then .id = CType(theData.Item("id"), Long)
            ' A case_id that is non-numeric or null is skipped and left at 0 instead of failing
            ' the cast.
            If Not IsDBNull(theData.Item("case_id")) AndAlso _
               IsNumeric(theData.Item("case_id")) Then .case_id = CType(theData.Item("case_id"), Integer)
            ' Each assignment goes through a setter, so the returned object comes back with
            ' hasChanged True. The new object has no listeners yet, so no handlers run.
            If Not IsDBNull(theData.Item("Name")) Then .name = CType(theData.Item("Name"), String)
            If Not IsDBNull(theData.Item("Address1")) Then .address1 = CType(theData.Item("Address1"), String)
            If Not IsDBNull(theData.Item("Address2")) Then .address2 = CType(theData.Item("Address2"), String)
            If Not IsDBNull(theData.Item("City")) Then .city = CType(theData.Item("City"), String)
            If Not IsDBNull(theData.Item("State")) Then .state = CType(theData.Item("State"), String)
            If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CType(theData.Item("StateFull"), String)
            If Not IsDBNull(theData.Item("Zip")) Then .zip = CType(theData.Item("Zip"), String)
            If Not IsDBNull(theData.Item("Phone")) Then .phone = CType(theData.Item("Phone"), String)
            If Not IsDBNull(theData.Item("Goal")) Then .goal = CType(theData.Item("Goal"), String)
            If Not IsDBNull(theData.Item("DOTCode")) Then .dotCode = CType(theData.Item("DOTCode"), String)
            If Not IsDBNull(theData.Item("Specialist")) Then .specialist = CType(theData.Item("Specialist"), String)
            If Not IsDBNull(theData.Item("Counselor")) Then .counselor = CType(theData.Item("Counselor"), String)
            If Not IsDBNull(theData.Item("ReferralDate")) Then .referralDate = CType(theData.Item("ReferralDate"), String)
        End With
        Return tmp
    End Function
#End Region

#Region " Shared Methods "
    ''' <summary>
    ''' Returns a Vocational Rehabilitation Provider object selected by VRProviderID
    ''' </summary>
    ''' <param name="theID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetVRInfo(ByVal theID As String) As VocationalRehabilitation
        ' A blank object with id 0 is returned when theID is not numeric, when the connection is
        ' not open, or when no row matches. Callers tell "not found" apart from a real record by
        ' its id.
        Dim retVal As New VocationalRehabilitation
        ' IsNumeric returns False for Nothing and for "", so OrElse stops before theID.Length is
        ' evaluated on a Nothing value. Only strings that pass this check are concatenated into
        ' the query.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return retVal
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT * FROM [VRInfo] WHERE id=" & theID)
                Try
                    Using dr As DbDataReader = cmd.ExecuteReader
                        If dr.HasRows Then
                            ' Only the first matching row is read; any further rows are ignored.
                            dr.Read()
                            retVal = LoadData(dr)
                        End If
                        dr.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting Vocational Rehabilitation info: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return retVal
    End Function

    ''' <summary>
    ''' Returns all VocationalRehabilitation records as an ArrayList. The consumer must convert
    ''' the array to the appropriate data type. (<see cref="http://support.microsoft.com/kb/322136">KB
    ''' 322136</see>). Records without names are deemed blank.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllVRInfo() As ArrayList
        ' Rows whose Name is empty are filtered out by LEN(Name) > 0. Every element is a
        ' VocationalRehabilitation built by LoadData, in whatever order the database returns,
        ' since there is no ORDER BY.
        Dim vrList As New ArrayList
        dbConnect()
        ' If the connection did not open, an empty list is returned rather than an exception.
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand("SELECT * FROM [VRInfo] WHERE LEN(Name) > 0")
                Try
                    Using dr As DbDataReader = cmd.ExecuteReader
                        If dr.HasRows Then
                            Do While dr.Read
                                Dim tmp As VocationalRehabilitation = LoadData(dr)
                                vrList.Add(tmp)
                            Loop
                        End If
                        dr.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' A read failure is logged and rethrown as a DataException, so the caller gets
                    ' no partial list.
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return vrList
    End Function
#End Region

End Class
End Namespace
