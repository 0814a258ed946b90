' Holds one person's name, birth date, SSN, address, phone, employment figures and the contact
' details of an attorney, and turns them into display strings and rows of the EmployeeInfo table.
' Every setter except hasChanged goes through NotifyPropertyChanged, which raises PropertyChanged
' and sets hasChanged, so bound views refresh and the object is marked dirty. The database members
' (Delete, Save, SaveAsNew, GetPerson, GetAllPeople) each open the shared connection with
' dbConnect, run SQL text through NewCommand and close with dbDisconnect. Save and SaveAsNew write
' an INSERT or UPDATE built from every stored field. Reads go back through LoadData, and ConvertTo
' copies the shared fields into other party types.
Imports TeldaRia.WorkersComp.MA
Imports System.Data.SQLite
Imports System.Data.Common
Imports System.Transactions
Imports TeldaRia.TL2Database
Imports System.Text
Imports System.ComponentModel


Namespace WorkersComp.MA
''' <summary>
''' Delete, Save and SaveAsNew fulfil ICommonDB and ConvertTo fulfils ICommonParty, so callers
''' holding only those interfaces can persist or convert an Employee without knowing its type.
''' </summary>
Public Class Employee
    Implements ICommonDB
    Implements INotifyPropertyChanged
    Implements ICommonParty

    ''' <summary>
    ''' Set to True by NotifyPropertyChanged on any notifying change; nothing in this class clears
    ''' it, so callers reset it through the hasChanged property.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Row key in EmployeeInfo; stays 0 on a fresh object until Save or SaveAsNew reads back the id
    ''' of the inserted row.
    ''' </summary>
    Private m_id As Long
    Private m_case_id As Integer
    ''' <summary>
    ''' Backing store that the nameFML getter overwrites with the freshly composed name on each
    ''' read, so a value placed here by the setter or LoadData lasts only until the next read.
    ''' </summary>
    Private m_nameFML As String = String.Empty
    ''' <summary>
    ''' Same role as m_nameFML, for the last-name-first form that the nameLFM getter composes.
    ''' </summary>
    Private m_nameLFM As String = String.Empty
    Private m_firstName As String = String.Empty
    Private m_middleName As String = String.Empty
    Private m_lastName As String = String.Empty
    ''' <summary>
    ''' Kept as free text; age parses it with IsDate and CDate under the current culture, so a
    ''' format the culture cannot read gives an empty age.
    ''' </summary>
    Private m_dob As String = String.Empty
    Private m_ssn As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_title As String = String.Empty
    ''' <summary>
    ''' Coded as text: GenderString reads "0" as Female, "1" as Male and anything else as N/A.
    ''' </summary>
    Private m_gender As String = String.Empty
    Private m_maritalStatus As String = String.Empty
    Private m_aww As String = String.Empty
    Private m_awwActual As String = String.Empty
    Private m_awwEstimated As String = String.Empty
    Private m_dependentsNo As String = String.Empty
    Private m_education As String = String.Empty
    Private m_hireDate As String = String.Empty
    ''' <summary>
    ''' The a-prefixed fields hold the attorney's details, which the SQL writes to and reads from
    ''' the EEA-prefixed columns.
    ''' </summary>
    Private m_aFullName As String = String.Empty
    Private m_aBBONum As String = String.Empty
    Private m_aFirm As String = String.Empty
    Private m_aAddress1 As String = String.Empty
    Private m_aAddress2 As String = String.Empty
    Private m_aCity As String = String.Empty
    Private m_aState As String = String.Empty
    Private m_aStateFull As String = String.Empty
    Private m_aZip As String = String.Empty
    Private m_aPhone As String = String.Empty
    Private m_aFax As String = String.Empty
    Private m_aEmail As String = String.Empty

    Public Property hasChanged As Boolean
        Get
            ' No change event for this flag, since NotifyPropertyChanged itself writes it.
            Return m_hasChanged
        End Get
        Set(value As Boolean)
            ' Stores without calling NotifyPropertyChanged; routing it through there would set
            ' hasChanged again from inside its own setter and recurse without end.
            m_hasChanged = value
        End Set
    End Property
    Public Property id As Long
        Get
            Return m_id
        End Get
        Set(value As Long)
            m_id = value
            ' Save and SaveAsNew assign the new row id through this setter, so saving also raises
            ' PropertyChanged for id and leaves hasChanged True.
            NotifyPropertyChanged("id")
        End Set
    End Property
    Public Property case_id As Integer
        Get
            Return m_case_id
        End Get
        Set(value As Integer)
            m_case_id = value
            NotifyPropertyChanged("case_id")
        End Set
    End Property
    Public Property nameFML As String
        Get
            ' Builds first, middle and last in that order, adding a single space only between
            ' parts that are present: "Ann", "B", "Cole" gives "Ann B Cole"; with no middle name
            ' it gives "Ann Cole"; with only a last name, "Cole".
            Dim theString As String = String.Empty
            ' Replaces a Nothing name part with String.Empty through its setter, which raises
            ' PropertyChanged and sets hasChanged, so merely reading nameFML can mark the object
            ' as changed.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                theString = String.Empty
            Else
                theString = String.Empty
                If firstName.Length > 0 Then
                    theString = firstName
                End If
                If middleName.Length > 0 Then
                    If theString.Length > 0 Then
                        theString += " " + middleName
                    Else
                        theString = middleName
                    End If
                End If
                If lastName.Length > 0 Then
                    If theString.Length > 0 Then
                        theString += " " + lastName
                    Else
                        theString = lastName
                    End If
                End If
            End If
            ' Writes the composed value into the backing field whenever they differ, so the getter
            ' always returns the composed name, whatever the setter stored.
            If Not (theString = m_nameFML) Then
                m_nameFML = theString
            End If
            Return m_nameFML
        End Get
        Set(value As String)
            ' Stored value only lasts until the next read; the setter's lasting effects are the
            ' change event and the hasChanged flag.
            m_nameFML = value
            NotifyPropertyChanged("nameFML")
        End Set
    End Property
    Public Property nameLFM As String
        Get
            ' Puts the last name first, then ", " and the first name, then a space and the middle
            ' name: "Ann", "B", "Cole" gives "Cole, Ann B"; with no last name it gives "Ann B",
            ' with no first name "Cole B".
            Dim theString As String = String.Empty
            ' Calls Length directly on all three parts, so they must be non-Nothing here; unlike
            ' nameFML, this getter does not replace Nothing with empty text.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                theString = String.Empty
            Else
                If lastName.Length > 0 Then
                    If theString.Length > 0 Then
                        theString += " " + lastName
                    Else
                        theString = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If theString.Length > 0 Then
                        theString += ", " + firstName
                    Else
                        theString = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If theString.Length > 0 Then
                        theString += " " + middleName
                    Else
                        theString = middleName
                    End If
                End If
            End If
            ' As in nameFML, the backing field follows the composed value, so the result never
            ' depends on what was last set.
            If Not (theString = m_nameLFM) Then
                m_nameLFM = theString
            End If
            Return m_nameLFM
        End Get
        Set(value As String)
            m_nameLFM = value
            NotifyPropertyChanged("nameLFM")
        End Set
    End Property
    Public Property firstName As String
        Get
            Return m_firstName
        End Get
        Set(value As String)
            ' Also announces nameLFM and nameFML, since both are composed from this value and
            ' views bound to them would otherwise show the old name.
            m_firstName = value
            NotifyPropertyChanged("firstName")
            NotifyPropertyChanged("nameLFM")
            NotifyPropertyChanged("nameFML")
        End Set
    End Property
    Public Property middleName As String
        Get
            Return m_middleName
        End Get
        Set(value As String)
            m_middleName = value
            NotifyPropertyChanged("middleName")
            NotifyPropertyChanged("nameLFM")
            NotifyPropertyChanged("nameFML")
        End Set
    End Property
    Public Property lastName As String
        Get
            Return m_lastName
        End Get
        Set(value As String)
            m_lastName = value
            NotifyPropertyChanged("lastName")
            NotifyPropertyChanged("nameLFM")
            NotifyPropertyChanged("nameFML")
        End Set
    End Property
    Public Property dob As String
        Get
            Return m_dob
        End Get
        Set(value As String)
            m_dob = value
            NotifyPropertyChanged("dob")
        End Set
    End Property
    Public Property ssn As String
        Get
            Return m_ssn
        End Get
        Set(value As String)
            m_ssn = value
            NotifyPropertyChanged("ssn")
        End Set
    End Property
    Public Property address1 As String
        Get
            Return m_address1
        End Get
        Set(value As String)
            m_address1 = value
            NotifyPropertyChanged("address1")
            ' Announces AddressString because it is composed from this field; StreetAddress,
            ' AddressBlock and CityStateZip also read it but get no change notice.
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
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
    Public Property stateFull As String
        Get
            Return m_stateFull
        End Get
        Set(value As String)
            m_stateFull = value
            ' Not used by any of the address formatters, so only its own name is announced.
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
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
    Public Property phone As String
        Get
            Return m_phone
        End Get
        Set(value As String)
            m_phone = value
            NotifyPropertyChanged("phone")
        End Set
    End Property
    Public Property title As String
        Get
            Return m_title
        End Get
        Set(value As String)
            m_title = value
            NotifyPropertyChanged("title")
        End Set
    End Property
    Public Property gender As String
        Get
            Return m_gender
        End Get
        Set(value As String)
            m_gender = value
            NotifyPropertyChanged("gender")
        End Set
    End Property
    Public ReadOnly Property GenderString As String
        Get
            Dim returnString As String
            ' Compares the text codes exactly, so " 1" or "M" fall to N/A, as does an empty
            ' gender.
            Select Case m_gender
                Case "0"
                    returnString = "Female"
                Case "1"
                    returnString = "Male"
                Case Else
                    returnString = "N/A"
            End Select
            Return returnString
        End Get
    End Property
    Public Property maritalStatus As String
        Get
            Return m_maritalStatus
        End Get
        Set(value As String)
            m_maritalStatus = value
            NotifyPropertyChanged("maritalStatus")
        End Set
    End Property
    Public Property aww As String
        Get
            Return m_aww
        End Get
        Set(value As String)
            m_aww = value
            NotifyPropertyChanged("aww")
        End Set
    End Property
    Public Property awwActual As String
        Get
            Return m_awwActual
        End Get
        Set(value As String)
            m_awwActual = value
            NotifyPropertyChanged("awwActual")
        End Set
    End Property
    Public Property awwEstimated As String
        Get
            Return m_awwEstimated
        End Get
        Set(value As String)
            m_awwEstimated = value
            NotifyPropertyChanged("awwEstimated")
        End Set
    End Property
    Public Property dependentsNo As String
        Get
            Return m_dependentsNo
        End Get
        Set(value As String)
            m_dependentsNo = value
            NotifyPropertyChanged("dependentsNo")
        End Set
    End Property
    Public Property education As String
        Get
            Return m_education
        End Get
        Set(value As String)
            m_education = value
            NotifyPropertyChanged("education")
        End Set
    End Property
    Public Property hireDate As String
        Get
            Return m_hireDate
        End Get
        Set(value As String)
            m_hireDate = value
            NotifyPropertyChanged("hireDate")
        End Set
    End Property
    ''' <summary>
    ''' Whole years are the birthdays passed, so the age goes up on the birthday itself. Returns
    ''' empty text when dob does not parse as a date under the current culture.
    ''' </summary>
    Public ReadOnly Property age As String
        Get
            Dim returnString As String
            ' IsDate guards CDate, which would throw on text that does not parse.
            If IsDate(dob) Then
                returnString = CStr(WholeYears(CDate(dob), Date.Today))
            Else
                returnString = String.Empty
            End If
            Return returnString
        End Get
    End Property
    Public ReadOnly Property AddressString As String
        Get
            ' Joins the parts on one line, with ", " between street, second line, city and state
            ' and a single space before the zip: "1 Main St", "", "Springfield", "MA", "01001"
            ' gives "1 Main St, Springfield, MA 01001".
            Dim theString As New StringBuilder
            ' Each separator is added only when something is already in the builder, so missing
            ' leading parts leave no stray comma: city "Springfield" and zip "01001" alone give
            ' "Springfield 01001".
            If Not String.IsNullOrEmpty(address1) Then theString.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If theString.Length > 0 Then theString.Append(" ")
                theString.Append(zip)
            End If
            Return theString.ToString
        End Get
    End Property
    Public ReadOnly Property StreetAddress As String
        Get
            Dim theString As New StringBuilder
            ' Appends both lines without a null check and reads address2.Length, so address2 must
            ' not be Nothing; the String.Empty defaults keep that true on a fresh object.
            theString.Append(address1)
            ' The comma goes in only when both lines are present: "1 Main St" and "Apt 2" give "1
            ' Main St, Apt 2", while either one alone comes back unchanged.
            If theString.Length > 0 AndAlso address2.Length > 0 Then
                theString.Append(", ")
            End If
            theString.Append(address2)
            Return theString.ToString
        End Get
    End Property
    Public ReadOnly Property AddressBlock As String
        Get
            ' Lays the address out as lines separated by vbVerticalTab, with city, state and zip
            ' sharing the last line: "1 Main St", "Apt 2", "Springfield", "MA", "01001" gives "1
            ' Main St", "Apt 2" and "Springfield, MA 01001" as three lines.
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then theString.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' State follows the city on the same line after ", "; without a city it starts a
                ' new line, so state "MA" and zip "01001" under street "1 Main St" give "1 Main
                ' St" then "MA 01001".
                If Not String.IsNullOrEmpty(city) Then
                    theString.Append(", ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' Zip joins the city/state line with a space when either is present, and otherwise
                ' begins its own line or, if it is the only part, the whole result.
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
                    theString.Append(" ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(zip)
            End If
            Return theString.ToString
        End Get
    End Property
    Public ReadOnly Property CityStateZip As String
        Get
            ' Produces only the last address line: "Springfield", "MA", "01001" gives
            ' "Springfield, MA 01001"; with no city it gives "MA 01001", and with only a zip just
            ' "01001".
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(city) Then
                theString.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If theString.Length > 0 Then
                    theString.Append(" ")
                End If
                theString.Append(zip)
            End If
            Return theString.ToString
        End Get
    End Property
    Public Property aFullName As String
        Get
            Return m_aFullName
        End Get
        Set(value As String)
            m_aFullName = value
            ' Attorney setters announce only their own names, so views bound to the Attorney
            ' address formatters get no change notice from them.
            NotifyPropertyChanged("aFullName")
        End Set
    End Property
    Public Property aBBONum As String
        Get
            Return m_aBBONum
        End Get
        Set(value As String)
            m_aBBONum = value
            NotifyPropertyChanged("aBBONum")
        End Set
    End Property
    Public Property aFirm As String
        Get
            Return m_aFirm
        End Get
        Set(value As String)
            m_aFirm = value
            NotifyPropertyChanged("aFirm")
        End Set
    End Property
    Public Property aAddress1 As String
        Get
            Return m_aAddress1
        End Get
        Set(value As String)
            m_aAddress1 = value
            NotifyPropertyChanged("aAddress1")
        End Set
    End Property
    Public Property aAddress2 As String
        Get
            Return m_aAddress2
        End Get
        Set(value As String)
            m_aAddress2 = value
            NotifyPropertyChanged("aAddress2")
        End Set
    End Property
    Public Property aCity As String
        Get
            Return m_aCity
        End Get
        Set(value As String)
            m_aCity = value
            NotifyPropertyChanged("aCity")
        End Set
    End Property
    Public Property aState As String
        Get
            Return m_aState
        End Get
        Set(value As String)
            m_aState = value
            NotifyPropertyChanged("aState")
        End Set
    End Property
    Public Property aStateFull As String
        Get
            Return m_aStateFull
        End Get
        Set(value As String)
            m_aStateFull = value
            NotifyPropertyChanged("aStateFull")
        End Set
    End Property
    Public Property aZip As String
        Get
            Return m_aZip
        End Get
        Set(value As String)
            m_aZip = value
            NotifyPropertyChanged("aZip")
        End Set
    End Property
    Public Property aPhone As String
        Get
            Return m_aPhone
        End Get
        Set(value As String)
            m_aPhone = value
            NotifyPropertyChanged("aPhone")
        End Set
    End Property
    Public Property aFax As String
        Get
            Return m_aFax
        End Get
        Set(value As String)
            m_aFax = value
            NotifyPropertyChanged("aFax")
        End Set
    End Property
    Public Property aEmail As String
        Get
            Return m_aEmail
        End Get
        Set(value As String)
            m_aEmail = value
            NotifyPropertyChanged("aEmail")
        End Set
    End Property
    Public ReadOnly Property AttorneyAddressString As String
        Get
            ' Same one-line layout as AddressString, built from the attorney fields.
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then theString.Append(aAddress1)
            If Not String.IsNullOrEmpty(aAddress2) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(aAddress2)
            End If
            If Not String.IsNullOrEmpty(aCity) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If theString.Length > 0 Then theString.Append(", ")
                theString.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If theString.Length > 0 Then theString.Append(" ")
                theString.Append(aZip)
            End If
            Return theString.ToString
        End Get
    End Property
    Public ReadOnly Property AttorneyStreetAddress As String
        Get
            Dim theString As New StringBuilder
            ' Like StreetAddress, calls aAddress2.Length directly, so aAddress2 must not be
            ' Nothing.
            theString.Append(aAddress1)
            If theString.Length > 0 AndAlso aAddress2.Length > 0 Then
                theString.Append(", ")
            End If
            theString.Append(aAddress2)
            Return theString.ToString
        End Get
    End Property
    Public ReadOnly Property AttorneyAddressBlock As String
        Get
            ' Builds the address lines the same way as AddressBlock, then adds the optional BBO #,
            ' Phone: and Email: lines after it, each separated by vbVerticalTab.
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then theString.Append(aAddress1)
            If Not String.IsNullOrEmpty(aAddress2) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(aAddress2)
            End If
            If Not String.IsNullOrEmpty(aCity) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If Not String.IsNullOrEmpty(aCity) Then
                    theString.Append(", ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If Not String.IsNullOrEmpty(aCity) Or Not String.IsNullOrEmpty(aState) Then
                    theString.Append(" ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(aZip)
            End If
            ' Each labelled line is added only when its value is non-empty, and it gets a leading
            ' separator only when text already precedes it, so an empty address block begins
            ' straight with the label.
            If Not String.IsNullOrEmpty(aBBONum) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append("BBO # ")
                theString.Append(aBBONum)
            End If
            If Not String.IsNullOrEmpty(aPhone) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append("Phone: ")
                theString.Append(aPhone)
            End If
            If Not String.IsNullOrEmpty(aEmail) Then
                If theString.Length > 0 Then theString.Append(vbVerticalTab)
                theString.Append("Email: ")
                theString.Append(aEmail)
            End If
            Return theString.ToString
        End Get
    End Property
    Public ReadOnly Property AttorneyCityStateZip As String
        Get
            ' Same rules as CityStateZip, built from aCity, aState and aZip.
            Dim theString As New StringBuilder
            If Not String.IsNullOrEmpty(aCity) Then
                theString.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If theString.Length > 0 Then
                    theString.Append(" ")
                End If
                theString.Append(aZip)
            End If
            Return theString.ToString
        End Get
    End Property
    Public Function ShallowCopy() As Employee
        ' MemberwiseClone copies every field, including the compiler-made field that holds the
        ' PropertyChanged delegates, so the copy starts out notifying the same handlers and with
        ' the same hasChanged value.
        Return DirectCast(Me.MemberwiseClone, Employee)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Requires the exact same runtime type, so an instance of a derived class never equals an
        ' Employee.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        ' Compares hash codes first as a quick reject; GetHashCode leaves out case_id and the
        ' attorney fields, so those are settled only by the property loop below.
        Dim i As Integer = GetHashCode()
        If Not (i.Equals(obj.GetHashCode())) Then Return False
        Dim myType As Type = Me.GetType()
        Dim otherType As Type = obj.GetType()
        ' DeclaredOnly limits the loop to public instance properties declared on Employee, which
        ' includes hasChanged and the read-only formatters, so two objects that differ only in
        ' hasChanged compare unequal.
        Dim pis As Reflection.PropertyInfo() = myType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.DeclaredOnly)
        Dim areMyPropertiesEqual As Boolean = False
        For Each pi As Reflection.PropertyInfo In pis
            Dim otherPi As Reflection.PropertyInfo = otherType.GetProperty(pi.Name)
            Dim myValue As Object = pi.GetValue(Me, Nothing)
            Dim otherValue As Object = otherPi.GetValue(obj, Nothing)
            If myValue IsNot Nothing And otherValue IsNot Nothing Then
                ' Object.Equals on the boxed values gives ordinal, case-sensitive text comparison
                ' for strings and value comparison for id and case_id.
                areMyPropertiesEqual = myValue.Equals(otherValue)
            ElseIf myValue Is Nothing And otherValue Is Nothing Then
                areMyPropertiesEqual = True
            Else
                areMyPropertiesEqual = False
            End If
            ' Stops at the first mismatch, so the flag returned is False as soon as any property
            ' differs and True only if every property matched.
            If Not areMyPropertiesEqual Then Exit For
        Next
        Return areMyPropertiesEqual
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' XORs the hash codes of id and the personal fields; each of these strings must be
        ' non-Nothing, because GetHashCode is called on it directly. nameFML is read before its
        ' three parts and replaces any Nothing part with empty text first.
        Return id.GetHashCode Xor
               nameFML.GetHashCode Xor
               firstName.GetHashCode Xor
               middleName.GetHashCode Xor
               lastName.GetHashCode Xor
               nameLFM.GetHashCode Xor
               dob.GetHashCode Xor
               ssn.GetHashCode Xor
               address1.GetHashCode Xor
               address2.GetHashCode Xor
               city.GetHashCode Xor
               state.GetHashCode Xor
               stateFull.GetHashCode Xor
               zip.GetHashCode Xor
               phone.GetHashCode Xor
               title.GetHashCode Xor
               gender.GetHashCode Xor
               maritalStatus.GetHashCode Xor
               aww.GetHashCode Xor
               awwActual.GetHashCode Xor
               awwEstimated.GetHashCode Xor
               dependentsNo.GetHashCode Xor
               education.GetHashCode Xor
               hireDate.GetHashCode
    End Function
    Public Overrides Function ToString() As String
        ' Uses the composed first-middle-last name, so list displays show "Ann B Cole" and an
        ' empty string when no name parts are set.
        Return nameFML
    End Function
    Public Sub Delete() Implements ICommonDB.Delete
        ' since NewCommand starts a db connection, include this call at the
        ' start of any function that executes commands
        dbConnect()
        ' Deletion runs inside a TransactionScope; if ExecuteNonQuery throws, Complete is never
        ' reached and the scope ends uncommitted.
        Using ts As New TransactionScope
            ' The row is chosen only by id; on a never-saved object (id 0) the statement matches
            ' only a row whose id is 0.
            Using theCommand As DbCommand = NewCommand("DELETE FROM [EmployeeInfo] WHERE id=" & id)
                Try
                    theCommand.ExecuteNonQuery()
                Catch ex As System.Exception
                    My.Application.Log.WriteException(ex)
                    ' The logged exception is rethrown as a DataException whose message carries
                    ' the full command text, with the original kept as the inner exception.
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' commit the transaction
            ts.Complete()
        End Using
        ' since NewCommand starts a db connection,
        ' it is necessary to call this function at the end
        dbDisconnect()
    End Sub
    Public Sub Save() Implements ICommonDB.Save
        ' since NewCommand starts a db connection, include this call at the
        ' start of any function that executes commands
        dbConnect()
        ' When the connection did not open, Save writes nothing and raises no error; it still
        ' calls dbDisconnect.
        If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                Dim ItemExists As Boolean
                ' first check to see if item exists in database
                Using theCommand As DbCommand = NewCommand("SELECT id FROM [EmployeeInfo] WHERE id=" & id)
                    Try
                        Using theData As DbDataReader = theCommand.ExecuteReader
                            ' HasRows is all that is needed; the reader is closed before the next
                            ' command runs on the same connection.
                            ItemExists = theData.HasRows
                            theData.Close()
                        End Using
                    Catch ex As System.Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using
                If ItemExists Then
                    ' An existing row is overwritten with every stored field, built into one
                    ' statement by MakeUpdateQuery.
                    Using theCommand As DbCommand = NewCommand(MakeUpdateQuery)
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch ex As System.Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' MakeInsertQuery leaves out id, so the database assigns it; the new key is
                    ' read back by the next command.
                    Using theCommand As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch ex As System.Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' The id query runs straight after the insert and inside the same transaction
                    ' scope, so the object takes the id of the row it just wrote.
                    Using theCommand As DbCommand = NewCommand(GetLastRowIDQueryText())
                        Try
                            ' Assigned through the id property, so PropertyChanged fires for id
                            ' and hasChanged becomes True even though the data was just saved.
                            id = CLng(theCommand.ExecuteScalar)
                        Catch ex As System.Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' commit the transaction
                ts.Complete()
            End Using
        End If
        ' since NewCommand starts a db connection,
        ' it is necessary to call this function at the end
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' Always inserts a fresh row and moves this object to the new id, leaving any row under the
    ''' old id untouched; used to duplicate a record.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        ' since NewCommand starts a db connection, include this call at the
        ' start of any function that executes commands
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                Using theCommand As DbCommand = NewCommand(MakeInsertQuery)
                    Try
                        theCommand.ExecuteNonQuery()
                    Catch ex As System.Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                Using theCommand As DbCommand = NewCommand(GetLastRowIDQueryText())
                    Try
                        id = CLng(theCommand.ExecuteScalar)
                    Catch ex As System.Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using
                ' commit the transaction
                ts.Complete()
            End Using
        End If
        ' since NewCommand starts a db connection,
        ' it is necessary to call this function at the end
        dbDisconnect()
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' Raises the event before setting hasChanged, so a handler that reads hasChanged during
        ' the event may still see the old flag.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        ' Goes through the hasChanged property, whose setter does not notify, so this ends the
        ' chain without recursion.
        hasChanged = True
    End Sub
    Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
        Dim returnItem As Object
        ' Matches the requested type exactly with Is, so a subclass of a listed type falls through
        ' to the InvalidCastException at the end.
        If theType Is GetType(Employee) Then
            ' Returns this same instance, not a copy, so changes to the result also change this
            ' Employee.
            returnItem = Me
        ElseIf theType Is GetType(Criminal.MA.Person) Then
            ' Maps phone to homePhone; the title, employment figures and attorney fields have no
            ' counterpart and are dropped.
            returnItem = New Criminal.MA.Person With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .nameFML = nameFML,
                .nameLFM = nameLFM,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender,
                .homePhone = phone
            }
        ElseIf theType Is GetType(Divorce.Common.Child) Then
            ' No phone is carried over for this target; the composed first-middle-last name
            ' becomes fullName.
            returnItem = New Divorce.Common.Child With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .fullName = nameFML,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender
            }
        ElseIf theType Is GetType(Divorce.Common.Party) Then
            returnItem = New Divorce.Common.Party With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .fullName = nameFML,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender,
                .phone = phone
            }
        ElseIf theType Is GetType(GenLit.MA.Person) Then
            returnItem = New GenLit.MA.Person With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .fml = nameFML,
                .lfm = nameLFM,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender,
                .phone = phone
            }
        ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
            returnItem = New PersonalInjury.MA.Person With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .fml = nameFML,
                .lfm = nameLFM,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender,
                .phone = phone
            }
        ElseIf theType Is GetType(Probate.Common.Person) Then
            ' Copies name, address, birth date, gender and phone but not ssn.
            returnItem = New Probate.Common.Person With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .fml = nameFML,
                .lfm = nameLFM,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .dob = dob,
                .gender = gender,
                .phone = phone
            }
        ElseIf theType Is GetType(RealEstate.Common.Person) Then
            returnItem = New RealEstate.Common.Person With {
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .fml = nameFML,
                .lfm = nameLFM,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender,
                .phone = phone
            }
        ElseIf theType Is GetType(TLCommon.CommonParty) Then
            ' The only target that keeps case_id; it also tags the copy with role "Employee" and
            ' keeps a reference back to this object in SourceObject.
            returnItem = New TLCommon.CommonParty With {
                .case_id = case_id,
                .role = "Employee",
                .firstName = firstName,
                .middleName = middleName,
                .lastName = lastName,
                .nameFML = nameFML,
                .nameLFM = nameLFM,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip,
                .ssn = ssn,
                .dob = dob,
                .gender = gender,
                .home_phone = phone,
                .SourceObject = Me
            }
        ElseIf theType Is GetType(WorkersComp.MA.Employer) Then
            ' Organisation-style targets get one name field, which ends up holding the composed
            ' first-middle-last name, plus the address and phone; the four similar branches below
            ' follow the same mapping.
            Dim theObject As New WorkersComp.MA.Employer
            theObject.name = firstName
            theObject.name = nameFML
            theObject.address1 = address1
            theObject.address2 = address2
            theObject.city = city
            theObject.state = state
            theObject.stateFull = stateFull
            theObject.zip = zip
            theObject.phone = phone
            returnItem = theObject
        ElseIf theType Is GetType(WorkersComp.MA.Insurer) Then
            Dim theObject As New WorkersComp.MA.Insurer
            theObject.name = firstName
            theObject.name = nameFML
            theObject.address1 = address1
            theObject.address2 = address2
            theObject.city = city
            theObject.state = state
            theObject.stateFull = stateFull
            theObject.zip = zip
            theObject.phone = phone
            returnItem = theObject
        ElseIf theType Is GetType(WorkersComp.MA.ThirdParty) Then
            Dim theObject As New WorkersComp.MA.ThirdParty
            theObject.name = firstName
            theObject.name = nameFML
            theObject.address1 = address1
            theObject.address2 = address2
            theObject.city = city
            theObject.state = state
            theObject.stateFull = stateFull
            theObject.zip = zip
            theObject.phone = phone
            returnItem = theObject
        ElseIf theType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
            Dim theObject As New WorkersComp.MA.ThirdPartyInsurer
            theObject.name = firstName
            theObject.name = nameFML
            theObject.address1 = address1
            theObject.address2 = address2
            theObject.city = city
            theObject.state = state
            theObject.stateFull = stateFull
            theObject.zip = zip
            theObject.phone = phone
            returnItem = theObject
        ElseIf theType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
            Dim theObject As New WorkersComp.MA.VocationalRehabilitation
            theObject.name = firstName
            theObject.name = nameFML
            theObject.address1 = address1
            theObject.address2 = address2
            theObject.city = city
            theObject.state = state
            theObject.stateFull = stateFull
            theObject.zip = zip
            theObject.phone = phone
            returnItem = theObject
        ElseIf theType Is GetType(TeldaRia.ConsultationData) Then
            ' Carries only the composed name and the ssn.
            returnItem = New TeldaRia.ConsultationData With {
                .name = nameFML,
                .ssn = ssn
            }
        ElseIf theType Is GetType(Corporate.MA.Party) Then
            ' Takes the composed name and address but no phone or ssn.
            returnItem = New Corporate.MA.Party With {
                .fullName = nameFML,
                .address1 = address1,
                .address2 = address2,
                .city = city,
                .state = state,
                .stateFull = stateFull,
                .zip = zip
            }
        Else
            ' Any other type ends here with a message naming both the source and the requested
            ' type.
            Throw New InvalidCastException("Object of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
        End If
        Return returnItem
    End Function
    Private Function MakeInsertQuery() As String
        ' The column list and the VALUES list are matched by position, so a new field has to be
        ' added at the same place in both or values land in the wrong columns.
        Return "INSERT INTO [EmployeeInfo] (" &
            "case_id, " &
            "firstName, " &
            "middleName, " &
            "lastName, " &
            "nameFML, " &
            "nameLFM, " &
            "DOB, " &
            "SSN, " &
            "Address1, " &
            "Address2, " &
            "City, " &
            "State, " &
            "StateFull, " &
            "Zip, " &
            "Phone, " &
            "Title, " &
            "Gender, " &
            "MaritalStatus, " &
            "AWW, " &
            "AWWActual, " &
            "AWWEstimated, " &
            "DependentsNo, " &
            "Education, " &
            "HireDate, " &
            "EEAFullName, " &
            "EEABBONum, " &
            "EEAFirm, " &
            "EEAAddress1, " &
            "EEAAddress2, " &
            "EEACity, " &
            "EEAState, " &
            "EEAStateFull, " &
            "EEAZip, " &
            "EEAPhone, " &
            "EEAFax, " &
            "EEAemail" &
            ") VALUES (" &
            case_id & ", " &
            QuoteStringSQL(firstName) & ", " &
            QuoteStringSQL(middleName) & ", " &
            QuoteStringSQL(lastName) & ", " &
            QuoteStringSQL(nameFML) & ", " &
            QuoteStringSQL(nameLFM) & ", " &
            QuoteStringSQL(dob) & ", " &
            QuoteStringSQL(ssn) & ", " &
            QuoteStringSQL(address1) & ", " &
            QuoteStringSQL(address2) & ", " &
            QuoteStringSQL(city) & ", " &
            QuoteStringSQL(state) & ", " &
            QuoteStringSQL(stateFull) & ", " &
            QuoteStringSQL(zip) & ", " &
            QuoteStringSQL(phone) & ", " &
            QuoteStringSQL(title) & ", " &
            QuoteStringSQL(gender) & ", " &
            QuoteStringSQL(maritalStatus) & ", " &
            QuoteStringSQL(aww) & ", " &
            QuoteStringSQL(awwActual) & ", " &
            QuoteStringSQL(awwEstimated) & ", " &
            QuoteStringSQL(dependentsNo) & ", " &
            QuoteStringSQL(education) & ", " &
            QuoteStringSQL(hireDate) & ", " &
            QuoteStringSQL(aFullName) & ", " &
            QuoteStringSQL(aBBONum) & ", " &
            QuoteStringSQL(aFirm) & ", " &
            QuoteStringSQL(aAddress1) & ", " &
            QuoteStringSQL(aAddress2) & ", " &
            QuoteStringSQL(aCity) & ", " &
            QuoteStringSQL(aState) & ", " &
            QuoteStringSQL(aStateFull) & ", " &
            QuoteStringSQL(aZip) & ", " &
            QuoteStringSQL(aPhone) & ", " &
            QuoteStringSQL(aFax) & ", " &
            QuoteStringSQL(aEmail) &
            ")"
    End Function
    Private Function MakeUpdateQuery() As String
        ' Sets every stored column except id, which only picks the row in the WHERE clause; the
        ' EEA columns hold the attorney fields, as in MakeInsertQuery.
        Return "UPDATE [EmployeeInfo] SET " &
               "case_id=" & case_id & ", " &
               "FirstName=" & QuoteStringSQL(firstName) & ", " &
               "MiddleName=" & QuoteStringSQL(middleName) & ", " &
               "LastName=" & QuoteStringSQL(lastName) & ", " &
               "nameFML=" & QuoteStringSQL(nameFML) & ", " &
               "nameLFM=" & QuoteStringSQL(nameLFM) & ", " &
               "DOB=" & QuoteStringSQL(dob) & ", " &
               "SSN=" & QuoteStringSQL(ssn) & ", " &
               "Address1=" & QuoteStringSQL(address1) & ", " &
               "Address2=" & QuoteStringSQL(address2) & ", " &
               "City=" & QuoteStringSQL(city) & ", " &
               "State=" & QuoteStringSQL(state) & ", " &
               "StateFull=" & QuoteStringSQL(stateFull) & ", " &
               "Zip=" & QuoteStringSQL(zip) & ", " &
               "Phone=" & QuoteStringSQL(phone) & ", " &
               "Title=" & QuoteStringSQL(title) & ", " &
               "Gender=" & QuoteStringSQL(gender) & ", " &
               "MaritalStatus=" & QuoteStringSQL(maritalStatus) & ", " &
               "AWW=" & QuoteStringSQL(aww) & ", " &
               "AWWActual=" & QuoteStringSQL(awwActual) & ", " &
               "AWWEstimated=" & QuoteStringSQL(awwEstimated) & ", " &
               "DependentsNo=" & QuoteStringSQL(dependentsNo) & ", " &
               "Education=" & QuoteStringSQL(education) & ", " &
               "HireDate=" & QuoteStringSQL(hireDate) & ", " &
               "EEAFullName=" & QuoteStringSQL(aFullName) & ", " &
               "EEABBONum=" & QuoteStringSQL(aBBONum) & ", " &
               "EEAFirm=" & QuoteStringSQL(aFirm) & ", " &
               "EEAAddress1=" & QuoteStringSQL(aAddress1) & ", " &
               "EEAAddress2=" & QuoteStringSQL(aAddress2) & ", " &
               "EEACity=" & QuoteStringSQL(aCity) & ", " &
               "EEAState=" & QuoteStringSQL(aState) & ", " &
               "EEAStateFull=" & QuoteStringSQL(aStateFull) & ", " &
               "EEAZip=" & QuoteStringSQL(aZip) & ", " &
               "EEAPhone=" & QuoteStringSQL(aPhone) & ", " &
               "EEAFax=" & QuoteStringSQL(aFax) & ", " &
               "EEAemail=" & QuoteStringSQL(aEmail) &
               " WHERE id=" & id
    End Function
    ''' <summary>
    ''' The reader must already be on a row (Read called) and expose every column named here; each
    ''' DBNull column leaves the field at its String.Empty default.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Employee
        ' Fields are filled through the public setters, so the returned object already has
        ' hasChanged True; no handlers are attached yet, so the events go nowhere.
        Dim returnObject As New Employee
        With returnObject
            If Not IsDBNull(theData.Item("id")) Then .id = CLng(theData.Item("id"))
            ' case_id is taken only when the stored value is numeric; anything else leaves it at 0
            ' instead of letting CInt throw.
            If Not IsDBNull(theData.Item("case_id")) AndAlso IsNumeric(theData.Item("case_id")) Then .case_id = CInt(theData.Item("case_id"))
            If Not IsDBNull(theData.Item("FirstName")) Then .firstName = CStr(theData.Item("FirstName"))
            If Not IsDBNull(theData.Item("MiddleName")) Then .middleName = CStr(theData.Item("MiddleName"))
            If Not IsDBNull(theData.Item("LastName")) Then .lastName = CStr(theData.Item("LastName"))
            ' The stored names are assigned, but the getters recompose them from the name parts on
            ' the next read.
            If Not IsDBNull(theData.Item("NameFML")) Then .nameFML = CStr(theData.Item("NameFML"))
            If Not IsDBNull(theData.Item("NameLFM")) Then .nameLFM = CStr(theData.Item("NameLFM"))
            If Not IsDBNull(theData.Item("DOB")) Then .dob = CStr(theData.Item("DOB"))
            If Not IsDBNull(theData.Item("SSN")) Then .ssn = CStr(theData.Item("SSN"))
            If Not IsDBNull(theData.Item("Address1")) Then .address1 = CStr(theData.Item("Address1"))
            If Not IsDBNull(theData.Item("Address2")) Then .address2 = CStr(theData.Item("Address2"))
            If Not IsDBNull(theData.Item("City")) Then .city = CStr(theData.Item("City"))
            If Not IsDBNull(theData.Item("State")) Then .state = CStr(theData.Item("State"))
            If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CStr(theData.Item("StateFull"))
            If Not IsDBNull(theData.Item("Zip")) Then .zip = CStr(theData.Item("Zip"))
            If Not IsDBNull(theData.Item("Phone")) Then .phone = CStr(theData.Item("Phone"))
            If Not IsDBNull(theData.Item("Title")) Then .title = CStr(theData.Item("Title"))
            If Not IsDBNull(theData.Item("Gender")) Then .gender = CStr(theData.Item("Gender"))
            If Not IsDBNull(theData.Item("MaritalStatus")) Then .maritalStatus = CStr(theData.Item("MaritalStatus"))
            If Not IsDBNull(theData.Item("AWW")) Then .aww = CStr(theData.Item("AWW"))
            If Not IsDBNull(theData.Item("AWWActual")) Then .awwActual = CStr(theData.Item("AWWActual"))
            If Not IsDBNull(theData.Item("AWWEstimated")) Then .awwEstimated = CStr(theData.Item("AWWEstimated"))
            If Not IsDBNull(theData.Item("DependentsNo")) Then .dependentsNo = CStr(theData.Item("DependentsNo"))
            If Not IsDBNull(theData.Item("Education")) Then .education = CStr(theData.Item("Education"))
            If Not IsDBNull(theData.Item("HireDate")) Then .hireDate = CStr(theData.Item("HireDate"))
            If Not IsDBNull(theData.Item("EEAFullName")) Then .aFullName = CStr(theData.Item("EEAFullName"))
            If Not IsDBNull(theData.Item("EEABBONum")) Then .aBBONum = CStr(theData.Item("EEABBONum"))
            If Not IsDBNull(theData.Item("EEAFirm")) Then .aFirm = CStr(theData.Item("EEAFirm"))
            If Not IsDBNull(theData.Item("EEAAddress1")) Then .aAddress1 = CStr(theData.Item("EEAAddress1"))
            If Not IsDBNull(theData.Item("EEAAddress2")) Then .aAddress2 = CStr(theData.Item("EEAAddress2"))
            If Not IsDBNull(theData.Item("EEACity")) Then .aCity = CStr(theData.Item("EEACity"))
            If Not IsDBNull(theData.Item("EEAState")) Then .aState = CStr(theData.Item("EEAState"))
            If Not IsDBNull(theData.Item("EEAStateFull")) Then .aStateFull = CStr(theData.Item("EEAStateFull"))
            If Not IsDBNull(theData.Item("EEAZip")) Then .aZip = CStr(theData.Item("EEAZip"))
            If Not IsDBNull(theData.Item("EEAPhone")) Then .aPhone = CStr(theData.Item("EEAPhone"))
            If Not IsDBNull(theData.Item("EEAFax")) Then .aFax = CStr(theData.Item("EEAFax"))
            If Not IsDBNull(theData.Item("EEAemail")) Then .aEmail = CStr(theData.Item("EEAemail"))
        End With
        Return returnObject
    End Function

    Public Shared Function GetPerson(theID As String) As Employee
        Dim returnItem As New Employee
        ' Empty or non-numeric input returns a blank Employee with id 0 without touching the
        ' database: "12" looks up row 12, "abc" returns the blank object.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return returnItem
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            ' The already-checked id text is spliced directly into the WHERE clause.
            Using theCommand As DbCommand = NewCommand("SELECT * FROM [EmployeeInfo] WHERE id=" & theID)
                Try
                    Using theData As DbDataReader = theCommand.ExecuteReader
                        ' Only the first matching row is loaded; with no match the blank Employee
                        ' from above is returned rather than Nothing.
                        If theData.HasRows Then
                            theData.Read()
                            returnItem = LoadData(theData)
                        End If
                        theData.Close()
                    End Using
                Catch ex As System.Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting Employee: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return returnItem
    End Function
    Public Shared Function GetAllPeople() As ArrayList
        ' Returns an untyped ArrayList holding only Employee objects, one per row in reader order;
        ' it is empty when the table has no rows or the connection did not open.
        Dim returnItem As New ArrayList
        Dim thePerson As Employee
        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            Using theCommand As DbCommand = NewCommand("SELECT * FROM [EmployeeInfo]")
                Try
                    Using theData As DbDataReader = theCommand.ExecuteReader
                        If theData.HasRows Then
                            ' Each row goes through LoadData, so every returned item starts with
                            ' hasChanged True.
                            Do While theData.Read()
                                thePerson = LoadData(theData)
                                returnItem.Add(thePerson)
                            Loop
                        End If
                        theData.Close()
                    End Using
                Catch ex As System.Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return returnItem
    End Function
End Class
End Namespace
