' Holds one person's name, address, contact and identity fields as a row of the glPeople table,
' and tracks edits through hasChanged and PropertyChanged, both driven by every property setter.
' The fml and lfm getters rebuild the joined name from firstName, middleName and lastName on each
' read, and several read-only properties format addresses, age and gender for display. Rows come
' in through the shared GetPeople and GetPerson functions, which hand each reader row to LoadData
' and receive a Person whose hasChanged is cleared. Save picks an update or an insert by looking
' up the current id, SaveAsNew always inserts, and both read the new row's id back into id; Delete
' removes the row by id. Each database method opens with TL2Database.dbConnect, works inside a
' TransactionScope and ends with TL2Database.dbDisconnect, while ConvertTo copies the fields into
' the party types of other case areas.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection

Namespace GenLit.MA
    ''' <summary>
    ''' Implements three interfaces: ICommonDB supplies Save, SaveAsNew and Delete,
    ''' INotifyPropertyChanged supplies the PropertyChanged event, and ICommonParty supplies
    ''' ConvertTo.
    ''' </summary>
    Public Class Person
        Implements ICommonDB
        Implements INotifyPropertyChanged
        Implements ICommonParty

#Region "Constructor"
        ''' <summary>
        ''' The constructor leaves every string field at String.Empty, id at 0 and both Booleans
        ''' False. GetPerson returns an instance like this when no row is found. Save treats such an
        ''' object as new unless a row with id 0 exists.
        ''' </summary>
        Sub New()
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Dirty flag set by every data setter and by the fml and lfm getters. LoadData clears it
        ''' after filling a new instance. Unlike the data properties, assigning it raises no
        ''' PropertyChanged.
        ''' </summary>
        Private m_hasChanged As Boolean

        Public Property hasChanged As Boolean
            Get
                Return m_hasChanged
            End Get
            Set(value As Boolean)
                m_hasChanged = value
            End Set
        End Property

        Private m_id As Long
        Public Property id As Long
            Get
                Return m_id
            End Get
            Set(ByVal Value As Long)
                ' The comparison here is numeric. Save and SaveAsNew write the new row id through
                ' this setter, which sets hasChanged and raises PropertyChanged for id.
                If m_id <> Value Then
                    hasChanged = True
                End If
                m_id = Value
                NotifyPropertyChanged("id")
            End Set
        End Property

        ''' <summary>
        ''' Cached joined name. The getter overwrites it with a fresh join on every read, so text
        ''' set through the setter or loaded from the fml column lasts only until the next read.
        ''' </summary>
        Private m_fml As String = String.Empty
        Public Property fml As String
            Get
                Dim temp As String = String.Empty

                ' Nothing name parts are replaced with empty strings through the property setters
                ' so the Length checks below cannot fail. Each replacement raises PropertyChanged
                ' for that part, but hasChanged stays as it was because VB compares Nothing and ""
                ' as equal.
                If firstName Is Nothing Then firstName = String.Empty
                If middleName Is Nothing Then middleName = String.Empty
                If lastName Is Nothing Then lastName = String.Empty

                ' All three parts empty gives an empty name. Otherwise the non-empty parts are
                ' joined with single spaces in first, middle, last order, and an empty part is
                ' skipped along with its separator. Example: "Jane", "", "Doe" gives "Jane Doe";
                ' "", "Q", "Doe" gives "Q Doe".
                If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                    temp = String.Empty
                Else
                    temp = String.Empty
                    ''first name
                    If firstName.Length > 0 Then temp = firstName
                    ''middle name
                    If middleName.Length > 0 Then
                        If temp.Length > 0 Then
                            temp &= " " & middleName
                        Else
                            temp = middleName
                        End If
                    End If
                    ''last name
                    If lastName.Length > 0 Then
                        If temp.Length > 0 Then
                            temp &= " " & lastName
                        Else
                            temp = lastName
                        End If
                    End If
                End If

                ' The cache and hasChanged are updated only when the join differs from the stored
                ' text, and no PropertyChanged is raised here. Any read can therefore mark the
                ' object changed, including reads made by ToString, GetHashCode, Equals, ConvertTo
                ' and the query builders.
                If temp <> m_fml Then
                    m_fml = temp
                    hasChanged = True
                End If
                Return m_fml
            End Get
            Set(ByVal Value As String)
                ' A value set here comes back from the getter only if it equals the join of the
                ' current name parts.
                If m_fml <> Value Then
                    hasChanged = True
                End If
                m_fml = Value
                NotifyPropertyChanged("fml")
            End Set
        End Property

        ''' <summary>
        ''' Cached last-name-first form. Like m_fml, it is rebuilt on every read of lfm.
        ''' </summary>
        Private m_lfm As String = String.Empty
        Public Property lfm As String
            Get
                Dim temp As String = String.Empty

                ' This getter reads Length on the three name parts directly, so they must not be
                ' Nothing. Only the fml getter replaces Nothing parts with empty strings.
                If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                    temp = String.Empty
                Else
                    ''last name
                    If lastName.Length > 0 Then
                        If temp.Length > 0 Then
                            temp &= " " & lastName
                        Else
                            temp = lastName
                        End If
                    End If
                    ''first name
                    If firstName.Length > 0 Then
                        If temp.Length > 0 Then
                            temp &= ", " & firstName
                        Else
                            temp = firstName
                        End If
                    End If
                    ''middle name
                    If middleName.Length > 0 Then
                        If temp.Length > 0 Then
                            temp &= " " & middleName
                        Else
                            temp = middleName
                        End If
                    End If

                End If

                ' Same caching rule as fml: the text is stored and the object marked changed only
                ' on a difference, with no PropertyChanged raised.
                If temp <> m_lfm Then
                    m_lfm = temp
                    hasChanged = True
                End If
                Return m_lfm
            End Get
            Set(ByVal Value As String)
                If m_lfm <> Value Then
                    hasChanged = True
                End If
                m_lfm = Value
                NotifyPropertyChanged("lfm")
            End Set
        End Property

        Private m_firstName As String = String.Empty
        Public Property firstName As String
            Get
                Return m_firstName
            End Get
            Set(ByVal Value As String)
                ' Every data setter follows this pattern. It compares with VB's <> operator, which
                ' treats Nothing and String.Empty as equal, and sets hasChanged only on a real
                ' difference. It then stores the value and raises PropertyChanged on every
                ' assignment, even an unchanged one. Example: assigning Nothing to a field holding
                ' "" stores Nothing but leaves hasChanged untouched.
                If m_firstName <> Value Then
                    hasChanged = True
                End If
                m_firstName = Value
                NotifyPropertyChanged("firstName")
            End Set
        End Property

        Private m_middleName As String = String.Empty
        Public Property middleName As String
            Get
                Return m_middleName
            End Get
            Set(ByVal Value As String)
                If m_middleName <> Value Then
                    hasChanged = True
                End If
                m_middleName = Value
                NotifyPropertyChanged("middleName")
            End Set
        End Property

        Private m_lastName As String = String.Empty
        Public Property lastName As String
            Get
                Return m_lastName
            End Get
            Set(ByVal Value As String)
                If m_lastName <> Value Then
                    hasChanged = True
                End If
                m_lastName = Value
                NotifyPropertyChanged("lastName")
            End Set
        End Property

        Private m_address1 As String = String.Empty
        Public Property address1 As String
            Get
                Return m_address1
            End Get
            Set(ByVal Value As String)
                If m_address1 <> Value Then
                    hasChanged = True
                End If
                m_address1 = Value
                NotifyPropertyChanged("address1")
            End Set
        End Property

        Private m_address2 As String = String.Empty
        Public Property address2 As String
            Get
                Return m_address2
            End Get
            Set(ByVal Value As String)
                If m_address2 <> Value Then
                    hasChanged = True
                End If
                m_address2 = Value
                NotifyPropertyChanged("address2")
            End Set
        End Property

        Private m_city As String = String.Empty
        Public Property city As String
            Get
                Return m_city
            End Get
            Set(ByVal Value As String)
                If m_city <> Value Then
                    hasChanged = True
                End If
                m_city = Value
                NotifyPropertyChanged("city")
            End Set
        End Property

        Private m_state As String = String.Empty
        Public Property state As String
            Get
                Return m_state
            End Get
            Set(ByVal Value As String)
                If m_state <> Value Then
                    hasChanged = True
                End If
                m_state = Value
                NotifyPropertyChanged("state")
            End Set
        End Property

        Private m_stateFull As String = String.Empty
        Public Property stateFull As String
            Get
                Return m_stateFull
            End Get
            Set(ByVal Value As String)
                If m_stateFull <> Value Then
                    hasChanged = True
                End If
                m_stateFull = Value
                NotifyPropertyChanged("stateFull")
            End Set
        End Property

        Private m_zip As String = String.Empty
        Public Property zip As String
            Get
                Return m_zip
            End Get
            Set(ByVal Value As String)
                If m_zip <> Value Then
                    hasChanged = True
                End If
                m_zip = Value
                NotifyPropertyChanged("zip")
            End Set
        End Property

        Private m_county As String = String.Empty
        Public Property county As String
            Get
                Return m_county
            End Get
            Set(ByVal Value As String)
                If m_county <> Value Then
                    hasChanged = True
                End If
                m_county = Value
                NotifyPropertyChanged("county")
            End Set
        End Property

        Private m_phone As String = String.Empty
        Public Property phone As String
            Get
                Return m_phone
            End Get
            Set(ByVal Value As String)
                If m_phone <> Value Then
                    hasChanged = True
                End If
                m_phone = Value
                NotifyPropertyChanged("phone")
            End Set
        End Property

        Private m_fax As String = String.Empty
        Public Property fax As String
            Get
                Return m_fax
            End Get
            Set(ByVal Value As String)
                If m_fax <> Value Then
                    hasChanged = True
                End If
                m_fax = Value
                NotifyPropertyChanged("fax")
            End Set
        End Property

        Private m_email As String = String.Empty
        Public Property email As String
            Get
                Return m_email
            End Get
            Set(ByVal Value As String)
                If m_email <> Value Then
                    hasChanged = True
                End If
                m_email = Value
                NotifyPropertyChanged("email")
            End Set
        End Property

        Private m_dob As String = String.Empty
        Public Property dob As String
            Get
                Return m_dob
            End Get
            Set(ByVal Value As String)
                If m_dob <> Value Then
                    hasChanged = True
                End If
                m_dob = Value
                NotifyPropertyChanged("dob")
            End Set
        End Property

        Private m_taxID As String = String.Empty
        Public Property taxID As String
            Get
                Return m_taxID
            End Get
            Set(ByVal Value As String)
                If m_taxID <> Value Then
                    hasChanged = True
                End If
                m_taxID = Value
                NotifyPropertyChanged("taxID")
            End Set
        End Property

        Private m_glType As String = String.Empty
        Public Property glType As String
            Get
                Return m_glType
            End Get
            Set(ByVal Value As String)
                If m_glType <> Value Then
                    hasChanged = True
                End If
                m_glType = Value
                NotifyPropertyChanged("glType")
            End Set
        End Property

        Private m_cReference As String = String.Empty
        Public Property cReference As String
            Get
                Return m_cReference
            End Get
            Set(ByVal Value As String)
                If m_cReference <> Value Then
                    hasChanged = True
                End If
                m_cReference = Value
                NotifyPropertyChanged("cReference")
            End Set
        End Property

        Private m_aReference As String = String.Empty
        Public Property aReference As String
            Get
                Return m_aReference
            End Get
            Set(ByVal Value As String)
                If m_aReference <> Value Then
                    hasChanged = True
                End If
                m_aReference = Value
                NotifyPropertyChanged("aReference")
            End Set
        End Property

        ''' <summary>
        ''' Stored in the database as the text produced by Boolean.ToString in the insert and update
        ''' queries.
        ''' </summary>
        Private m_glSelected As Boolean
        Public Property glSelected As Boolean
            Get
                Return m_glSelected
            End Get
            Set(ByVal Value As Boolean)
                If m_glSelected <> Value Then
                    hasChanged = True
                End If
                m_glSelected = Value
                NotifyPropertyChanged("glSelected")
            End Set
        End Property

        Private m_gender As String = String.Empty
        Public Property gender As String
            Get
                Return m_gender
            End Get
            Set(ByVal Value As String)
                If m_gender <> Value Then
                    hasChanged = True
                End If
                m_gender = Value
                NotifyPropertyChanged("gender")
            End Set
        End Property
        ''' <summary>
        ''' Maps the stored gender code by exact match: "0" gives "Female", "1" gives "Male", and
        ''' anything else gives "N/A", including an empty string, " 1" or "M". Nothing here sets
        ''' gender.
        ''' </summary>
        Public ReadOnly Property GenderString As String
            Get
                Select Case m_gender
                    Case "0"
                        Return "Female"
                    Case "1"
                        Return "Male"
                    Case Else
                        Return "N/A"
                End Select
            End Get
        End Property

        Private m_ssn As String = String.Empty
        Public Property ssn As String
            Get
                Return m_ssn
            End Get
            Set(ByVal Value As String)
                If m_ssn <> Value Then
                    hasChanged = True
                End If
                m_ssn = Value
                NotifyPropertyChanged("ssn")
            End Set
        End Property

        ''' <summary>
        ''' Returns an empty string when dob does not parse as a date. Otherwise the birthdays
        ''' passed up to today are counted. Example: one day before the tenth birthday gives 9.
        ''' </summary>
        Public ReadOnly Property age As String
            Get
                ' IsDate guards CDate, so a blank or unparseable dob yields an empty string
                ' instead of an exception. Both parse the text with the current culture, so the
                ' same dob can give a different result under another culture setting.
                If IsDate(dob) Then
                    Return CStr(WholeYears(CDate(dob), DateTime.Today))
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' A comma-delimited single-line address
        ''' </summary>
        ''' <value></value>
        ''' <returns>A single line street address</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AddressString As String
            Get
                ' Builds one line from the non-empty parts in the order address1, address2, city,
                ' county, state, zip. Each part after the first is preceded by ", ", except zip,
                ' which gets a single space. County has " County" appended, and stateFull is not
                ' used. Example: "Line1", "", "Town", "Shire", "ST", "12345" gives "Line1, Town,
                ' Shire County, ST 12345"; zip alone gives "12345" with no leading space.
                Dim addressBuilder As New System.Text.StringBuilder
                If Not String.IsNullOrEmpty(address1) Then addressBuilder.Append(address1)
                If Not String.IsNullOrEmpty(address2) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(", ")
                    addressBuilder.Append(address2)
                End If
                If Not String.IsNullOrEmpty(city) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(", ")
                    addressBuilder.Append(city)
                End If
                If Not String.IsNullOrEmpty(county) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(", ")
                    addressBuilder.Append(county)
                    addressBuilder.Append(" County")
                End If
                If Not String.IsNullOrEmpty(state) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(", ")
                    addressBuilder.Append(state)
                End If
                If Not String.IsNullOrEmpty(zip) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(" ")
                    addressBuilder.Append(zip)
                End If

                Return addressBuilder.ToString
            End Get
        End Property

        ''' <summary>
        ''' Address 1 + Address 2
        ''' </summary>
        ''' <value>A single line of address data that is just the street name and number, and suite if there is such</value>
        ''' <returns>Address1 + ", " + Address 2 if Address 2 is available</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StreetAddress As String
            Get
                ' Appending an empty or Nothing address1 adds nothing, so the separator is written
                ' only when both parts have text. Example: "Line1" and "Suite 4" give "Line1,
                ' Suite 4"; "" and "Suite 4" give "Suite 4". address2 is read through Length, so
                ' it must not be Nothing.
                Dim tempAdd As New System.Text.StringBuilder
                tempAdd.Append(address1)
                If tempAdd.Length > 0 AndAlso address2.Length > 0 Then
                    tempAdd.Append(", ")
                End If
                tempAdd.Append(address2)

                Return tempAdd.ToString
            End Get
        End Property
        ''' <summary>
        ''' A row-delimited multi-line address
        ''' </summary>
        ''' <value></value>
        ''' <returns>A multi-line street address</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property AddressBlock As String
            Get
                ' Lines are separated by vbVerticalTab, not by a newline. address1, address2 and
                ' city each start a line. State joins the city line after ", ", and zip joins
                ' after a space when city or state is present; without its line-mate, either one
                ' starts a line of its own. County is not included.
                Dim addressBuilder As New System.Text.StringBuilder
                If Not String.IsNullOrEmpty(address1) Then addressBuilder.Append(address1)
                If Not String.IsNullOrEmpty(address2) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(vbVerticalTab)
                    addressBuilder.Append(address2)
                End If
                If Not String.IsNullOrEmpty(city) Then
                    If addressBuilder.Length > 0 Then addressBuilder.Append(vbVerticalTab)
                    addressBuilder.Append(city)
                End If
                ' Example: "Line1", "", "", "ST", "12345" gives "Line1", a vertical tab, then "ST
                ' 12345". With city "Town" the same data gives "Line1", a vertical tab, then
                ' "Town, ST 12345".
                If Not String.IsNullOrEmpty(state) Then
                    If Not String.IsNullOrEmpty(city) Then
                        addressBuilder.Append(", ")
                    ElseIf addressBuilder.Length > 0 Then
                        addressBuilder.Append(vbVerticalTab)
                    End If
                    addressBuilder.Append(state)
                End If
                If Not String.IsNullOrEmpty(zip) Then
                    If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
                        addressBuilder.Append(" ")
                    ElseIf addressBuilder.Length > 0 Then
                        addressBuilder.Append(vbVerticalTab)
                    End If
                    addressBuilder.Append(zip)
                End If

                Return addressBuilder.ToString
            End Get
        End Property

        ''' <summary>
        ''' Each attorney property calls Attorney.GetAttorney with aReference on every read and
        ''' returns one member of the result. Nothing is cached on this object, so reading all five
        ''' runs five separate lookups.
        ''' </summary>
        Public ReadOnly Property AttorneyDisplayName As String
            Get
                Return Attorney.GetAttorney(aReference).fullName
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayAddress As String
            Get
                Return Attorney.GetAttorney(aReference).AddressString
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayEmail As String
            Get
                Return Attorney.GetAttorney(aReference).email
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayPhone As String
            Get
                Return Attorney.GetAttorney(aReference).phone
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayFax As String
            Get
                Return Attorney.GetAttorney(aReference).fax
            End Get
        End Property

        ''' <summary>
        ''' City, State ZIP on a single line
        ''' </summary>
        ''' <value></value>
        ''' <returns>City, State and ZIP delimited</returns>
        ''' <remarks>City + ", " + State + " " + Zip</remarks>
        Public ReadOnly Property CityStateZip As String
            Get
                ' Joins city and state with ", " and adds zip after a space, skipping empty parts
                ' along with their separators. Example: "Town", "ST", "12345" gives "Town, ST
                ' 12345"; "", "ST", "12345" gives "ST 12345"; zip alone gives "12345".
                Dim block As New System.Text.StringBuilder
                If Not String.IsNullOrEmpty(city) Then block.Append(city)
                If Not String.IsNullOrEmpty(state) Then
                    If block.Length > 0 Then block.Append(", ")
                    block.Append(state)
                End If

                If Not String.IsNullOrEmpty(zip) Then
                    If block.Length > 0 Then block.Append(" ")
                    block.Append(zip)
                End If

                Return block.ToString
            End Get
        End Property
#End Region

#Region "Shared Functions"
        ''' <summary>
        ''' MemberwiseClone copies every field, including id, hasChanged and the backing delegate of
        ''' PropertyChanged. Handlers attached to the original therefore also run when the copy's
        ''' properties are set. Saving the copy under the same id updates the same row.
        ''' </summary>
        Public Function ShallowCopy() As Person
            Return DirectCast(Me.MemberwiseClone(), Person)
        End Function

        ''' <summary>
        ''' Checks run from cheap to costly. The runtime type must match exactly, so a subclass
        ''' never equals a base instance. Next the hash codes must match, and finally every public
        ''' instance property declared on this class is compared through reflection, stopping at the
        ''' first difference.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
                Return False
            End If

            ' GetHashCode reads fml, so this call can rebuild the cached name and set hasChanged
            ' on both objects before any property is compared.
            Dim objhash As Integer = Me.GetHashCode()
            If Not objhash.Equals(obj.GetHashCode()) Then
                Return False
            End If
            Dim oThisType As Type = Me.GetType()
            Dim oOtherType As Type = obj.GetType()

            ' Public, Instance and DeclaredOnly together take in the read-only formatted
            ' properties as well as the stored ones, so age, the address strings and the five
            ' attorney properties are evaluated too, each attorney property with its own lookup.
            ' hasChanged is in the set as well, so two persons with the same data but different
            ' dirty flags compare unequal.
            Dim oProperties() As PropertyInfo = oThisType.GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            Dim tempEQ As Boolean = False
            For Each oProperty As PropertyInfo In oProperties
                Dim oOtherProperty As PropertyInfo = oOtherType.GetProperty(oProperty.Name)
                Dim tempObj1 As Object = oProperty.GetValue(Me, Nothing)
                Dim tempObj2 As Object = oOtherProperty.GetValue(obj, Nothing)
                ' Values are compared with Object.Equals. Two Nothing values count as equal, and
                ' Nothing against a value counts as different. Because the types matched above,
                ' GetProperty by name finds the same property on obj.
                If tempObj1 IsNot Nothing And tempObj2 IsNot Nothing Then
                    tempEQ = tempObj1.Equals(tempObj2)
                ElseIf tempObj1 Is Nothing And tempObj2 Is Nothing Then
                    tempEQ = True
                Else
                    tempEQ = False
                End If
                If Not tempEQ Then Exit For
            Next

            Return tempEQ
        End Function

        ''' <summary>
        ''' Combines id and the current fml with Xor. Because fml is rebuilt from the name parts,
        ''' editing firstName, middleName or lastName changes the hash. A Person held in a hashed
        ''' collection is then no longer found under the hash it was stored with.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return (id.GetHashCode Xor fml.GetHashCode)
        End Function

        ''' <summary>
        ''' Returns the freshly joined name, so a list that shows items through ToString displays
        ''' first, middle and last name. Reading it can set hasChanged.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return fml
        End Function

        ''' <summary>
        ''' Removes the row whose id equals this object's id, while the object keeps its id and
        ''' field values. When no row matches, ExecuteNonQuery affects nothing and no error is
        ''' raised.
        ''' </summary>
        Public Sub Delete() Implements ICommonDB.Delete
            TL2Database.dbConnect()
            ' Complete is reached only when the command succeeds. Disposing a TransactionScope
            ' without Complete rolls back whatever work enlisted in it.
            Using transScope As New Transactions.TransactionScope
                Using myCommand As DbCommand = TL2Database.NewCommand("DELETE FROM [glPeople] WHERE id=" & Me.id)
                    Try
                        Dim numUpdated As Integer = myCommand.ExecuteNonQuery
                    Catch ex As Exception
                        ' Failures are logged, then rethrown as a DataException that carries the
                        ' command text in its message and the original exception as
                        ' InnerException.
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & myCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                transScope.Complete()
            End Using
            TL2Database.dbDisconnect()
        End Sub

        ''' <summary>
        ''' Does its work only when TL2Database reports the connection open. Otherwise it skips
        ''' straight to dbDisconnect, with no error and no row written.
        ''' </summary>
        Public Sub Save() Implements ICommonDB.Save
            TL2Database.dbConnect()
            If TL2Database.ConnectionState = ConnectionState.Open Then

                Using transScope As New Transactions.TransactionScope
                    Dim ifExists As Boolean
                    ' Existence is decided by id alone: a matching row means update and no row
                    ' means insert. A new Person has id 0, so it is inserted unless a row with id
                    ' 0 exists.
                    Using myCommand As DbCommand = TL2Database.NewCommand("SELECT id FROM [glPeople] WHERE id=" & Me.id)
                        Try
                            Using IDr As DbDataReader = myCommand.ExecuteReader
                                ifExists = IDr.HasRows
                                IDr.Close()
                            End Using
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                        End Try
                    End Using

                    ' The update rewrites every stored column of the row from the current
                    ' properties, including fml and lfm, which are rebuilt while the query text is
                    ' built.
                    If ifExists Then
                        Using myCommand As DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
                            Try
                                Dim numUpdated As Integer = myCommand.ExecuteNonQuery
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & myCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                    Else
                        Using myCommand As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                            Try
                                Dim numUpdated As Integer = myCommand.ExecuteNonQuery
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & myCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using

                        ' The new id is read right after the insert, inside the same scope and
                        ' with no other statement of this method in between. It is stored through
                        ' the id property, which sets hasChanged and raises PropertyChanged for
                        ' id. A DBNull result makes CLng throw, and that is reported through the
                        ' DataException below.
                        Using myCommand As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                            Try
                                id = CLng(myCommand.ExecuteScalar)
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                            End Try
                        End Using
                    End If
                    ' Runs only after both the existence check and the write succeeded. An
                    ' exception above leaves the scope uncompleted, and its enlisted work is
                    ' rolled back.
                    transScope.Complete()

                End Using
            End If
            TL2Database.dbDisconnect()
        End Sub

        ''' <summary>
        ''' Always inserts a new row, whatever id holds, and then replaces id with the new row's id.
        ''' The row this object was loaded from stays as it was, so this duplicates a record, while
        ''' Save updates one.
        ''' </summary>
        Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
            TL2Database.dbConnect()
            If TL2Database.ConnectionState = ConnectionState.Open Then

                Using transScope As New Transactions.TransactionScope

                    Using myCommand As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                        Try
                            Dim numUpdated As Integer = myCommand.ExecuteNonQuery
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & myCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using

                    Using myCommand As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            id = CLng(myCommand.ExecuteScalar)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using

                    ' Reached only when both the insert and the id read succeeded.
                    transScope.Complete()
                End Using
            End If
            TL2Database.dbDisconnect()
        End Sub

#End Region

#Region "Events"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raised by every setter on each assignment, whether or not the value changed, and never
        ''' by the fml and lfm getters. With no handler attached, RaiseEvent does nothing.
        ''' </summary>
        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region

#Region "Conversion functions"
        ''' <summary>
        ''' Converts an object to another specified type. 
        ''' </summary>
        ''' <param name="theType">Type to which to convert; Must be TeldaRia.GenLit.MA.Person, TeldaRia.Criminal.MA.Person, TeldaRia.Divorce.Common.Child, TeldaRia.Divorce.Common.Party, TeldaRia.TLCommon.CommonParty, TeldaRia.PersonalInjury.MA.Person, TeldaRia.Probate.Common.Person, TeldaRia.RealEstate.Common.Person, TeldaRia.WorkersComp.MA.Employee, TeldaRia.WorkersComp.MA.Employer, TeldaRia.WorkersComp.MA.Insurer, TeldaRia.WorkersComp.MA.ThirdParty, TeldaRia.WorkersComp.MA.ThirdPartyInsurer, TeldaRia.WorkersComp.MA.VocationalRehabilitation, ConsultationData, or TeldaRia.Corporate.MA.Party</param>
        ''' <returns>Instance of Me as one of the specified types</returns>
        ''' <remarks></remarks>
        Public Function ConvertTo(ByVal theType As Type) As Object Implements ICommonParty.ConvertTo
            ' Each branch builds a new object of the requested type and copies the fields that
            ' type offers, reading fml and lfm and so rebuilding them. id, fax, taxID, aReference
            ' and glSelected are copied into none of the new objects.
            Dim myNew As Object
            ' Asking for Person returns this same instance, not a copy, so changes made through
            ' the result change this object.
            If theType Is GetType(Person) Then
                myNew = Me
            ElseIf theType Is GetType(TeldaRia.Criminal.MA.Person) Then
                ' Copies the name parts, both joined forms, the full address including county,
                ' ssn, dob and gender, with phone going into homePhone; email is not copied.
                myNew = New TeldaRia.Criminal.MA.Person With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .nameFML = fml, _
                                                                .nameLFM = lfm, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .county = county, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .homePhone = phone}
            ElseIf theType Is GetType(TeldaRia.Divorce.Common.Child) Then
                ' The joined name goes into fullName. County, phone and email are not copied.
                myNew = New TeldaRia.Divorce.Common.Child With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .fullName = fml, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender}
            ElseIf theType Is GetType(TeldaRia.Divorce.Common.Party) Then
                ' Copies county, phone and email along with the name and address parts. The joined
                ' name goes into fullName, and no last-name-first form is passed on.
                myNew = New TeldaRia.Divorce.Common.Party With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .fullName = fml, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .county = county, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .phone = phone, _
                                                                .email = email}
            ElseIf theType Is GetType(TeldaRia.TLCommon.CommonParty) Then
                ' Only this branch copies cReference and glType, into case_id and role, and phone
                ' goes into home_phone. SourceObject is set to this instance, so the result keeps
                ' a reference back to the Person it came from.
                myNew = New TeldaRia.TLCommon.CommonParty With {.case_id = cReference, _
                                                                .role = glType, _
                                                                .firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .nameFML = fml, _
                                                                .nameLFM = lfm, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .county = county, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .home_phone = phone, _
                                                                .email = email, _
                                                                .SourceObject = Me}
            ElseIf theType Is GetType(TeldaRia.PersonalInjury.MA.Person) Then
                ' Copies fml and lfm under the same names, plus phone and email; county is not
                ' copied.
                myNew = New TeldaRia.PersonalInjury.MA.Person With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .fml = fml, _
                                                                .lfm = lfm, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .phone = phone, _
                                                                .email = email}
            ElseIf theType Is GetType(TeldaRia.Probate.Common.Person) Then
                ' Copies county and phone, but ssn and email are not copied.
                myNew = New TeldaRia.Probate.Common.Person With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .fml = fml, _
                                                                .lfm = lfm, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .county = county, _
                                                                .zip = zip, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .phone = phone}
            ElseIf theType Is GetType(TeldaRia.RealEstate.Common.Person) Then
                ' Copies the name parts, both joined forms, the full address including county,
                ' ssn, dob, gender, phone and email.
                myNew = New TeldaRia.RealEstate.Common.Person With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .fml = fml, _
                                                                .lfm = lfm, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .county = county, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .phone = phone, _
                                                                .email = email}
            ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employee) Then
                ' The joined forms go into nameFML and nameLFM. County and email are not copied.
                myNew = New TeldaRia.WorkersComp.MA.Employee With {.firstName = firstName, _
                                                                .middleName = middleName, _
                                                                .lastName = lastName, _
                                                                .nameFML = fml, _
                                                                .nameLFM = lfm, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .zip = zip, _
                                                                .ssn = ssn, _
                                                                .dob = dob, _
                                                                .gender = gender, _
                                                                .phone = phone}
            ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employer) Then
                ' Each of the four organisation-style targets handled this way ends up with name
                ' holding fml, plus address1, address2, city, state, stateFull, zip and phone. No
                ' separate name parts, county, ssn, dob or email carry over.
                Dim newEmployer As New TeldaRia.WorkersComp.MA.Employer
                newEmployer.name = firstName
                newEmployer.name = fml
                newEmployer.address1 = address1
                newEmployer.address2 = address2
                newEmployer.city = city
                newEmployer.state = state
                newEmployer.stateFull = stateFull
                newEmployer.zip = zip
                newEmployer.phone = phone
                myNew = newEmployer
            ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Insurer) Then
                Dim newInsurer As New TeldaRia.WorkersComp.MA.Insurer
                newInsurer.name = firstName
                newInsurer.name = fml
                newInsurer.address1 = address1
                newInsurer.address2 = address2
                newInsurer.city = city
                newInsurer.state = state
                newInsurer.stateFull = stateFull
                newInsurer.zip = zip
                newInsurer.phone = phone
                myNew = newInsurer
            ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.ThirdParty) Then
                Dim newThirdParty As New TeldaRia.WorkersComp.MA.ThirdParty
                newThirdParty.name = firstName
                newThirdParty.name = fml
                newThirdParty.address1 = address1
                newThirdParty.address2 = address2
                newThirdParty.city = city
                newThirdParty.state = state
                newThirdParty.stateFull = stateFull
                newThirdParty.zip = zip
                newThirdParty.phone = phone
                myNew = newThirdParty
            ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.ThirdPartyInsurer) Then
                Dim newThirdPartyInsurer As New TeldaRia.WorkersComp.MA.ThirdPartyInsurer
                newThirdPartyInsurer.name = firstName
                newThirdPartyInsurer.name = fml
                newThirdPartyInsurer.address1 = address1
                newThirdPartyInsurer.address2 = address2
                newThirdPartyInsurer.city = city
                newThirdPartyInsurer.state = state
                newThirdPartyInsurer.stateFull = stateFull
                newThirdPartyInsurer.zip = zip
                newThirdPartyInsurer.phone = phone
                myNew = newThirdPartyInsurer
            ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.VocationalRehabilitation) Then
                Dim newVocationalRehabilitation As New TeldaRia.WorkersComp.MA.VocationalRehabilitation
                newVocationalRehabilitation.name = firstName
                newVocationalRehabilitation.name = fml
                newVocationalRehabilitation.address1 = address1
                newVocationalRehabilitation.address2 = address2
                newVocationalRehabilitation.city = city
                newVocationalRehabilitation.state = state
                newVocationalRehabilitation.stateFull = stateFull
                newVocationalRehabilitation.zip = zip
                newVocationalRehabilitation.phone = phone
                myNew = newVocationalRehabilitation
            ElseIf theType Is GetType(ConsultationData) Then
                ' Only the joined name, as name, and ssn are copied.
                myNew = New ConsultationData With {.name = fml, _
                                                   .ssn = ssn}
            ElseIf theType Is GetType(TeldaRia.Corporate.MA.Party) Then
                ' Copies the joined name as fullName and the full address including county; no
                ' phone, email or identity fields are passed on.
                myNew = New TeldaRia.Corporate.MA.Party With {.fullName = fml, _
                                                                .address1 = address1, _
                                                                .address2 = address2, _
                                                                .city = city, _
                                                                .state = state, _
                                                                .stateFull = stateFull, _
                                                                .county = county, _
                                                                .zip = zip}
            Else
                ' Any other type ends here, including a type derived from a listed one, because
                ' each test compares Type objects with Is. A Nothing theType also falls through
                ' every test and then fails when theType.Name is read.
                Throw New InvalidCastException("Object of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
            End If
            Return myNew
        End Function

#End Region

#Region "Support functions"
        ''' <summary>
        ''' Lists 23 columns and then 23 values in the same order, so a new column must go at the
        ''' same position in both lists. id is left out so the database supplies it, and Save and
        ''' SaveAsNew read it back afterwards. String values pass through
        ''' TL2Database.QuoteStringSQL, while glSelected is written unquoted as the text of
        ''' Boolean.ToString.
        ''' </summary>
        Private Function MakeInsertQuery() As String
            Return "INSERT INTO [glPeople] (" & _
                                "firstName, " & _
                                "middleName, " & _
                                "lastName, " & _
                                "fml, " & _
                                "lfm, " & _
                                "Address1, " & _
                                "Address2, " & _
                                "City, " & _
                                "State, " & _
                                "StateFull, " & _
                                "County, " & _
                                "Zip, " & _
                                "phone, " & _
                                "fax, " & _
                                "email, " & _
                                "dob, " & _
                                "taxID, " & _
                                "glType, " & _
                                "cReference, " & _
                                "aReference, " & _
                                "glSelected, " & _
                                "gender, " & _
                                "ssn" & _
                                ") VALUES (" & _
                                 TL2Database.QuoteStringSQL(firstName) & ", " & _
                                 TL2Database.QuoteStringSQL(middleName) & ", " & _
                                 TL2Database.QuoteStringSQL(lastName) & ", " & _
                                 TL2Database.QuoteStringSQL(fml) & ", " & _
                                 TL2Database.QuoteStringSQL(lfm) & ", " & _
                                 TL2Database.QuoteStringSQL(address1) & ", " & _
                                 TL2Database.QuoteStringSQL(address2) & ", " & _
                                 TL2Database.QuoteStringSQL(city) & ", " & _
                                 TL2Database.QuoteStringSQL(state) & ", " & _
                                 TL2Database.QuoteStringSQL(stateFull) & ", " & _
                                 TL2Database.QuoteStringSQL(county) & ", " & _
                                 TL2Database.QuoteStringSQL(zip) & ", " & _
                                 TL2Database.QuoteStringSQL(phone) & ", " & _
                                 TL2Database.QuoteStringSQL(fax) & ", " & _
                                 TL2Database.QuoteStringSQL(email) & ", " & _
                                 TL2Database.QuoteStringSQL(dob) & ", " & _
                                 TL2Database.QuoteStringSQL(taxID) & ", " & _
                                 TL2Database.QuoteStringSQL(glType) & ", " & _
                                 TL2Database.QuoteStringSQL(cReference) & ", " & _
                                 TL2Database.QuoteStringSQL(aReference) & ", " & _
                                 glSelected.ToString & ", " & _
                                 TL2Database.QuoteStringSQL(gender) & ", " & _
                                 TL2Database.QuoteStringSQL(ssn) & _
                                 ")"
        End Function

        ''' <summary>
        ''' Sets the same 23 columns as the insert, naming each one, so their order here need not
        ''' match the insert's. The WHERE clause targets the row whose id equals the current id.
        ''' </summary>
        Private Function MakeUpdateQuery() As String
            Return "UPDATE [glPeople] SET FirstName=" & _
                                TL2Database.QuoteStringSQL(firstName) & ", MiddleName=" & _
                                TL2Database.QuoteStringSQL(middleName) & ", LastName=" & _
                                TL2Database.QuoteStringSQL(lastName) & ", fml=" & _
                                TL2Database.QuoteStringSQL(fml) & ", lfm=" & _
                                TL2Database.QuoteStringSQL(lfm) & ", Address1=" & _
                                TL2Database.QuoteStringSQL(address1) & ", Address2=" & _
                                TL2Database.QuoteStringSQL(address2) & ", City=" & _
                                TL2Database.QuoteStringSQL(city) & ", State=" & _
                                TL2Database.QuoteStringSQL(state) & ", StateFull=" & _
                                TL2Database.QuoteStringSQL(stateFull) & ", Zip=" & _
                                TL2Database.QuoteStringSQL(zip) & ", County=" & _
                                TL2Database.QuoteStringSQL(county) & ", Phone=" & _
                                TL2Database.QuoteStringSQL(phone) & ", Fax=" & _
                                TL2Database.QuoteStringSQL(fax) & ", Email=" & _
                                TL2Database.QuoteStringSQL(email) & ", DOB=" & _
                                TL2Database.QuoteStringSQL(dob) & ", TaxID=" & _
                                TL2Database.QuoteStringSQL(taxID) & ", glType=" & _
                                TL2Database.QuoteStringSQL(glType) & ", cReference=" & _
                                TL2Database.QuoteStringSQL(cReference) & ", aReference=" & _
                                TL2Database.QuoteStringSQL(aReference) & ", glSelected=" & _
                                 glSelected.ToString & ", gender=" & _
                                TL2Database.QuoteStringSQL(gender) & ", ssn=" & _
                                TL2Database.QuoteStringSQL(ssn) & _
                                " WHERE id=" & id
        End Function

        ''' <summary>
        ''' Expects the reader to be already positioned on a row by Read. Each of the 24 columns is
        ''' copied only when it is not DBNull, so a null column leaves the property at its default
        ''' of String.Empty, 0 or False. Values are assigned from Object by implicit conversion, so
        ''' data that cannot convert to the property type throws here. A column name absent from the
        ''' result set makes the reader's indexer throw.
        ''' </summary>
        Private Shared Function LoadData(ByRef theData As DbDataReader) As Person
            Dim tempItem As New Person
            With tempItem
                If Not IsDBNull(theData("id")) Then .id = theData("id")
                If Not IsDBNull(theData("FirstName")) Then .firstName = theData("FirstName")
                If Not IsDBNull(theData("MiddleName")) Then .middleName = theData("MiddleName")
                If Not IsDBNull(theData("LastName")) Then .lastName = theData("LastName")
                ' The stored fml and lfm texts are loaded, but the next read of either property
                ' rebuilds it from the name parts loaded above.
                If Not IsDBNull(theData("fml")) Then .fml = theData("fml")
                If Not IsDBNull(theData("lfm")) Then .lfm = theData("lfm")
                If Not IsDBNull(theData("Address1")) Then .address1 = theData("Address1")
                If Not IsDBNull(theData("Address2")) Then .address2 = theData("Address2")
                If Not IsDBNull(theData("City")) Then .city = theData("City")
                If Not IsDBNull(theData("State")) Then .state = theData("State")
                If Not IsDBNull(theData("StateFull")) Then .stateFull = theData("StateFull")
                If Not IsDBNull(theData("Zip")) Then .zip = theData("Zip")
                If Not IsDBNull(theData("County")) Then .county = theData("County")
                If Not IsDBNull(theData("Phone")) Then .phone = theData("Phone")
                If Not IsDBNull(theData("fax")) Then .fax = theData("fax")
                If Not IsDBNull(theData("email")) Then .email = theData("email")
                If Not IsDBNull(theData("DOB")) Then .dob = theData("DOB")
                If Not IsDBNull(theData("TaxID")) Then .taxID = theData("TaxID")
                If Not IsDBNull(theData("glType")) Then .glType = theData("glType")
                If Not IsDBNull(theData("cReference")) Then .cReference = theData("cReference")
                If Not IsDBNull(theData("aReference")) Then .aReference = theData("aReference")
                If Not IsDBNull(theData("glSelected")) Then .glSelected = theData("glSelected")
                If Not IsDBNull(theData("Gender")) Then .gender = theData("Gender")
                If Not IsDBNull(theData("ssn")) Then .ssn = theData("ssn")
            End With
            ' Every setter above marked the object changed, so the flag is cleared last to make a
            ' freshly loaded Person start unchanged. PropertyChanged fired for each field, but no
            ' handler can yet be attached to this local instance.
            tempItem.hasChanged = False
            Return tempItem
        End Function
#End Region

#Region "Shared functions returning Generic Litigation Party..."

        ''' <summary>
        ''' Returns an ArrayList of Person for the rows whose cReference matches the case id, in
        ''' whatever order the database yields them, since no ORDER BY is given. A case id of 0
        ''' returns an empty list without connecting. If the connection does not open, the list also
        ''' comes back empty.
        ''' </summary>
        Public Shared Function GetPeople(ByVal theCaseID As Long) As ArrayList
            Dim myList As New ArrayList

            ''First, abandon ship if caseID = 0; that's a fool's call
            If theCaseID = 0 Then Return myList

            TL2Database.dbConnect()
            If TL2Database.ConnectionState = ConnectionState.Open Then
                ' The case id goes through TL2Database.QuoteStringSQL and is matched against
                ' cReference, the same string field that ConvertTo copies into case_id.
                Using myCommand As DbCommand = TL2Database.NewCommand("SELECT * FROM [glPeople] WHERE cReference=" & TL2Database.QuoteStringSQL(theCaseID))
                    Try
                        Using Rs As DbDataReader = myCommand.ExecuteReader
                            ' HasRows guards the loop. Each Read advances to the next row, and
                            ' LoadData builds a fresh Person from it.
                            If Rs.HasRows Then
                                While Rs.Read
                                    Dim tempItem As Person = LoadData(Rs)
                                    myList.Add(tempItem)
                                End While
                            End If
                            Rs.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            TL2Database.dbDisconnect()

            Return myList
        End Function 'GetPeople

        ''' <summary>
        ''' Same loading loop as the overload above, but with no filter, so every glPeople row is
        ''' returned.
        ''' </summary>
        Public Shared Function GetPeople() As ArrayList
            Dim myList As New ArrayList
            TL2Database.dbConnect()
            If TL2Database.ConnectionState = ConnectionState.Open Then
                Using myCommand As DbCommand = TL2Database.NewCommand("SELECT * FROM [glPeople]")
                    Try
                        Using Rs As DbDataReader = myCommand.ExecuteReader
                            If Rs.HasRows Then
                                While Rs.Read
                                    Dim tempItem As Person = LoadData(Rs)
                                    myList.Add(tempItem)
                                End While
                            End If
                            Rs.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            TL2Database.dbDisconnect()

            Return myList
        End Function 'GetPeople

        ''' <summary>
        ''' Returns a blank Person with id 0 and empty fields when the id is not numeric, when the
        ''' connection is not open, or when no row matches. If several rows match, only the first
        ''' one read is used.
        ''' </summary>
        Public Shared Function GetPerson(ByVal theID As String) As Person
            Dim A As New Person

            ''First, abandon ship if the ID is not a number
            If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return A

            TL2Database.dbConnect()
            If TL2Database.ConnectionState = ConnectionState.Open Then
                Using myCommand As DbCommand = TL2Database.NewCommand("SELECT * FROM [glPeople] WHERE id=" & theID)
                    Try
                        Using Rs As DbDataReader = myCommand.ExecuteReader
                            If Rs.HasRows Then
                                Rs.Read()
                                ' The blank instance created above is replaced only when a row was
                                ' read. A miss therefore leaves A with id 0 and hasChanged False.
                                A = LoadData(Rs)
                            End If
                            Rs.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting single party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            TL2Database.dbDisconnect()

            Return A
        End Function 'GetPerson
#End Region

    End Class
End Namespace
