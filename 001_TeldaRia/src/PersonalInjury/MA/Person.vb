' Models one person row of the PIPeople table: name parts, composed names, address, contact, date,
' reference and custom fields, plus a selection flag. The plain field setters mark hasChanged when
' the value differs and always raise PropertyChanged. LoadData fills an instance from the current
' reader row and then clears that flag. The shared Get methods open the connection, read rows
' through LoadData and close it again, while Save, SaveAsNew and Delete run their SQL inside a
' TransactionScope between dbConnect and dbDisconnect. Because fml and lfm are rebuilt from the
' name parts whenever they are read, queries, equality, hashing and ConvertTo all see the composed
' names.
Imports System.ComponentModel
Imports TeldaRia.TL2Database
Namespace PersonalInjury.MA
    Public Class Person
        Implements ICommonDB, INotifyPropertyChanged, ICommonParty
        ''' <summary>
        ''' Dirty flag for the whole object. The setters below turn it on, and reading fml or lfm
        ''' can turn it on too. Only LoadData, or a caller, turns it off again.
        ''' </summary>
        Private m_hasChanged As Boolean
        ''' <summary>
        ''' Assigning this property raises no PropertyChanged event, so bound views are not told
        ''' when the dirty state flips.
        ''' </summary>
        Public Property hasChanged() As Boolean
            Get
                Return Me.m_hasChanged
            End Get
            Set(ByVal value As Boolean)
                Me.m_hasChanged = value
            End Set
        End Property
        Private m_id As Long
        Public Property id() As Long
            Get
                Return Me.m_id
            End Get
            Set(ByVal Value As Long)
                ' The id is compared before it is stored, so assigning the same id leaves the
                ' dirty flag alone, yet the event below still fires.
                If Me.m_id <> Value Then Me.hasChanged = True
                Me.m_id = Value
                Me.NotifyPropertyChanged("id")
            End Set
        End Property
        ''' <summary>
        ''' Last composed or assigned first-middle-last name. The getter keeps it when every name
        ''' part is empty, so a value loaded from the fml column survives for a record that has no
        ''' separate name parts.
        ''' </summary>
        Private m_fml As String = String.Empty
        ''' <summary>
        ''' Returns the name in first-middle-last order. Empty parts are skipped and the rest are
        ''' joined with single spaces. For example, first "Ann", middle "", last "Lee" gives "Ann
        ''' Lee", and only middle "B" gives "B". Reading it can change the stored value and the
        ''' dirty flag.
        ''' </summary>
        Public Property fml() As String
            Get
                Dim theName As String = String.Empty
                ' Nothing name parts are replaced through their setters, so later Length checks
                ' cannot fail. Each replacement raises PropertyChanged for that part even though
                ' the visible text stays empty.
                If firstName Is Nothing Then firstName = String.Empty
                If middleName Is Nothing Then middleName = String.Empty
                If lastName Is Nothing Then lastName = String.Empty
                ' With no name parts at all, the composed name falls back to whatever was stored
                ' last, which is usually the value LoadData or a caller assigned directly.
                If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                    'This is the last update
                    If m_fml.Length > 0 Then
                        theName = m_fml
                    Else
                        theName = String.Empty
                    End If
                Else
                    ' At least one part is present, so the name is rebuilt from scratch and adds a
                    ' space only between non-empty pieces.
                    theName = String.Empty
                    If firstName.Length > 0 Then theName = firstName
                    If middleName.Length > 0 Then
                        If theName.Length > 0 Then
                            theName &= " " + middleName
                        Else
                            theName = middleName
                        End If
                    End If
                    If lastName.Length > 0 Then
                        If theName.Length > 0 Then
                            theName &= " " + lastName
                        Else
                            theName = lastName
                        End If
                    End If
                End If
                ' A rebuilt name that differs from the stored one replaces it and marks the object
                ' changed. Bound views get no PropertyChanged for fml here, only for the setter
                ' path.
                If theName <> m_fml Then
                    m_fml = theName
                    Me.hasChanged = True
                End If
                Return Me.m_fml
            End Get
            Set(ByVal Value As String)
                ' A direct assignment is stored without marking the object changed. The next read
                ' overwrites it if any name part is non-empty, so this only sticks for records
                ' with no name parts.
                Me.m_fml = Value
                Me.NotifyPropertyChanged("fml")
            End Set
        End Property
        Private m_lfm As String = String.Empty
        ''' <summary>
        ''' Returns the name as last, then comma, first, then middle. For example, last "Lee", first
        ''' "Ann", middle "B" gives "Lee, Ann B". Without a last name, first "Ann" and middle "B"
        ''' give "Ann B". The same caching and dirty-flag rules as fml apply.
        ''' </summary>
        Public Property lfm() As String
            Get
                Dim theName As String = String.Empty
                ' The name parts are read directly here, so they must not be Nothing when this
                ' runs. Reading fml first turns any Nothing part into an empty string.
                If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                    'This is the last update
                    If m_lfm.Length > 0 Then
                        theName = m_lfm
                    Else
                        theName = String.Empty
                    End If
                Else
                    ' theName starts empty, so the last name, when present, always opens the
                    ' result and the inner Length test only matters if the order of these blocks
                    ' changes.
                    If lastName.Length > 0 Then
                        If theName.Length > 0 Then
                            theName &= " " + lastName
                        Else
                            theName = lastName
                        End If
                    End If
                    If firstName.Length > 0 Then
                        If theName.Length > 0 Then
                            ' The comma goes only after a preceding last name, or after anything
                            ' already collected. First name alone comes out with no comma.
                            theName &= ", " + firstName
                        Else
                            theName = firstName
                        End If
                    End If
                    If middleName.Length > 0 Then
                        If theName.Length > 0 Then
                            theName &= " " + middleName
                        Else
                            theName = middleName
                        End If
                    End If
                End If
                ' Same rule as fml: a different rebuilt value is stored and sets hasChanged
                ' without raising PropertyChanged.
                If theName <> m_lfm Then
                    m_lfm = theName
                    Me.hasChanged = True
                End If
                Return Me.m_lfm
            End Get
            Set(ByVal Value As String)
                ' Stored without touching hasChanged, and kept only while all three name parts are
                ' empty.
                Me.m_lfm = Value
                Me.NotifyPropertyChanged("lfm")
            End Set
        End Property
        Private m_firstName As String = String.Empty
        Public Property firstName() As String
            Get
                Return Me.m_firstName
            End Get
            Set(ByVal Value As String)
                ' Like the other field setters below, it sets hasChanged only when the text
                ' differs but raises PropertyChanged on every assignment, including one that
                ' repeats the current value.
                If Me.m_firstName <> Value Then Me.hasChanged = True
                Me.m_firstName = Value
                Me.NotifyPropertyChanged("firstName")
            End Set
        End Property
        Private m_middleName As String = String.Empty
        Public Property middleName() As String
            Get
                Return Me.m_middleName
            End Get
            Set(ByVal Value As String)
                If Me.m_middleName <> Value Then Me.hasChanged = True
                Me.m_middleName = Value
                Me.NotifyPropertyChanged("middleName")
            End Set
        End Property
        Private m_lastName As String = String.Empty
        Public Property lastName() As String
            Get
                Return Me.m_lastName
            End Get
            Set(ByVal Value As String)
                If Me.m_lastName <> Value Then Me.hasChanged = True
                Me.m_lastName = Value
                Me.NotifyPropertyChanged("lastName")
            End Set
        End Property
        Private m_address1 As String = String.Empty
        Public Property address1() As String
            Get
                Return Me.m_address1
            End Get
            Set(ByVal Value As String)
                If Me.m_address1 <> Value Then Me.hasChanged = True
                Me.m_address1 = Value
                Me.NotifyPropertyChanged("address1")
            End Set
        End Property
        Private m_address2 As String = String.Empty
        Public Property address2() As String
            Get
                Return Me.m_address2
            End Get
            Set(ByVal Value As String)
                If Me.m_address2 <> Value Then Me.hasChanged = True
                Me.m_address2 = Value
                Me.NotifyPropertyChanged("address2")
            End Set
        End Property
        Private m_city As String = String.Empty
        Public Property city() As String
            Get
                Return Me.m_city
            End Get
            Set(ByVal Value As String)
                If Me.m_city <> Value Then Me.hasChanged = True
                Me.m_city = Value
                Me.NotifyPropertyChanged("city")
            End Set
        End Property
        Private m_state As String = String.Empty
        Public Property state() As String
            Get
                Return Me.m_state
            End Get
            Set(ByVal Value As String)
                If Me.m_state <> Value Then Me.hasChanged = True
                Me.m_state = Value
                Me.NotifyPropertyChanged("state")
            End Set
        End Property
        Private m_stateFull As String = String.Empty
        Public Property stateFull() As String
            Get
                Return Me.m_stateFull
            End Get
            Set(ByVal Value As String)
                If Me.m_stateFull <> Value Then Me.hasChanged = True
                Me.m_stateFull = Value
                Me.NotifyPropertyChanged("stateFull")
            End Set
        End Property
        Private m_zip As String = String.Empty
        Public Property zip() As String
            Get
                Return Me.m_zip
            End Get
            Set(ByVal Value As String)
                If Me.m_zip <> Value Then Me.hasChanged = True
                Me.m_zip = Value
                Me.NotifyPropertyChanged("zip")
            End Set
        End Property
        Private m_phone As String = String.Empty
        Public Property phone() As String
            Get
                Return Me.m_phone
            End Get
            Set(ByVal Value As String)
                If Me.m_phone <> Value Then Me.hasChanged = True
                Me.m_phone = Value
                Me.NotifyPropertyChanged("phone")
            End Set
        End Property
        Private m_fax As String = String.Empty
        Public Property fax() As String
            Get
                Return Me.m_fax
            End Get
            Set(ByVal Value As String)
                If Me.m_fax <> Value Then Me.hasChanged = True
                Me.m_fax = Value
                Me.NotifyPropertyChanged("fax")
            End Set
        End Property
        Private m_email As String = String.Empty
        Public Property email() As String
            Get
                Return Me.m_email
            End Get
            Set(ByVal Value As String)
                If Me.m_email <> Value Then Me.hasChanged = True
                Me.m_email = Value
                Me.NotifyPropertyChanged("email")
            End Set
        End Property
        Private m_gender As String = String.Empty
        Public Property gender() As String
            Get
                Return Me.m_gender
            End Get
            Set(ByVal Value As String)
                If Me.m_gender <> Value Then Me.hasChanged = True
                Me.m_gender = Value
                Me.NotifyPropertyChanged("gender")
            End Set
        End Property
        ''' <summary>
        ''' Maps the stored gender code to display text: "0" gives "Female", "1" gives "Male", and
        ''' anything else, including empty, gives "N/A".
        ''' </summary>
        Public ReadOnly Property GenderString() As String
            Get
                Select Case Me.m_gender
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
        Public Property ssn() As String
            Get
                Return Me.m_ssn
            End Get
            Set(ByVal Value As String)
                If Me.m_ssn <> Value Then Me.hasChanged = True
                Me.m_ssn = Value
                Me.NotifyPropertyChanged("ssn")
            End Set
        End Property
        Private m_dob As String = String.Empty
        Public Property dob() As String
            Get
                Return Me.m_dob
            End Get
            Set(ByVal Value As String)
                If Me.m_dob <> Value Then Me.hasChanged = True
                Me.m_dob = Value
                Me.NotifyPropertyChanged("dob")
            End Set
        End Property
        Private m_doa As String = String.Empty
        Public Property doa() As String
            Get
                Return Me.m_doa
            End Get
            Set(ByVal Value As String)
                If Me.m_doa <> Value Then Me.hasChanged = True
                Me.m_doa = Value
                Me.NotifyPropertyChanged("doa")
            End Set
        End Property
        Private m_doh As String = String.Empty
        Public Property doh() As String
            Get
                Return Me.m_doh
            End Get
            Set(ByVal Value As String)
                If Me.m_doh <> Value Then Me.hasChanged = True
                Me.m_doh = Value
                Me.NotifyPropertyChanged("doh")
            End Set
        End Property
        Private m_dod As String = String.Empty
        Public Property dod() As String
            Get
                Return Me.m_dod
            End Get
            Set(ByVal Value As String)
                If Me.m_dod <> Value Then Me.hasChanged = True
                Me.m_dod = Value
                Me.NotifyPropertyChanged("dod")
            End Set
        End Property
        Private m_doe As String = String.Empty
        Public Property doe() As String
            Get
                Return Me.m_doe
            End Get
            Set(ByVal Value As String)
                If Me.m_doe <> Value Then Me.hasChanged = True
                Me.m_doe = Value
                Me.NotifyPropertyChanged("doe")
            End Set
        End Property
        Private m_ddb As String = String.Empty
        Public Property ddb() As String
            Get
                Return Me.m_ddb
            End Get
            Set(ByVal Value As String)
                If Me.m_ddb <> Value Then Me.hasChanged = True
                Me.m_ddb = Value
                Me.NotifyPropertyChanged("ddb")
            End Set
        End Property
        Private m_cReference As String = String.Empty
        Public Property cReference() As String
            Get
                Return Me.m_cReference
            End Get
            Set(ByVal Value As String)
                If Me.m_cReference <> Value Then Me.hasChanged = True
                Me.m_cReference = Value
                Me.NotifyPropertyChanged("cReference")
            End Set
        End Property
        Private m_custom1 As String = String.Empty
        Public Property custom1() As String
            Get
                Return Me.m_custom1
            End Get
            Set(ByVal Value As String)
                If Me.m_custom1 <> Value Then Me.hasChanged = True
                Me.m_custom1 = Value
                Me.NotifyPropertyChanged("custom1")
            End Set
        End Property
        Private m_custom2 As String = String.Empty
        Public Property custom2() As String
            Get
                Return Me.m_custom2
            End Get
            Set(ByVal Value As String)
                If Me.m_custom2 <> Value Then Me.hasChanged = True
                Me.m_custom2 = Value
                Me.NotifyPropertyChanged("custom2")
            End Set
        End Property
        Private m_custom3 As String = String.Empty
        Public Property custom3() As String
            Get
                Return Me.m_custom3
            End Get
            Set(ByVal Value As String)
                If Me.m_custom3 <> Value Then Me.hasChanged = True
                Me.m_custom3 = Value
                Me.NotifyPropertyChanged("custom3")
            End Set
        End Property
        Private m_custom4 As String = String.Empty
        Public Property custom4() As String
            Get
                Return Me.m_custom4
            End Get
            Set(ByVal Value As String)
                If Me.m_custom4 <> Value Then Me.hasChanged = True
                Me.m_custom4 = Value
                Me.NotifyPropertyChanged("custom4")
            End Set
        End Property
        Private m_custom5 As String = String.Empty
        Public Property custom5() As String
            Get
                Return Me.m_custom5
            End Get
            Set(ByVal Value As String)
                If Me.m_custom5 <> Value Then Me.hasChanged = True
                Me.m_custom5 = Value
                Me.NotifyPropertyChanged("custom5")
            End Set
        End Property
        Private m_aReference As String = String.Empty
        Public Property aReference() As String
            Get
                Return Me.m_aReference
            End Get
            Set(ByVal Value As String)
                If Me.m_aReference <> Value Then Me.hasChanged = True
                Me.m_aReference = Value
                Me.NotifyPropertyChanged("aReference")
            End Set
        End Property
        Private m_pType As String = String.Empty
        Public Property pType() As String
            Get
                Return Me.m_pType
            End Get
            Set(ByVal Value As String)
                If Me.m_pType <> Value Then Me.hasChanged = True
                Me.m_pType = Value
                Me.NotifyPropertyChanged("pType")
            End Set
        End Property
        Private m_pSelected As Boolean
        Public Property pSelected() As Boolean
            Get
                Return Me.m_pSelected
            End Get
            Set(ByVal Value As Boolean)
                If Me.m_pSelected <> Value Then Me.hasChanged = True
                Me.m_pSelected = Value
                Me.NotifyPropertyChanged("pSelected")
            End Set
        End Property
        ''' <summary>
        ''' Age in whole years is the number of full years from dob to today; it goes up on the
        ''' birthday anniversary. An empty or unparseable dob gives an empty string. IsDate and
        ''' CDate parse with the current culture.
        ''' </summary>
        Public ReadOnly Property age() As String
            Get
                If IsDate(dob) Then
                    ' .Date drops any time of day from the parsed dob, so only calendar days take
                    ' part in the year count.
                    Return CStr(WholeYears(CDate(dob).Date, DateTime.Today))
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        ''' <summary>
        ''' Single-line address: street lines, city and state separated by ", ", and the zip after a
        ''' plain space. With address1 "A", address2 empty, city "C", state "S" and zip "Z" the
        ''' result is "A, C, S Z". Empty or Nothing parts are skipped with their separators.
        ''' </summary>
        Public ReadOnly Property AddressString() As String
            Get
                Dim flag As New System.Text.StringBuilder
                If Not [String].IsNullOrEmpty(address1) Then flag.Append(address1)
                If Not [String].IsNullOrEmpty(address2) Then
                    If flag.Length > 0 Then flag.Append(", ")
                    flag.Append(address2)
                End If
                If Not [String].IsNullOrEmpty(city) Then
                    If flag.Length > 0 Then flag.Append(", ")
                    flag.Append(city)
                End If
                If Not [String].IsNullOrEmpty(state) Then
                    If flag.Length > 0 Then flag.Append(", ")
                    flag.Append(state)
                End If

                If Not [String].IsNullOrEmpty(zip) Then
                    ' The zip takes a space rather than a comma so it sits after the state as in a
                    ' postal line. If only the zip is set, no separator is added.
                    If flag.Length > 0 Then flag.Append(" ")
                    flag.Append(zip)
                End If
                Return flag.ToString
            End Get
        End Property
        ''' <summary>
        ''' Joins the two street lines with ", " only when both are non-empty. For example, "A" and
        ''' "B" give "A, B", while "" and "B" give "B".
        ''' </summary>
        Public ReadOnly Property StreetAddress() As String
            Get
                Dim theAddress As New System.Text.StringBuilder
                theAddress.Append(address1)
                If theAddress.Length > 0 AndAlso address2.Length > 0 Then theAddress.Append(", ")
                theAddress.Append(address2)
                Return theAddress.ToString
            End Get
        End Property
        ''' <summary>
        ''' Multi-line address for documents: each street line, then a city-state-zip line,
        ''' separated by the vertical tab character. With all five parts set the result is "A", VT,
        ''' "B", VT, "C, S Z". With no city it is "A", VT, "B", VT, "S Z".
        ''' </summary>
        Public ReadOnly Property AddressBlock() As String
            Get
                Dim flag As New System.Text.StringBuilder
                If Not [String].IsNullOrEmpty(address1) Then flag.Append(address1)
                If Not [String].IsNullOrEmpty(address2) Then
                    ' A separator is added only when something precedes it, so a block with no
                    ' street lines starts directly with the city.
                    If flag.Length > 0 Then flag.Append(vbVerticalTab)
                    flag.Append(address2)
                End If
                If Not [String].IsNullOrEmpty(city) Then
                    If flag.Length > 0 Then flag.Append(vbVerticalTab)
                    flag.Append(city)
                End If
                If Not [String].IsNullOrEmpty(state) Then
                    ' State joins the city on the same line with a comma. Without a city it opens
                    ' a new line, or starts the block when nothing came before.
                    If Not [String].IsNullOrEmpty(city) Then
                        flag.Append(", ")
                    ElseIf flag.Length > 0 Then
                        flag.Append(vbVerticalTab)
                    End If
                    flag.Append(state)
                End If
                If Not [String].IsNullOrEmpty(zip) Then
                    ' Zip follows city or state after one space. When both are empty it starts its
                    ' own line instead.
                    If Not [String].IsNullOrEmpty(city) Or Not [String].IsNullOrEmpty(state) Then
                        flag.Append(" ")
                    ElseIf flag.Length > 0 Then
                        flag.Append(vbVerticalTab)
                    End If
                    flag.Append(zip)
                End If
                Return flag.ToString
            End Get
        End Property
        ''' <summary>
        ''' Each of these display properties does its own Attorney.GetAttorney lookup by aReference,
        ''' so binding all five performs five separate lookups.
        ''' </summary>
        Public ReadOnly Property AttorneyDisplayName() As String
            Get
                Return Attorney.GetAttorney(aReference).fullName
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayAddress() As String
            Get
                Return Attorney.GetAttorney(aReference).AddressString
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayEmail() As String
            Get
                Return Attorney.GetAttorney(aReference).email
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayPhone() As String
            Get
                Return Attorney.GetAttorney(aReference).phone
            End Get
        End Property
        Public ReadOnly Property AttorneyDisplayFax() As String
            Get
                Return Attorney.GetAttorney(aReference).fax
            End Get
        End Property
        ''' <summary>
        ''' Same pieces and separators as the last line of AddressBlock: with city "C", state "S"
        ''' and zip "Z" it gives "C, S Z". A lone zip comes out with no leading space.
        ''' </summary>
        Public ReadOnly Property CityStateZip() As String
            Get
                Dim flag As New System.Text.StringBuilder

                If Not [String].IsNullOrEmpty(city) Then
                    flag.Append(city)
                End If

                If Not [String].IsNullOrEmpty(state) Then
                    If flag.Length > 0 Then flag.Append(", ")
                    flag.Append(state)
                End If

                If Not [String].IsNullOrEmpty(zip) Then
                    If flag.Length > 0 Then flag.Append(" ")
                    flag.Append(zip)
                End If
                Return flag.ToString
            End Get
        End Property
        ''' <summary>
        ''' MemberwiseClone copies every field, the PropertyChanged handler list included, so
        ''' handlers attached to the original are also called when the copy changes. The copy keeps
        ''' the same id, so saving it updates the original's row.
        ''' </summary>
        Public Function ShallowCopy() As Person
            Return Me.MemberwiseClone
        End Function
        ''' <summary>
        ''' Two objects are equal when they are the same runtime type, have equal hash codes, and
        ''' every public property declared on that type returns equal values. The check stops at the
        ''' first property that differs.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then
                Return False
            End If
            ' The hash combines id and the composed fml, so objects whose id or name differ are
            ' rejected here before any reflection runs.
            If Not Me.GetHashCode.Equals(obj.GetHashCode) Then
                Return False
            End If
            Dim tiThis As Type = Me.GetType
            Dim tiObj As Type = obj.GetType

            ' DeclaredOnly restricts the comparison to properties of this class. Computed ones
            ' such as fml, age and the attorney display properties are included, so each is
            ' evaluated on both objects, and hasChanged itself must also match.
            Dim pi() As System.Reflection.PropertyInfo = tiThis.GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.DeclaredOnly)

            Dim allEqual As Boolean = False
            For Each ppi As System.Reflection.PropertyInfo In pi
                Dim piObj As System.Reflection.PropertyInfo = tiObj.GetProperty(ppi.Name)
                Dim u1, u2 As Object
                u1 = ppi.GetValue(Me, Nothing)
                u2 = piObj.GetValue(obj, Nothing)
                ' Two Nothing values count as equal, while one Nothing against a value counts as
                ' different. Non-null values use their own Equals, which for strings is an
                ' ordinal, case-sensitive comparison.
                If Not u1 Is Nothing And Not u2 Is Nothing Then
                    allEqual = u1.Equals(u2)
                ElseIf u1 Is Nothing And u2 Is Nothing Then
                    allEqual = True
                Else
                    allEqual = False
                End If
                If Not allEqual Then Return False
            Next
            Return allEqual
        End Function
        ''' <summary>
        ''' XOR of the id hash and the composed-name hash. It changes whenever the id or any name
        ''' part changes, and reading fml here can also set hasChanged.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return id.GetHashCode Xor fml.GetHashCode
        End Function
        ''' <summary>
        ''' Shows the composed first-middle-last name, so lists bound without a display member show
        ''' people by name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return fml
        End Function
        ''' <summary>
        ''' Removes this person's row by id. The id is concatenated into the SQL text, so an unsaved
        ''' object with id 0 matches only a row whose id is 0.
        ''' </summary>
        Public Sub Delete() Implements ICommonDB.Delete
            dbConnect()
            ' The delete runs inside a TransactionScope, so it takes effect only if scope.Complete
            ' is reached.
            Using scope As New Transactions.TransactionScope
                Using cmd As Common.DbCommand = NewCommand("DELETE FROM [PIPeople] WHERE id=" & Me.id)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        ' The failure is logged, then rethrown as a DataException carrying the
                        ' product name, the full command text and the original exception as inner
                        ' exception.
                        Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                ' Without this call, disposing the scope rolls the delete back.
                scope.Complete()
            End Using
            dbDisconnect()
        End Sub
        ''' <summary>
        ''' Upserts by id: it checks whether a row with this id exists, then runs either the UPDATE
        ''' or an INSERT followed by a read of the new id. All of this runs in one transaction.
        ''' </summary>
        Public Sub Save() Implements ICommonDB.Save
            dbConnect()
            ' When dbConnect leaves the connection closed, nothing is written and no error is
            ' raised.
            If ConnectionState = ConnectionState.Open Then
                Using scope As New Transactions.TransactionScope
                    Dim theEntry As Boolean
                    ' Only the presence of a row matters here. HasRows is captured before the
                    ' reader closes so the same connection can run the next command.
                    Using cmd As Common.DbCommand = NewCommand("SELECT id FROM [PIPeople] WHERE id=" & Me.id)
                        Try
                            Using theData As Common.DbDataReader = cmd.ExecuteReader
                                theEntry = theData.HasRows
                                theData.Close()
                            End Using
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                        End Try
                    End Using

                    ' An existing row is overwritten in full by MakeUpdateQuery. Otherwise a new
                    ' row is inserted and the object takes the id the database assigned.
                    If theEntry Then
                        Using cmd As Common.DbCommand = NewCommand(Me.MakeUpdateQuery)
                            Try
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                    Else
                        Using cmd As Common.DbCommand = NewCommand(Me.MakeInsertQuery)
                            Try
                                cmd.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                        ' The last-row-id query must run right after the insert on the same
                        ' connection so that it returns this row's id rather than one from another
                        ' insert.
                        Using cmd As Common.DbCommand = NewCommand(GetLastRowIDQueryText)
                            Try
                                ' Assigning through the id property sets hasChanged and raises
                                ' PropertyChanged("id"), so bound views see the new key.
                                Me.id = CType(cmd.ExecuteScalar, Long)
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                            End Try
                        End Using
                    End If

                    ' Completing the scope commits the existence check, the write and the id read
                    ' together. An exception before this point leaves the scope uncompleted, so
                    ' the write is rolled back.
                    scope.Complete()
                End Using
            End If
            dbDisconnect()
        End Sub
        ''' <summary>
        ''' Always inserts a new row, even when the object was loaded from an existing one, then
        ''' moves this object onto the new id. The old row is left unchanged.
        ''' </summary>
        Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                Using scope As New Transactions.TransactionScope
                    Using cmd As Common.DbCommand = NewCommand(Me.MakeInsertQuery)
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    Using cmd As Common.DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            Me.id = CType(cmd.ExecuteScalar, Long)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                    scope.Complete()
                End Using
            End If
            dbDisconnect()
        End Sub
        ''' <summary>
        ''' Implemented for 2-way data binding.
        ''' </summary>
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises PropertyChanged with this object as sender. The setters call it after storing the
        ''' value, so handlers read the new value.
        ''' </summary>
        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Builds an object of the requested type from this person's fields. The copied field set
        ''' depends on the target, and a type it does not know raises InvalidCastException. The fml
        ''' and lfm values are read through their getters, so the copies get freshly composed names.
        ''' </summary>
        Public Function ConvertTo(theType As System.Type) As Object Implements ICommonParty.ConvertTo
            ' Asking for this class returns the same instance, not a copy, so changes to the
            ' result change this person.
            If theType Is GetType(Person) Then
                Return Me
            ElseIf theType Is GetType(Criminal.MA.Person) Then
                ' The criminal-practice person gets the name parts and both composed names. It
                ' receives phone as homePhone and has no email, fax or reference fields copied.
                Dim thePlaintiff As New Criminal.MA.Person
                thePlaintiff.firstName = Me.firstName
                thePlaintiff.middleName = Me.middleName
                thePlaintiff.lastName = Me.lastName
                thePlaintiff.nameFML = Me.fml
                thePlaintiff.nameLFM = Me.lfm
                thePlaintiff.address1 = Me.address1
                thePlaintiff.address2 = Me.address2
                thePlaintiff.city = Me.city
                thePlaintiff.state = Me.state
                thePlaintiff.stateFull = Me.stateFull
                thePlaintiff.zip = Me.zip
                thePlaintiff.ssn = Me.ssn
                thePlaintiff.dob = Me.dob
                thePlaintiff.gender = Me.gender
                thePlaintiff.homePhone = Me.phone
                Return thePlaintiff
            ElseIf theType Is GetType(Divorce.Common.Child) Then
                ' Child and Party both get fml as fullName. Child is not given phone or email,
                ' while Party is.
                Dim theChild As New Divorce.Common.Child
                theChild.firstName = Me.firstName
                theChild.middleName = Me.middleName
                theChild.lastName = Me.lastName
                theChild.fullName = Me.fml
                theChild.address1 = Me.address1
                theChild.address2 = Me.address2
                theChild.city = Me.city
                theChild.state = Me.state
                theChild.stateFull = Me.stateFull
                theChild.zip = Me.zip
                theChild.ssn = Me.ssn
                theChild.dob = Me.dob
                theChild.gender = Me.gender
                Return theChild
            ElseIf theType Is GetType(Divorce.Common.Party) Then
                Dim theParty As New Divorce.Common.Party
                theParty.firstName = Me.firstName
                theParty.middleName = Me.middleName
                theParty.lastName = Me.lastName
                theParty.fullName = Me.fml
                theParty.address1 = Me.address1
                theParty.address2 = Me.address2
                theParty.city = Me.city
                theParty.state = Me.state
                theParty.stateFull = Me.stateFull
                theParty.zip = Me.zip
                theParty.ssn = Me.ssn
                theParty.dob = Me.dob
                theParty.gender = Me.gender
                theParty.phone = Me.phone
                theParty.email = Me.email
                Return theParty
            ElseIf theType Is GetType(GenLit.MA.Person) Then
                ' Field for field this matches the source, apart from fax, the dates other than
                ' dob, references, custom fields and pType, which are not copied.
                Dim thePlaintiff As New GenLit.MA.Person
                thePlaintiff.firstName = Me.firstName
                thePlaintiff.middleName = Me.middleName
                thePlaintiff.lastName = Me.lastName
                thePlaintiff.fml = Me.fml
                thePlaintiff.lfm = Me.lfm
                thePlaintiff.address1 = Me.address1
                thePlaintiff.address2 = Me.address2
                thePlaintiff.city = Me.city
                thePlaintiff.state = Me.state
                thePlaintiff.stateFull = Me.stateFull
                thePlaintiff.zip = Me.zip
                thePlaintiff.ssn = Me.ssn
                thePlaintiff.dob = Me.dob
                thePlaintiff.gender = Me.gender
                thePlaintiff.phone = Me.phone
                thePlaintiff.email = Me.email
                Return thePlaintiff
            ElseIf theType Is GetType(TLCommon.CommonParty) Then
                Dim theNewParty As New TeldaRia.TLCommon.CommonParty
                ' CInt needs cReference to be a whole number in Integer range. An empty or
                ' non-numeric reference makes the conversion throw rather than return a party.
                theNewParty.case_id = CInt(Me.cReference)
                theNewParty.role = Me.pType
                theNewParty.firstName = Me.firstName
                theNewParty.middleName = Me.middleName
                theNewParty.lastName = Me.lastName
                theNewParty.nameFML = Me.fml
                theNewParty.nameLFM = Me.lfm
                theNewParty.address1 = Me.address1
                theNewParty.address2 = Me.address2
                theNewParty.city = Me.city
                theNewParty.state = Me.state
                theNewParty.stateFull = Me.stateFull
                theNewParty.zip = Me.zip
                theNewParty.ssn = Me.ssn
                theNewParty.dob = Me.dob
                theNewParty.gender = Me.gender
                theNewParty.home_phone = Me.phone
                theNewParty.email = Me.email
                ' SourceObject keeps a reference back to this person, so the common party can be
                ' traced to the object it came from.
                theNewParty.SourceObject = Me
                Return theNewParty
            ElseIf theType Is GetType(Probate.Common.Person) Then
                ' The probate person gets no ssn or email, unlike the real-estate person below,
                ' which gets both.
                Dim newPerson As New Probate.Common.Person
                newPerson.firstName = Me.firstName
                newPerson.middleName = Me.middleName
                newPerson.lastName = Me.lastName
                newPerson.fml = Me.fml
                newPerson.lfm = Me.lfm
                newPerson.address1 = Me.address1
                newPerson.address2 = Me.address2
                newPerson.city = Me.city
                newPerson.state = Me.state
                newPerson.stateFull = Me.stateFull
                newPerson.zip = Me.zip
                newPerson.dob = Me.dob
                newPerson.gender = Me.gender
                newPerson.phone = Me.phone
                Return newPerson
            ElseIf theType Is GetType(RealEstate.Common.Person) Then
                Dim newPerson As New RealEstate.Common.Person
                newPerson.firstName = Me.firstName
                newPerson.middleName = Me.middleName
                newPerson.lastName = Me.lastName
                newPerson.fml = Me.fml
                newPerson.lfm = Me.lfm
                newPerson.address1 = Me.address1
                newPerson.address2 = Me.address2
                newPerson.city = Me.city
                newPerson.state = Me.state
                newPerson.stateFull = Me.stateFull
                newPerson.zip = Me.zip
                newPerson.ssn = Me.ssn
                newPerson.dob = Me.dob
                newPerson.gender = Me.gender
                newPerson.phone = Me.phone
                newPerson.email = Me.email
                Return newPerson

            ElseIf theType Is GetType(WorkersComp.MA.Employee) Then
                ' The employee gets the name parts and composed names under nameFML and nameLFM,
                ' and phone under phone.
                Dim newEmployee As New WorkersComp.MA.Employee
                newEmployee.firstName = Me.firstName
                newEmployee.middleName = Me.middleName
                newEmployee.lastName = Me.lastName
                newEmployee.nameFML = Me.fml
                newEmployee.nameLFM = Me.lfm
                newEmployee.address1 = Me.address1
                newEmployee.address2 = Me.address2
                newEmployee.city = Me.city
                newEmployee.state = Me.state
                newEmployee.stateFull = Me.stateFull
                newEmployee.zip = Me.zip
                newEmployee.ssn = Me.ssn
                newEmployee.dob = Me.dob
                newEmployee.gender = Me.gender
                newEmployee.phone = Me.phone

                Return newEmployee
            ElseIf theType Is GetType(WorkersComp.MA.Employer) Then
                Dim newEmployer As New WorkersComp.MA.Employer
                newEmployer.name = Me.firstName
                ' The organisation types that follow hold a single name field. Because fml is
                ' assigned second, the name ends up as the composed full name, not just the first
                ' name.
                newEmployer.name = Me.fml
                newEmployer.address1 = Me.address1
                newEmployer.address2 = Me.address2
                newEmployer.city = Me.city
                newEmployer.state = Me.state
                newEmployer.stateFull = Me.stateFull
                newEmployer.zip = Me.zip
                newEmployer.phone = Me.phone
                Return newEmployer
            ElseIf theType Is GetType(WorkersComp.MA.Insurer) Then
                Dim newInsurer As New WorkersComp.MA.Insurer
                newInsurer.name = Me.firstName
                newInsurer.name = Me.fml
                newInsurer.address1 = Me.address1
                newInsurer.address2 = Me.address2
                newInsurer.city = Me.city
                newInsurer.state = Me.state
                newInsurer.stateFull = Me.stateFull
                newInsurer.zip = Me.zip
                newInsurer.phone = Me.phone
                Return newInsurer
            ElseIf theType Is GetType(WorkersComp.MA.ThirdParty) Then
                Dim newThirdParty As New WorkersComp.MA.ThirdParty
                newThirdParty.name = Me.firstName
                newThirdParty.name = Me.fml
                newThirdParty.address1 = Me.address1
                newThirdParty.address2 = Me.address2
                newThirdParty.city = Me.city
                newThirdParty.state = Me.state
                newThirdParty.stateFull = Me.stateFull
                newThirdParty.zip = Me.zip
                newThirdParty.phone = Me.phone
                Return newThirdParty
            ElseIf theType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
                Dim newThirdPartyInsurer As New WorkersComp.MA.ThirdPartyInsurer
                newThirdPartyInsurer.name = Me.firstName
                newThirdPartyInsurer.name = Me.fml
                newThirdPartyInsurer.address1 = Me.address1
                newThirdPartyInsurer.address2 = Me.address2
                newThirdPartyInsurer.city = Me.city
                newThirdPartyInsurer.state = Me.state
                newThirdPartyInsurer.stateFull = Me.stateFull
                newThirdPartyInsurer.zip = Me.zip
                newThirdPartyInsurer.phone = Me.phone
                Return newThirdPartyInsurer
            ElseIf theType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
                Dim newVR As New WorkersComp.MA.VocationalRehabilitation
                newVR.name = Me.firstName
                newVR.name = Me.fml
                newVR.address1 = Me.address1
                newVR.address2 = Me.address2
                newVR.city = Me.city
                newVR.state = Me.state
                newVR.stateFull = Me.stateFull
                newVR.zip = Me.zip
                newVR.phone = Me.phone
                Return newVR
            ElseIf theType Is GetType(ConsultationData) Then
                ' Only the composed name and ssn carry over into consultation data.
                Dim newConsultation As New ConsultationData
                newConsultation.name = Me.fml
                newConsultation.ssn = Me.ssn
                Return newConsultation
            ElseIf theType Is GetType(Corporate.MA.Party) Then
                ' The corporate party gets only the composed name and the address fields.
                Dim newCorpProp As New Corporate.MA.Party
                newCorpProp.fullName = Me.fml
                newCorpProp.address1 = Me.address1
                newCorpProp.address2 = Me.address2
                newCorpProp.city = Me.city
                newCorpProp.state = Me.state
                newCorpProp.stateFull = Me.stateFull
                newCorpProp.zip = Me.zip
                Return newCorpProp
            Else
                ' The message names both types so a caller can see which conversion is missing
                ' from the chain above.
                Throw New System.InvalidCastException("Object of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
            End If
        End Function
        ''' <summary>
        ''' Builds the INSERT for every stored column except id, which the database assigns. The
        ''' column list and value list must stay in the same order, 31 entries each.
        ''' </summary>
        Private Function MakeInsertQuery() As String
            ' Each string passes through QuoteStringSQL. pSelected is appended unquoted as the
            ' text "True" or "False". fml and lfm are read through their getters, so the composed
            ' names are what get saved.
            Return "INSERT INTO [PIPeople] (firstName, middleName, lastName, fml, lfm, Address1, Address2, City, State, StateFull, Zip, phone, fax, eMail, Gender, SSN, DOB, DOA, DOH, DOD, DOE, DDB, CReference, custom1, custom2, custom3, custom4, custom5, aReference, pType, pSelected) VALUES (" &
                QuoteStringSQL(firstName) & ", " &
                QuoteStringSQL(middleName) & ", " &
                QuoteStringSQL(lastName) & ", " &
                QuoteStringSQL(fml) & ", " &
                QuoteStringSQL(lfm) & ", " &
                QuoteStringSQL(address1) & ", " &
                QuoteStringSQL(address2) & ", " &
                QuoteStringSQL(city) & ", " &
                QuoteStringSQL(state) & ", " &
                QuoteStringSQL(stateFull) & ", " &
                QuoteStringSQL(zip) & ", " &
                QuoteStringSQL(phone) & ", " &
                QuoteStringSQL(fax) & ", " &
                QuoteStringSQL(email) & ", " &
                QuoteStringSQL(gender) & ", " &
                QuoteStringSQL(ssn) & ", " &
                QuoteStringSQL(dob) & ", " &
                QuoteStringSQL(doa) & ", " &
                QuoteStringSQL(doh) & ", " &
                QuoteStringSQL(dod) & ", " &
                QuoteStringSQL(doe) & ", " &
                QuoteStringSQL(ddb) & ", " &
                QuoteStringSQL(cReference) & ", " &
                QuoteStringSQL(custom1) & ", " &
                QuoteStringSQL(custom2) & ", " &
                QuoteStringSQL(custom3) & ", " &
                QuoteStringSQL(custom4) & ", " &
                QuoteStringSQL(custom5) & ", " &
                QuoteStringSQL(aReference) & ", " &
                QuoteStringSQL(pType) & ", " &
                pSelected.ToString() & ")"
        End Function
        ''' <summary>
        ''' Builds an UPDATE that rewrites every stored column for the row with this id. It names
        ''' the same columns as the insert, so a new column has to be added to both queries and to
        ''' LoadData.
        ''' </summary>
        Private Function MakeUpdateQuery() As String
            Return "UPDATE [PIPeople] SET FirstName=" & QuoteStringSQL(firstName) &
                ", MiddleName=" & QuoteStringSQL(middleName) &
                ", LastName=" & QuoteStringSQL(lastName) &
                ", fml=" & QuoteStringSQL(fml) &
                ", lfm=" & QuoteStringSQL(lfm) &
                ", Address1=" & QuoteStringSQL(address1) &
                ", Address2=" & QuoteStringSQL(address2) &
                ", City=" & QuoteStringSQL(city) &
                ", State=" & QuoteStringSQL(state) &
                ", StateFull=" & QuoteStringSQL(stateFull) &
                ", Zip=" & QuoteStringSQL(zip) &
                ", Phone=" & QuoteStringSQL(phone) &
                ", Fax=" & QuoteStringSQL(fax) &
                ", eMail=" & QuoteStringSQL(email) &
                ", Gender=" & QuoteStringSQL(gender) &
                ", SSN=" & QuoteStringSQL(ssn) &
                ", DOB=" & QuoteStringSQL(dob) &
                ", DOA=" & QuoteStringSQL(doa) &
                ", DOH=" & QuoteStringSQL(doh) &
                ", dod=" & QuoteStringSQL(dod) &
                ", DOE=" & QuoteStringSQL(doe) &
                ", ddb=" & QuoteStringSQL(ddb) &
                ", CReference=" & QuoteStringSQL(cReference) &
                ", custom1=" & QuoteStringSQL(custom1) &
                ", custom2=" & QuoteStringSQL(custom2) &
                ", custom3=" & QuoteStringSQL(custom3) &
                ", custom4=" & QuoteStringSQL(custom4) &
                ", custom5=" & QuoteStringSQL(custom5) &
                ", aReference=" & QuoteStringSQL(aReference) &
                ", pType=" & QuoteStringSQL(pType) &
                ", pSelected=" & pSelected.ToString() &
                " WHERE id=" & Me.id
        End Function
        ''' <summary>
        ''' Turns the reader's current row into a new Person, so the caller must already have called
        ''' Read. NULL columns leave the matching property at its default, empty string or False.
        ''' </summary>
        Private Shared Function LoadData(ByRef theData As Common.DbDataReader) As Person
            Dim newEntry As New Person
            With newEntry
                ' Each column is read by name, so a renamed database column makes this lookup
                ' throw instead of quietly skipping the field.
                If Not IsDBNull(theData.Item("id")) Then .id = CType(theData.Item("id"), Long)
                If Not IsDBNull(theData.Item("FirstName")) Then .firstName = CType(theData.Item("FirstName"), String)
                If Not IsDBNull(theData.Item("MiddleName")) Then .middleName = CType(theData.Item("MiddleName"), String)
                If Not IsDBNull(theData.Item("LastName")) Then .lastName = CType(theData.Item("LastName"), String)
                ' The name parts are loaded before fml and lfm. The stored composed names
                ' therefore remain only until the getters rebuild them from non-empty parts.
                If Not IsDBNull(theData.Item("fml")) Then .fml = CType(theData.Item("fml"), String)
                If Not IsDBNull(theData.Item("lfm")) Then .lfm = CType(theData.Item("lfm"), String)
                If Not IsDBNull(theData.Item("Address1")) Then .address1 = CType(theData.Item("Address1"), String)
                If Not IsDBNull(theData.Item("Address2")) Then .address2 = CType(theData.Item("Address2"), String)
                If Not IsDBNull(theData.Item("City")) Then .city = CType(theData.Item("City"), String)
                If Not IsDBNull(theData.Item("State")) Then .state = CType(theData.Item("State"), String)
                If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CType(theData.Item("StateFull"), String)
                If Not IsDBNull(theData.Item("Zip")) Then .zip = CType(theData.Item("Zip"), String)
                If Not IsDBNull(theData.Item("Phone")) Then .phone = CType(theData.Item("Phone"), String)
                If Not IsDBNull(theData.Item("Fax")) Then .fax = CType(theData.Item("Fax"), String)
                If Not IsDBNull(theData.Item("eMail")) Then .email = CType(theData.Item("eMail"), String)
                If Not IsDBNull(theData.Item("Gender")) Then .gender = CType(theData.Item("Gender"), String)
                If Not IsDBNull(theData.Item("SSN")) Then .ssn = CType(theData.Item("SSN"), String)
                If Not IsDBNull(theData.Item("DOB")) Then .dob = CType(theData.Item("DOB"), String)
                If Not IsDBNull(theData.Item("DOA")) Then .doa = CType(theData.Item("DOA"), String)
                If Not IsDBNull(theData.Item("DOH")) Then .doh = CType(theData.Item("DOH"), String)
                If Not IsDBNull(theData.Item("DOD")) Then .dod = CType(theData.Item("DOD"), String)
                If Not IsDBNull(theData.Item("DOE")) Then .doe = CType(theData.Item("DOE"), String)
                If Not IsDBNull(theData.Item("DDB")) Then .ddb = CType(theData.Item("DDB"), String)
                If Not IsDBNull(theData.Item("cReference")) Then .cReference = CType(theData.Item("cReference"), String)
                If Not IsDBNull(theData.Item("custom1")) Then .custom1 = CType(theData.Item("custom1"), String)
                If Not IsDBNull(theData.Item("custom2")) Then .custom2 = CType(theData.Item("custom2"), String)
                If Not IsDBNull(theData.Item("custom3")) Then .custom3 = CType(theData.Item("custom3"), String)
                If Not IsDBNull(theData.Item("custom4")) Then .custom4 = CType(theData.Item("custom4"), String)
                If Not IsDBNull(theData.Item("custom5")) Then .custom5 = CType(theData.Item("custom5"), String)
                If Not IsDBNull(theData.Item("aReference")) Then .aReference = CType(theData.Item("aReference"), String)
                If Not IsDBNull(theData.Item("pType")) Then .pType = CType(theData.Item("pType"), String)
                If Not IsDBNull(theData.Item("pSelected")) Then .pSelected = CType(theData.Item("pSelected"), Boolean)
            End With
            ' Every setter above may have set the dirty flag, so it is cleared last to mark a
            ' freshly loaded object as unchanged.
            newEntry.hasChanged = False
            Return newEntry
        End Function
        ''' <summary>
        ''' Returns every person whose CReference equals the given case id, as Person objects in an
        ''' ArrayList. An empty list means no match, or that the connection did not open.
        ''' </summary>
        Public Shared Function GetPeople(theCaseID As Long) As ArrayList
            Dim thePeople As New ArrayList
            ' A case id of 0 returns the empty list without touching the database.
            If theCaseID = 0 Then Return thePeople
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                ' CReference is a text column, so the numeric id is converted to a string and
                ' quoted. A stored reference with leading zeros or spaces would not match.
                Using cmd As Common.DbCommand = NewCommand("SELECT * FROM [PIPeople] WHERE CReference=" & QuoteStringSQL(CStr(theCaseID)))
                    Try
                        Using theData As Common.DbDataReader = cmd.ExecuteReader
                            ' The HasRows test skips the loop for an empty result. Read alone
                            ' would also end at once.
                            If theData.HasRows Then
                                Do While theData.Read
                                    Dim newEntry As Person = LoadData(theData)
                                    thePeople.Add(newEntry)
                                Loop
                            End If
                            theData.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            dbDisconnect()
            Return thePeople
        End Function
        ''' <summary>
        ''' Loads every row of the table, with no filter or ordering, through the same LoadData path
        ''' as the filtered overload.
        ''' </summary>
        Public Shared Function GetPeople() As ArrayList
            Dim thePeople As New ArrayList
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                Using cmd As Common.DbCommand = NewCommand("SELECT * FROM [PIPeople]")
                    Try
                        Using theData As Common.DbDataReader = cmd.ExecuteReader
                            If theData.HasRows Then
                                Do While theData.Read
                                    Dim newEntry As Person = LoadData(theData)
                                    thePeople.Add(newEntry)
                                Loop
                            End If
                            theData.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            dbDisconnect()
            Return thePeople
        End Function
        ''' <summary>
        ''' Looks up one person by id and returns a new blank Person with id 0 when the id is not
        ''' numeric, no row matches, or the connection does not open. Callers can test for id 0
        ''' instead of Nothing.
        ''' </summary>
        Public Shared Function GetPerson(theID As String) As Person
            Dim thePlaintiff As New Person
            ' IsNumeric guards the id before it is concatenated into the WHERE clause. Text such
            ' as "12a" returns the blank Person without a query.
            If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return thePlaintiff
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                Using cmd As Common.DbCommand = NewCommand("SELECT * FROM [PIPeople] WHERE id=" & theID)
                    Try
                        Using theData As Common.DbDataReader = cmd.ExecuteReader
                            If theData.HasRows Then
                                ' Only the first matching row is read. With id as the key, at most
                                ' one is expected.
                                theData.Read()
                                thePlaintiff = LoadData(theData)
                            End If
                            theData.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting single party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            dbDisconnect()
            Return thePlaintiff
        End Function
    End Class
End Namespace
