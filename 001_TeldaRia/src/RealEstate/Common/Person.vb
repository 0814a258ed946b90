' Represents a person in a real estate case as a bindable record that tracks its own edits and
' stores itself in the rePeople table. Each setter compares the old and new value, sets hasChanged
' when they differ, and then raises PropertyChanged for that property name. Read-only properties
' build display names, address lines, birth-date parts and attorney details from the stored
' fields, and fml and lfm are rebuilt from the name parts whenever they are read. The shared
' loaders read rows through LoadData, which clears hasChanged last. Save, SaveAsNew and Delete run
' their SQL inside a TransactionScope between dbConnect and dbDisconnect, and ConvertTo copies the
' fields into party objects from other practice areas.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection
Imports System.Text
Imports System.Transactions
Namespace RealEstate.Common
''' <summary>
''' An object to represent a person involved in a real estate transaction.
''' </summary>
''' <remarks></remarks>
Public Class Person
    Implements INotifyPropertyChanged, ICommonDB, ICommonParty

#Region "Properties"
    ''' <summary>
    ''' Becomes True in any setter whose new value differs from the old one. In the code shown it is
    ''' cleared only by LoadData or by a caller writing hasChanged directly.
    ''' </summary>
    Private m_hasChanged As Boolean
    Private m_id As Long
    ''' <summary>
    ''' Cached full names. Their getters replace them whenever any name part is non-empty, so a
    ''' stored value survives only for a record with no first, middle or last name.
    ''' </summary>
    Private m_fml As String = String.Empty
    Private m_lfm As String = String.Empty
    Private m_firstName As String = String.Empty
    Private m_middleName As String = String.Empty
    Private m_lastName As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_county As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_fax As String = String.Empty
    Private m_email As String = String.Empty
    ''' <summary>
    ''' The birth date is kept as text. dob_day, dob_month, dob_year and age parse it on every read
    ''' and return an empty string when it does not parse as a date.
    ''' </summary>
    Private m_dob As String = String.Empty
    Private m_taxID As String = String.Empty
    Private m_reType As String = String.Empty
    Private m_cReference As String = String.Empty
    Private m_aReference As String = String.Empty
    Private m_reSelected As Boolean
    ''' <summary>
    ''' A text code that GenderString maps to a word: "0" for female and "1" for male.
    ''' </summary>
    Private m_gender As String = String.Empty
    Private m_ssn As String = String.Empty

    ''' <summary>
    ''' This is a plain flag. Writing it raises no PropertyChanged, so bound views are not told when
    ''' it is reset.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(ByVal value As Boolean)
            m_hasChanged = value
        End Set
    End Property

    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal value As Long)
            ' The comparison runs before the assignment, so the flag records only a real
            ' difference. Every setter below follows this same pattern.
            If m_id <> value Then
                hasChanged = True
            End If
            m_id = value
            ' The event is raised even when the value did not change, so listeners can receive
            ' notices for no-op writes.
            NotifyPropertyChanged("id")
        End Set
    End Property

    Public Property fml() As String
        ' NOTE: The fml property is a bit tricky it is built automatically from the first, middle, and last names and changes to it will be ignored (at SQL level).
        ' See comment in lfm getter for more information.
        Get
            Dim tmpString As String = String.Empty
            ' These writes go through the setters, so reading fml can raise PropertyChanged for a
            ' name part. VB treats Nothing and "" as equal when comparing strings, so hasChanged
            ' is left as it was.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            ' When all three name parts are empty, the stored full name is kept. This is the case
            ' for a record that has only a full name.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_fml.Length > 0 Then tmpString = m_fml Else tmpString = String.Empty
            Else
                tmpString = String.Empty
                ' Empty parts are skipped so no double spaces appear. For example, first "Ann",
                ' middle "" and last "Cole" give "Ann Cole", and middle "Beth" alone gives "Beth".
                If firstName.Length > 0 Then
                    tmpString = firstName
                End If
                If middleName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & middleName
                    Else
                        tmpString = middleName
                    End If
                End If
                If lastName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & lastName
                    Else
                        tmpString = lastName
                    End If
                End If
            End If
            If tmpString <> m_fml Then
                ' Change in one of the three name parts fields has occurred. These changes are ignored for this field, but need to be recorded, but this
                ' write will not trigger the PropertyChanged event, which is actually desired - it will cascade down to our storage object otherwise.
                m_fml = tmpString
            End If
            Return m_fml
        End Get
        Set(ByVal value As String)
            ' The stored value is kept only until the next read of fml, and that read overwrites
            ' it whenever any name part is non-empty.
            If m_fml <> value Then
                hasChanged = True
            End If
            m_fml = value
            NotifyPropertyChanged("fml")
        End Set
    End Property

    Public Property lfm() As String
        ' NOTE: The lfm property is a bit tricky it is built automatically from the first, middle, and last names and changes to it will be ignored (at SQL level).
        Get
            ' Unlike fml, this getter does not turn Nothing name parts into empty strings. It
            ' calls Length on them directly, so it expects them to be strings, as the field
            ' initialisers make them.
            Dim tmpString As String = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_lfm.Length > 0 Then tmpString = m_lfm Else tmpString = String.Empty
            Else
                ' The order is last name, a comma, the first name, then the middle name. For
                ' example, "Ann", "Beth", "Cole" give "Cole, Ann Beth". With no first name they
                ' give "Cole Beth", and with no last name they give "Ann Beth".
                If lastName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & lastName
                    Else
                        tmpString = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & ", " & firstName
                    Else
                        tmpString = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & middleName
                    Else
                        tmpString = middleName
                    End If
                End If
            End If
            If tmpString <> m_lfm Then
                ' Change in one of the three name parts fields has occurred. These changes are ignored for this field, but need to be recorded, but this
                ' write will not trigger the PropertyChanged event, which is actually desired - it will cascade down to our storage object otherwise.
                m_lfm = tmpString
            End If
            Return m_lfm
        End Get
        Set(ByVal value As String)
            ' As with fml, a value set here is replaced on the next read unless all three name
            ' parts are empty.
            If m_lfm <> value Then
                hasChanged = True
            End If
            m_lfm = value
            NotifyPropertyChanged("lfm")
        End Set
    End Property

    Public Property firstName() As String
        Get
            Return m_firstName
        End Get
        Set(ByVal value As String)
            If m_firstName <> value Then
                hasChanged = True
            End If
            m_firstName = value
            NotifyPropertyChanged("firstName")
        End Set
    End Property

    Public Property middleName() As String
        Get
            Return m_middleName
        End Get
        Set(ByVal value As String)
            If m_middleName <> value Then
                hasChanged = True
            End If
            m_middleName = value
            NotifyPropertyChanged("middleName")
        End Set
    End Property

    Public Property lastName() As String
        Get
            Return m_lastName
        End Get
        Set(ByVal value As String)
            If m_lastName <> value Then
                hasChanged = True
            End If
            m_lastName = value
            NotifyPropertyChanged("lastName")
        End Set
    End Property

    Public Property address1() As String
        Get
            Return m_address1
        End Get
        Set(ByVal value As String)
            If m_address1 <> value Then
                hasChanged = True
            End If
            m_address1 = value
            NotifyPropertyChanged("address1")
        End Set
    End Property

    Public Property address2() As String
        Get
            Return m_address2
        End Get
        Set(ByVal value As String)
            If m_address2 <> value Then
                hasChanged = True
            End If
            m_address2 = value
            NotifyPropertyChanged("address2")
        End Set
    End Property

    Public Property city() As String
        Get
            Return m_city
        End Get
        Set(ByVal value As String)
            If m_city <> value Then
                hasChanged = True
            End If
            m_city = value
            NotifyPropertyChanged("city")
        End Set
    End Property

    Public Property state() As String
        Get
            Return m_state
        End Get
        Set(ByVal value As String)
            If m_state <> value Then
                hasChanged = True
            End If
            m_state = value
            NotifyPropertyChanged("state")
        End Set
    End Property

    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get
        Set(ByVal value As String)
            If m_stateFull <> value Then
                hasChanged = True
            End If
            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property

    Public Property zip() As String
        Get
            Return m_zip
        End Get
        Set(ByVal value As String)
            If m_zip <> value Then
                hasChanged = True
            End If
            m_zip = value
            NotifyPropertyChanged("zip")
        End Set
    End Property

    Public Property county() As String
        Get
            Return m_county
        End Get
        Set(ByVal value As String)
            If m_county <> value Then
                hasChanged = True
            End If
            m_county = value
            NotifyPropertyChanged("county")
        End Set
    End Property

    Public Property phone() As String
        Get
            Return m_phone
        End Get
        Set(ByVal value As String)
            If m_phone <> value Then
                hasChanged = True
            End If
            m_phone = value
            NotifyPropertyChanged("phone")
        End Set
    End Property

    Public Property fax() As String
        Get
            Return m_fax
        End Get
        Set(ByVal value As String)
            If m_fax <> value Then
                hasChanged = True
            End If
            m_fax = value
            NotifyPropertyChanged("fax")
        End Set
    End Property

    Public Property email() As String
        Get
            Return m_email
        End Get
        Set(ByVal value As String)
            If m_email <> value Then
                hasChanged = True
            End If
            m_email = value
            NotifyPropertyChanged("email")
        End Set
    End Property

    Public Property dob() As String
        Get
            Return m_dob
        End Get
        Set(ByVal value As String)
            If m_dob <> value Then
                hasChanged = True
            End If
            m_dob = value
            NotifyPropertyChanged("dob")
        End Set
    End Property

    ''' <summary>
    ''' CDate parses with the current culture's date rules. Assigning the Integer day to the String
    ''' result gives digits without padding, so day 5 becomes "5". Empty or non-date text gives "".
    ''' </summary>
    Public ReadOnly Property dob_day() As String
        Get
            If IsDate(dob) Then
                dob_day = CDate(dob).Day
            Else
                dob_day = String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same parsing as dob_day. For example, a date in March gives "3".
    ''' </summary>
    Public ReadOnly Property dob_month() As String
        Get
            If IsDate(dob) Then
                dob_month = CDate(dob).Month
            Else
                dob_month = String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same parsing as dob_day. It gives the full year, such as "1980".
    ''' </summary>
    Public ReadOnly Property dob_year() As String
        Get
            If IsDate(dob) Then
                dob_year = CDate(dob).Year
            Else
                dob_year = String.Empty
            End If
        End Get
    End Property

    Public Property taxID() As String
        Get
            Return m_taxID
        End Get
        Set(ByVal value As String)
            If m_taxID <> value Then
                hasChanged = True
            End If
            m_taxID = value
            NotifyPropertyChanged("taxID")
        End Set
    End Property

    Public Property reType() As String
        Get
            Return m_reType
        End Get
        Set(ByVal value As String)
            If m_reType <> value Then
                hasChanged = True
            End If
            m_reType = value
            NotifyPropertyChanged("reType")
        End Set
    End Property

    Public Property cReference() As String
        Get
            Return m_cReference
        End Get
        Set(ByVal value As String)
            If m_cReference <> value Then
                hasChanged = True
            End If
            m_cReference = value
            NotifyPropertyChanged("cReference")
        End Set
    End Property

    Public Property aReference() As String
        Get
            Return m_aReference
        End Get
        Set(ByVal value As String)
            If m_aReference <> value Then
                hasChanged = True
            End If
            m_aReference = value
            NotifyPropertyChanged("aReference")
        End Set
    End Property

    Public Property reSelected() As Boolean
        Get
            Return m_reSelected
        End Get
        Set(ByVal value As Boolean)
            If m_reSelected <> value Then
                hasChanged = True
            End If
            m_reSelected = value
            NotifyPropertyChanged("reSelected")
        End Set
    End Property

    Public Property gender() As String
        Get
            Return m_gender
        End Get
        Set(ByVal value As String)
            If m_gender <> value Then
                hasChanged = True
            End If
            m_gender = value
            NotifyPropertyChanged("gender")
        End Set
    End Property

    ''' <summary>
    ''' Any code other than "0" or "1", including an empty string, shows as "N/A".
    ''' </summary>
    Public ReadOnly Property GenderString() As String
        Get
            ' Convert gender integer code to string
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

    Public Property ssn() As String
        Get
            Return m_ssn
        End Get
        Set(ByVal value As String)
            If m_ssn <> value Then
                hasChanged = True
            End If
            m_ssn = value
            NotifyPropertyChanged("ssn")
        End Set
    End Property

    Public ReadOnly Property age() As String
        Get
            If IsDate(dob) Then
                ' Whole years since birth, one less when this year's birthday has not yet come.
                ' For example, born 15 June 1990 and today 1 June 2018 gives "27".
                Return WholeYears(CDate(dob), Date.Today).ToString
            Else
                ' An empty or unparsable dob gives an empty age rather than an exception.
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' This is the lfm layout with only the middle initial, for example "Cole, Ann B". The fallback
    ''' reads the m_fml field, not m_lfm, and does not rebuild it.
    ''' </summary>
    Public ReadOnly Property nameLFMI() As String
        Get
            Dim tmpString As String = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_fml.Length > 0 Then
                    tmpString = m_fml
                Else
                    tmpString = String.Empty
                End If
            Else
                If lastName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & lastName
                    Else
                        tmpString = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & ", " & firstName
                    Else
                        tmpString = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        ' The middle name is cut to its initial only when a last or first name is
                        ' already present.
                        tmpString = tmpString & " " & middleName.Substring(0, 1)
                    Else
                        ' When the middle name is the only part, it is returned in full rather
                        ' than as an initial.
                        tmpString = middleName
                    End If
                End If
            End If
            Return tmpString
        End Get
    End Property

    ''' <summary>
    ''' The layout is first name, middle initial, last name. For example, "Ann", "Beth", "Cole" give
    ''' "Ann B Cole". When all parts are empty, the stored m_fml is returned as it is.
    ''' </summary>
    Public ReadOnly Property nameFMIL() As String
        Get
            Dim tmpString As String = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_fml.Length > 0 Then
                    tmpString = m_fml
                Else
                    tmpString = String.Empty
                End If
            Else
                If firstName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & firstName
                    Else
                        tmpString = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & middleName.Substring(0, 1)
                    Else
                        ' Unlike nameLFMI, a middle name that stands alone is still cut to its
                        ' initial, so middle "Beth" alone gives "B".
                        tmpString = middleName.Substring(0, 1)
                    End If
                End If
                If lastName.Length > 0 Then
                    If tmpString.Length > 0 Then
                        tmpString = tmpString & " " & lastName
                    Else
                        tmpString = lastName
                    End If
                End If
            End If
            Return tmpString
        End Get
    End Property

    Public ReadOnly Property AddressString() As String
        ' Many times it's useful to have a comma-delimited address for entities. This property 
        ' provides this.
        ' This contrasts with the method for returning a block of address for postal communications.
        Get
            ' Empty parts are skipped, and a separator is added only when text already precedes
            ' it. For example, address1 A, city C, county K, state S and zip Z give "A, C, K
            ' County, S Z". Without a county this becomes "A, C, S Z".
            Dim theString As New StringBuilder
            If String.IsNullOrEmpty(address1) = False Then theString.Append(address1)
            If String.IsNullOrEmpty(address2) = False Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(address2)
            End If
            If String.IsNullOrEmpty(city) = False Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(city)
            End If
            If String.IsNullOrEmpty(county) = False Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(county)
                theString.Append(" County")
            End If
            If String.IsNullOrEmpty(state) = False Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(state)
            End If
            If String.IsNullOrEmpty(zip) = False Then
                ' The zip follows the state after a space rather than a comma, matching the usual
                ' postal form.
                If theString.Length > 0 Then theString.Append(" ")
                theString.Append(zip)
            End If
            Return theString.ToString
        End Get
    End Property

    Public ReadOnly Property StreetAddress() As String
        Get
            ' Both street lines are appended as they are, so address2 must not be Nothing because
            ' Length is read on it. A comma appears only when both lines are present: "A, B", or
            ' just "B" when address1 is empty.
            Dim theString As New StringBuilder
            theString.Append(address1)
            If theString.Length > 0 AndAlso address2.Length > 0 Then theString.Append(", ")
            theString.Append(address2)
            Return theString.ToString
        End Get
    End Property

    Public ReadOnly Property AddressBlock() As String
        ' Multi-line address blocks require a different structure than the even single-line returned
        ' by AddressString()
        Get
            ' Lines are separated by the vertical-tab character, not by a newline. For example, A,
            ' B, C, S and Z give "A", "B" and "C, S Z" on three lines joined by vertical tabs.
            Dim theString As New StringBuilder
            If String.IsNullOrEmpty(address1) = False Then theString.Append(address1)
            If String.IsNullOrEmpty(address2) = False Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(address2)
            End If
            If String.IsNullOrEmpty(city) = False Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(city)
            End If
            If String.IsNullOrEmpty(state) = False Then
                ' State follows the city after a comma. If there is no city, the state starts a
                ' new line, unless nothing has been written yet.
                If String.IsNullOrEmpty(city) = False Then theString.Append(", ") Else If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(state)
            End If
            If String.IsNullOrEmpty(zip) = False Then
                ' Zip follows the city or state after a space. It starts a new line only when both
                ' are empty and earlier text exists.
                If String.IsNullOrEmpty(city) = False Or String.IsNullOrEmpty(state) = False Then theString.Append(" ") Else If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(zip)
            End If
            Return theString.ToString
        End Get
    End Property

    Public ReadOnly Property CityStateZip() As String
        ' In some instances, there is a need for a three part address output - city, state and zip.
        ' Single-line and block "helpers" are also available and are called AddressString
        ' and AddressBlock, respectively.
        Get
            ' Uses the same joining rules as AddressString without the street and county, so city
            ' C, state S and zip Z give "C, S Z", and state and zip alone give "S Z".
            Dim theString As New StringBuilder
            If String.IsNullOrEmpty(city) = False Then theString.Append(city)
            If String.IsNullOrEmpty(state) = False Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(state)
            End If
            If String.IsNullOrEmpty(zip) = False Then
                If theString.Length > 0 Then theString.Append(" ")
                theString.Append(zip)
            End If
            Return theString.ToString
        End Get
    End Property

    ' Attorney-related properties
    Public ReadOnly Property AttorneyDisplayName() As String
        Get
            ' Each attorney display property calls Attorney.GetAttorney again with aReference, so
            ' reading all five performs five separate lookups.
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
#End Region

#Region "Instance methods"
    ''' <summary>
    ''' MemberwiseClone copies every field, including the backing delegate of PropertyChanged. The
    ''' copy therefore notifies the same subscribers as the original.
    ''' </summary>
    Public Function ShallowCopy() As Person
        Return DirectCast(Me.MemberwiseClone(), Person)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' The runtime types must match exactly, so a subclass instance never equals a Person.
        If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then
            Return False
        ElseIf Not Me.GetHashCode.Equals(obj.GetHashCode) Then
            Return False
        Else
            Dim thisType As Type = Me.GetType
            Dim otherType As Type = obj.GetType
            ' Only public instance properties declared on Person are compared. These include
            ' derived ones such as age, nameFMIL, hasChanged and the attorney display properties,
            ' so comparing two objects runs attorney lookups and also compares their dirty flags.
            Dim theProperties() As System.Reflection.PropertyInfo = thisType.GetProperties(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
            Dim isEqual As Boolean = False
            For Each thisProperty As System.Reflection.PropertyInfo In theProperties
                Dim otherProperty As System.Reflection.PropertyInfo = otherType.GetProperty(thisProperty.Name)
                Dim thisValue As Object = thisProperty.GetValue(Me, Nothing)
                Dim otherValue As Object = otherProperty.GetValue(obj, Nothing)
                ' Two Nothing values count as equal, and Nothing against a value counts as
                ' unequal. The loop stops at the first property that differs.
                If thisValue IsNot Nothing And otherValue IsNot Nothing Then
                    isEqual = thisValue.Equals(otherValue)
                ElseIf thisValue Is Nothing And otherValue Is Nothing Then
                    isEqual = True
                Else
                    isEqual = False
                End If
                If Not isEqual Then Exit For
            Next
            Return isEqual
        End If
    End Function

    ''' <summary>
    ''' The hash is built from id and the rebuilt fml. Changing the id or any name part changes the
    ''' hash, so an object must not be edited while it is a key in a hashed collection.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return id.GetHashCode Xor fml.GetHashCode
    End Function

    ''' <summary>
    ''' The formatted first-middle-last name is what lists and combo boxes show for this object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return fml
    End Function

    Public Sub Delete() Implements ICommonDB.Delete
        ' deletes an item from the database.
        ' An exception is thrown on error.
        dbConnect()
        Using tempScope As New TransactionScope
            ' The row is matched only by the id of this object.
            Using cmd As DbCommand = NewCommand("DELETE FROM [rePeople] WHERE id=" & id)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' The logged exception is rethrown as a DataException that carries the command
                    ' text and keeps the original error as its inner exception.
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' Complete is reached only when the delete succeeded. An exception leaves the scope
            ' uncompleted, so the ambient transaction rolls back.
            tempScope.Complete()
        End Using
        dbDisconnect()
    End Sub

    Public Sub Save() Implements ICommonDB.Save
        ' By default, will save a client record. If the client already exists in the database, will update.
        ' If not, will add.
        ' Also saves updated ID number to the object if add takes place.
        ' Exceptions are thrown when something goes wrong.
        dbConnect()
        ' If the connection did not open, the method does nothing and raises no error.
        If ConnectionState = ConnectionState.Open Then
            Using tempScope As New TransactionScope
                Dim recordExists As Boolean
                ' An object whose id matches no existing row is inserted instead of updated.
                Using checkCmd As DbCommand = NewCommand("SELECT id FROM [rePeople] WHERE id=" & id)
                    Try
                        Using checkReader As DbDataReader = checkCmd.ExecuteReader
                            ' Only whether a row exists matters. The reader is closed before the
                            ' next command runs on the same connection.
                            recordExists = checkReader.HasRows
                            checkReader.Close()
                        End Using
                    Catch checkEx As Exception
                        My.Application.Log.WriteException(checkEx)
                        Throw New DataException("Error checking for existing entry: " & checkEx.Message, checkEx)
                    End Try
                End Using
                If recordExists Then
                    ' update record.
                    Using updateCmd As DbCommand = NewCommand(MakeUpdateQuery)
                        Try
                            updateCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & updateCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' add record.
                    Using insertCmd As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            insertCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & insertCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' Get the ID of the newly added record
                    Using getIDCmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' This must run after the insert, inside the same scope and
                            ' connection, so it returns the row just added. The scalar is
                            ' converted to Long, and the id setter then marks the object changed
                            ' and raises PropertyChanged.
                            id = getIDCmd.ExecuteScalar
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' The transaction commits only after the check, the write and, for inserts, the id
                ' read have all succeeded.
                tempScope.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        ' Always saves a record as a new record.
        ' Also saves updated ID number to the object.
        ' Exceptions are thrown when something goes wrong.
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using tempScope As New TransactionScope
                ' This always inserts, even when id already names a stored row. That row is left
                ' untouched, and this object is switched to the new id.
                Using insertCmd As DbCommand = NewCommand(MakeInsertQuery)
                    Try
                        insertCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & insertCmd.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                ' Get the ID of the newly added record
                Using getIDCmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        ' The new id replaces the old one through the setter, so hasChanged
                        ' becomes True after the copy is saved.
                        id = getIDCmd.ExecuteScalar
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using
                tempScope.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub

#End Region

#Region "Property Changed Delegate"
    ' Property Change events - updated through calls to NotifyPropertyChanged.
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Me is passed as the sender. The property name must match the public property exactly for
    ''' data binding to refresh the right field.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

    ''' <summary>
    ''' Types are matched by exact Type identity, so a subclass of a listed type falls through to
    ''' the InvalidCastException at the end. Most branches build a new object, copying the fields
    ''' that the target has.
    ''' </summary>
    Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
        ' IMPORTANT: The main goal of this function is for code ease of read. It also allows for
        ' flexibility to make changes in one module and have those changes instantly appear in all
        ' areas where this conversion can take place. Also provides an easy to find area to troubleshoot
        ' when changes in one area are not easily carried over to all others. Additionally, the
        ' function provides for more ease in sending SPECIFIC information to a given location,
        ' rather than just handing over this entire object.

        If theType Is GetType(TeldaRia.RealEstate.Common.Person) Then
            ' convert to self
            Return Me
        ElseIf theType Is GetType(TeldaRia.Criminal.MA.Person) Then
            ' convert from real estate to criminal
            Return New TeldaRia.Criminal.MA.Person With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .nameFML = fml, .nameLFM = lfm, .address1 = address1, .address2 = address2, _
                                                     .city = city, .state = state, .stateFull = stateFull, .county = county, .zip = zip, .ssn = ssn, .dob = dob, .gender = gender, .homePhone = phone}
        ElseIf theType Is GetType(TeldaRia.Divorce.Common.Child) Then
            ' convert to child
            Return New TeldaRia.Divorce.Common.Child With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .fullName = fml, .address1 = address1, .address2 = address2, _
                .city = city, .state = state, .stateFull = stateFull, .zip = zip, .ssn = ssn, .dob = dob, .gender = gender}
        ElseIf theType Is GetType(TeldaRia.Divorce.Common.Party) Then
            ' convert to divorce party
            Return New TeldaRia.Divorce.Common.Party With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .fullName = fml, .address1 = address1, .address2 = address2, _
                .city = city, .state = state, .stateFull = stateFull, .county = county, .zip = zip, .ssn = ssn, .dob = dob, .gender = gender, .phone = phone, .email = email}
        ElseIf theType Is GetType(TeldaRia.GenLit.MA.Person) Then
            ' convert to gen lit party
            Return New TeldaRia.GenLit.MA.Person With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .fml = fml, .lfm = lfm, _
                                                     .address1 = address1, .address2 = address2, .city = city, .state = state, .stateFull = stateFull, .county = county, .zip = zip, _
                                                     .ssn = ssn, .dob = dob, .gender = gender, .phone = phone, .email = email}
        ElseIf theType Is GetType(TeldaRia.PersonalInjury.MA.Person) Then
            ' convert to personal injury party
            Return New TeldaRia.PersonalInjury.MA.Person With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .fml = fml, .lfm = lfm, _
                                                     .address1 = address1, .address2 = address2, .city = city, .state = state, .stateFull = stateFull, .zip = zip, _
                                                     .ssn = ssn, .dob = dob, .gender = gender, .phone = phone, .email = email}
        ElseIf theType Is GetType(TeldaRia.Probate.Common.Person) Then
            ' convert to probate/estate party
            Return New TeldaRia.Probate.Common.Person With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .fml = fml, .lfm = lfm, _
                                                     .address1 = address1, .address2 = address2, .city = city, .state = state, .stateFull = stateFull, .county = county, .zip = zip, .dob = dob, .gender = gender, .phone = phone}
        ElseIf theType Is GetType(TeldaRia.TLCommon.CommonParty) Then
            ' convert to cpParty
            Return New TeldaRia.TLCommon.CommonParty With {.case_id = CInt(cReference), .role = reType, .firstName = firstName, .middleName = middleName, .lastName = lastName,
                                                             .nameFML = fml, .nameLFM = lfm, .address1 = address1, .address2 = address2, .city = city, .state = state,
                                                             .stateFull = stateFull, .county = county, .zip = zip, .ssn = ssn, .dob = dob, .gender = gender, .home_phone = phone, .email = email,
                                                             .SourceObject = Me}
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employee) Then
            ' convert to workers comp party
            Return New TeldaRia.WorkersComp.MA.Employee With {.firstName = firstName, .middleName = middleName, .lastName = lastName, .nameFML = fml, .nameLFM = lfm, _
                                                     .address1 = address1, .address2 = address2, .city = city, .state = state, .stateFull = stateFull, .zip = zip, _
                                                     .ssn = ssn, .dob = dob, .gender = gender, .phone = phone}
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employer) Then
            ' Workers' comp parties of this kind take a single name plus address and phone.
            ' County, email, ssn and fax are not carried over.
            Dim theOut As New TeldaRia.WorkersComp.MA.Employer
            With theOut
                .name = firstName
                .name = fml
                .address1 = address1
                .address2 = address2
                .city = city
                .state = state
                .stateFull = stateFull
                .zip = zip
                .phone = phone
            End With
            Return theOut
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Insurer) Then
            Dim theOut As New TeldaRia.WorkersComp.MA.Insurer
            With theOut
                .name = firstName
                .name = fml
                .address1 = address1
                .address2 = address2
                .city = city
                .state = state
                .stateFull = stateFull
                .zip = zip
                .phone = phone
            End With
            Return theOut
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.ThirdParty) Then
            Dim theOut As New TeldaRia.WorkersComp.MA.ThirdParty
            With theOut
                .name = firstName
                .name = fml
                .address1 = address1
                .address2 = address2
                .city = city
                .state = state
                .stateFull = stateFull
                .zip = zip
                .phone = phone
            End With
            Return theOut
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.ThirdPartyInsurer) Then
            Dim theOut As New TeldaRia.WorkersComp.MA.ThirdPartyInsurer
            With theOut
                .name = firstName
                .name = fml
                .address1 = address1
                .address2 = address2
                .city = city
                .state = state
                .stateFull = stateFull
                .zip = zip
                .phone = phone
            End With
            Return theOut
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.VocationalRehabilitation) Then
            Dim theOut As New TeldaRia.WorkersComp.MA.VocationalRehabilitation
            With theOut
                .name = firstName
                .name = fml
                .address1 = address1
                .address2 = address2
                .city = city
                .state = state
                .stateFull = stateFull
                .zip = zip
                .phone = phone
            End With
            Return theOut
        ElseIf theType Is GetType(ConsultationData) Then
            ' Consultation data receives only the formatted name and the ssn.
            Return New ConsultationData With {.name = fml, .ssn = ssn}
        ElseIf theType Is GetType(TeldaRia.Corporate.MA.Party) Then
            ' Corporate parties receive the full name and address fields but no phone, email or
            ' identifiers.
            Return New TeldaRia.Corporate.MA.Party With {.fullName = fml, .address1 = address1, .address2 = address2, .city = city, .state = state, .stateFull = stateFull, .county = county, .zip = zip}
        Else
            ' Any type not listed above cannot be produced, and the caller gets an
            ' InvalidCastException naming both types.
            Throw New InvalidCastException("Object of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
        End If
    End Function
#Region "Shared Methods"

    ''' <summary>
    ''' Builds the SQL text by concatenation. String values go through QuoteStringSQL, and
    ''' reSelected is written as its unquoted ToString text. The id column is omitted and read back
    ''' after the insert, and the column list and value list must stay in the same order, 23 entries
    ''' each.
    ''' </summary>
    Private Function MakeInsertQuery() As String

        ' Adds a new person

        Return "INSERT INTO [rePeople] (firstName, middleName, lastName, fml, lfm, Address1, Address2, City, State, StateFull, County, Zip, phone, fax, email, DOB, TaxID, reType, cReference, aReference, reSelected, gender, ssn) " &
               "VALUES (" & QuoteStringSQL(firstName) & ", " & QuoteStringSQL(middleName) & ", " & QuoteStringSQL(lastName) & ", " & QuoteStringSQL(fml) & ", " &
               QuoteStringSQL(lfm) & ", " & QuoteStringSQL(address1) & ", " & QuoteStringSQL(address2) & ", " &
               QuoteStringSQL(city) & ", " & QuoteStringSQL(state) & ", " & QuoteStringSQL(stateFull) & ", " & QuoteStringSQL(county) & ", " &
               QuoteStringSQL(zip) & ", " & QuoteStringSQL(phone) & ", " & QuoteStringSQL(fax) & ", " &
               QuoteStringSQL(email) & ", " & QuoteStringSQL(dob) & ", " & QuoteStringSQL(taxID) & ", " &
               QuoteStringSQL(reType) & ", " & QuoteStringSQL(cReference) & ", " & QuoteStringSQL(aReference) & ", " &
               reSelected.ToString & ", " & QuoteStringSQL(gender) & ", " & QuoteStringSQL(ssn) & ")"

    End Function

    ''' <summary>
    ''' Every column is written on each save, and the row is chosen by id. A new column must be
    ''' added here, in MakeInsertQuery and in LoadData.
    ''' </summary>
    Private Function MakeUpdateQuery() As String

        ' updates the database for this person

        Return "UPDATE [rePeople] SET FirstName=" & QuoteStringSQL(firstName) & ", MiddleName=" & QuoteStringSQL(middleName) & ", LastName=" & QuoteStringSQL(lastName) &
               ", fml=" & QuoteStringSQL(fml) & ", lfm=" & QuoteStringSQL(lfm) & ", Address1=" & QuoteStringSQL(address1) & ", Address2=" & QuoteStringSQL(address2) &
               ", City=" & QuoteStringSQL(city) & ", State=" & QuoteStringSQL(state) & ", StateFull=" & QuoteStringSQL(stateFull) & ", Zip=" & QuoteStringSQL(zip) &
               ", County=" & QuoteStringSQL(county) & ", Phone=" & QuoteStringSQL(phone) & ", Fax=" & QuoteStringSQL(fax) & ", Email=" & QuoteStringSQL(email) &
               ", DOB=" & QuoteStringSQL(dob) & ", TaxID=" & QuoteStringSQL(taxID) & ", reType=" & QuoteStringSQL(reType) & ", cReference=" & QuoteStringSQL(cReference) &
               ", aReference=" & QuoteStringSQL(aReference) & ", reSelected=" & reSelected.ToString & ", gender=" & QuoteStringSQL(gender) & ", ssn=" &
               QuoteStringSQL(ssn) & " WHERE id=" & id

    End Function

    ''' <summary>
    ''' Reads the current row of an already positioned reader and does not advance it. Values go
    ''' through the setters with implicit conversion, so each assignment raises PropertyChanged and
    ''' sets hasChanged on the new object.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Person

        ' Loads a person object from the open dataReader object
        Dim outPerson As New Person
        With outPerson
            ' If a field is null in the database and we try reading it, BAD things
            ' happen. Hence, we must check each of these to ensure that we aren't
            ' trying to read from a table field that has no value set. This allows for
            ' additions to the database table structure down the line.
            If IsDBNull(theData("id")) = False Then .id = theData("id")
            If IsDBNull(theData("FirstName")) = False Then .firstName = theData("FirstName")
            If IsDBNull(theData("MiddleName")) = False Then .middleName = theData("MiddleName")
            If IsDBNull(theData("LastName")) = False Then .lastName = theData("LastName")
            ' The stored fml and lfm are read, but their getters rebuild them from the name parts.
            ' The saved text therefore shows only for rows without name parts.
            If IsDBNull(theData("fml")) = False Then .fml = theData("fml")
            If IsDBNull(theData("lfm")) = False Then .lfm = theData("lfm")
            If IsDBNull(theData("Address1")) = False Then .address1 = theData("Address1")
            If IsDBNull(theData("Address2")) = False Then .address2 = theData("Address2")
            If IsDBNull(theData("City")) = False Then .city = theData("City")
            If IsDBNull(theData("State")) = False Then .state = theData("State")
            If IsDBNull(theData("StateFull")) = False Then .stateFull = theData("StateFull")
            If IsDBNull(theData("Zip")) = False Then .zip = theData("Zip")
            If IsDBNull(theData("County")) = False Then .county = theData("County")
            If IsDBNull(theData("Phone")) = False Then .phone = theData("Phone")
            If IsDBNull(theData("fax")) = False Then .fax = theData("fax")
            If IsDBNull(theData("Email")) = False Then .email = theData("Email")
            If IsDBNull(theData("DOB")) = False Then .dob = theData("DOB")
            If IsDBNull(theData("TaxID")) = False Then .taxID = theData("TaxID")
            If IsDBNull(theData("reType")) = False Then .reType = theData("reType")
            If IsDBNull(theData("cReference")) = False Then .cReference = theData("cReference")
            If IsDBNull(theData("aReference")) = False Then .aReference = theData("aReference")
            If IsDBNull(theData("reSelected")) = False Then .reSelected = theData("reSelected")
            If IsDBNull(theData("gender")) = False Then .gender = theData("gender")
            If IsDBNull(theData("ssn")) = False Then .ssn = theData("ssn")

        End With
        ' This must come after all the setters above, so a freshly loaded object starts out
        ' unchanged.
        outPerson.hasChanged = False
        Return outPerson
    End Function

    ''' <summary>
    ''' Returns an arraylist of all of the people involved in a given case. These people will be RESTRICTED
    ''' to people involved in real estate transactions.
    ''' </summary>
    ''' <param name="theCaseID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPeople(ByVal theCaseID As Long) As ArrayList
        Dim outArray As New ArrayList
        ' For a Long, Nothing is 0, so a zero case id returns an empty list without querying.
        If theCaseID = Nothing Then Return outArray
        ' cReference is held as text, so the case id is quoted before comparison.
        Dim theQuery As String = "SELECT * FROM [rePeople] WHERE cReference=" & QuoteStringSQL(theCaseID)
        ' get the person from the database.
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand(theQuery)
                Try
                    Using reader As DbDataReader = cmd.ExecuteReader
                        If reader.HasRows Then
                            ' Each row becomes its own Person, so an empty result or an unopened
                            ' connection yields an empty list.
                            While reader.Read
                                ' make a person and add to the party list.
                                Dim tmpPerson As Person = LoadData(reader)
                                outArray.Add(tmpPerson)
                            End While
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' Reader failures are logged and rethrown as a DataException with the original
                    ' as the inner exception.
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return outArray
    End Function

    ''' <summary>
    ''' Returns an arraylist of all of the people stored for real estate transactions, across all cases.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPeople() As ArrayList
        Dim outArray As New ArrayList
        ' Reads every row in the table, whatever its case, so the result grows with the whole
        ' table.
        Dim theQuery As String = "SELECT * FROM [rePeople]"
        ' get the person from the database.
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand(theQuery)
                Try
                    Using reader As DbDataReader = cmd.ExecuteReader
                        If reader.HasRows Then
                            While reader.Read
                                ' make a person and add to the party list.
                                Dim tmpPerson As Person = LoadData(reader)
                                outArray.Add(tmpPerson)
                            End While
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' Errors are handled the same way as in the case-filtered overload.
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return outArray
    End Function

    ''' <summary>
    ''' Returns a blank Person with id 0 when the id is not numeric, is empty, or matches no row.
    ''' Callers tell not-found apart by checking id.
    ''' </summary>
    Public Shared Function GetPerson(ByVal theID As String) As Person
        ' Returns a person from our storage.
        Dim outPerson As New Person
        ' IsNumeric is False for Nothing, so OrElse returns before Length is read on a Nothing
        ' argument.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return outPerson ' nothing to do here...

        Dim theQuery As String = "SELECT * FROM [rePeople] WHERE id=" & theID
        ' get the person from the database.
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using cmd As DbCommand = NewCommand(theQuery)
                Try
                    Using reader As DbDataReader = cmd.ExecuteReader
                        If reader.HasRows Then
                            ' Only the first row is read, because the id is expected to identify
                            ' one record.
                            reader.Read()
                            outPerson = LoadData(reader)
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return outPerson
    End Function

#End Region
End Class
End Namespace
