' Holds one party record from the [PPeople] table and exposes each column as a property that
' tracks changes and raises PropertyChanged. The fml and lfm name strings are rebuilt from the
' name parts each time they are read. The formatted address, date-part and age values are worked
' out on demand from the stored strings. The shared GetPeople and GetPerson read rows through
' LoadData, which fills a new object through the setters and then clears hasChanged. Save,
' SaveAsNew and Delete each connect through TL2Database, run their SQL inside a TransactionScope
' and disconnect, and ConvertTo copies the name, address and contact fields into party objects of
' other modules.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection
Imports System.Text

Namespace Probate.Common
Public Class Person
    Implements ICommonDB
    Implements INotifyPropertyChanged
    Implements ICommonParty

    ''' <summary>
    ''' Dirty flag backing hasChanged; the setters only ever set it to True, and within this class
    ''' only LoadData puts it back to False.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Row key in [PPeople]; it stays 0 until a row is loaded or an insert reads back the generated
    ''' id.
    ''' </summary>
    Private m_id As Long
    ''' <summary>
    ''' Matched against the case ID in GetPeople(theCaseID) and passed as case_id when converting to
    ''' TLCommon.CommonParty.
    ''' </summary>
    Private m_cReference As Long
    ''' <summary>
    ''' Cache for the "First Middle Last" string; the fml getter overwrites it whenever any name
    ''' part is non-empty.
    ''' </summary>
    Private m_fml As String = String.Empty
    ''' <summary>
    ''' Cache for the "Last, First Middle" string, kept up to date by the lfm getter in the same way
    ''' as m_fml.
    ''' </summary>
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
    Private m_email As String = String.Empty
    ''' <summary>
    ''' The date-like values here and below are held as plain strings; they are only parsed, with
    ''' IsDate and CDate, where a derived value such as age or dob_day needs them.
    ''' </summary>
    Private m_dob As String = String.Empty
    Private m_dod As String = String.Empty
    Private m_dow As String = String.Empty
    Private m_doe As String = String.Empty
    Private m_relationship As String = String.Empty
    Private m_pType As String = String.Empty
    Private m_pPosition As String = String.Empty
    ''' <summary>
    ''' Key passed as text to Attorney.GetAttorney by the AttorneyDisplay properties.
    ''' </summary>
    Private m_aRef As Long
    Private m_alias1 As String = String.Empty
    Private m_alias2 As String = String.Empty
    ''' <summary>
    ''' Holds a code that GenderString maps: "0" and "1" have names, and any other value shows as
    ''' N/A.
    ''' </summary>
    Private m_gender As String = String.Empty
    Private m_dowe As String = String.Empty
    Private m_domAddress1 As String = String.Empty
    Private m_domAddress2 As String = String.Empty
    Private m_domCity As String = String.Empty
    Private m_domState As String = String.Empty
    Private m_domStateFull As String = String.Empty
    Private m_domCounty As String = String.Empty
    Private m_domZip As String = String.Empty

    ''' <summary>
    ''' A plain flag with no PropertyChanged notification, so bound controls are not told when it
    ''' changes.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(value As Boolean)
            m_hasChanged = value
        End Set
    End Property
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(value As Long)
            ' Every setter in this class follows this pattern: hasChanged is raised only when the
            ' new value differs, but the field is still assigned and PropertyChanged is still
            ' raised when it is equal. In VB string comparison Nothing equals an empty string, so
            ' swapping one for the other does not mark the object changed.
            If m_id <> value Then hasChanged = True
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property
    Public Property cReference() As Long
        Get
            Return m_cReference
        End Get
        Set(value As Long)
            If m_cReference <> value Then hasChanged = True
            m_cReference = value
            NotifyPropertyChanged("cReference")
        End Set
    End Property
    ''' <summary>
    ''' Recomputes the display name from firstName, middleName and lastName on every read, caches it
    ''' in m_fml and returns the cache. When all three parts are empty, it returns whatever was last
    ''' stored through the setter or LoadData.
    ''' </summary>
    Public Property fml() As String
        Get
            Dim buffer As String = String.Empty

            ' Nothing parts are replaced through the setters, which raises PropertyChanged.
            ' Because Nothing compares equal to an empty string, hasChanged is not set by this
            ' step.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            ' All parts empty means the name was given only as a whole string, so the stored m_fml
            ' is kept rather than cleared.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_fml.Length > 0 Then
                    buffer = m_fml
                Else
                    buffer = String.Empty
                End If
            Else
                buffer = String.Empty
                ' Non-empty parts are joined with single spaces, and empty parts are skipped. For
                ' example, first "First", middle "" and last "Last" give "First Last", and only a
                ' middle name gives "Middle".
                If firstName.Length > 0 Then buffer = firstName
                If middleName.Length > 0 Then
                    If buffer.Length > 0 Then
                        buffer &= " " & middleName
                    Else
                        buffer = middleName
                    End If
                End If
                If lastName.Length > 0 Then
                    If buffer.Length > 0 Then
                        buffer &= " " & lastName
                    Else
                        buffer = lastName
                    End If
                End If
            End If

            ' Writes the cache directly, bypassing the setter, so a recomputed name neither sets
            ' hasChanged nor raises PropertyChanged.
            If Not buffer = m_fml Then m_fml = buffer

            Return m_fml
        End Get
        Set(value As String)
            ' A value set here survives only while all name parts are empty; otherwise the next
            ' read replaces it with the joined parts.
            If m_fml <> value Then hasChanged = True
            m_fml = value
            NotifyPropertyChanged("fml")
        End Set
    End Property
    ''' <summary>
    ''' Builds "Last, First Middle" from the parts and caches it in m_lfm, keeping the stored value
    ''' when all parts are empty. Precondition: the parts are strings rather than Nothing, as the
    ''' field defaults and the fml getter keep them.
    ''' </summary>
    Public Property lfm() As String
        Get
            Dim buffer As String = String.Empty

            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_lfm.Length > 0 Then
                    buffer = m_lfm
                Else
                    buffer = String.Empty
                End If
            Else
                ' buffer is still empty at this point, so lastName is simply taken as the start.
                If lastName.Length > 0 Then
                    If buffer.Length > 0 Then
                        buffer &= " " & lastName
                    Else
                        buffer = lastName
                    End If
                End If
                ' The comma goes only between a preceding part and the first name. For example,
                ' last "Last", first "First" and middle "Middle" give "Last, First Middle", and
                ' last "Last" with only a middle name gives "Last Middle" with no comma.
                If firstName.Length > 0 Then
                    If buffer.Length > 0 Then
                        buffer &= ", " & firstName
                    Else
                        buffer = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If buffer.Length > 0 Then
                        buffer &= " " & middleName
                    Else
                        buffer = middleName
                    End If
                End If
            End If

            ' Same direct cache write as in fml: no hasChanged and no notification for a
            ' recomputed value.
            If Not buffer = m_lfm Then m_lfm = buffer

            Return m_lfm
        End Get
        Set(value As String)
            If m_lfm <> value Then hasChanged = True
            m_lfm = value
            NotifyPropertyChanged("lfm")
        End Set
    End Property
    Public Property firstName() As String
        Get
            Return m_firstName
        End Get
        Set(value As String)
            If m_firstName <> value Then hasChanged = True
            m_firstName = value

            NotifyPropertyChanged("firstName")
        End Set
    End Property
    Public Property middleName() As String
        Get
            Return m_middleName
        End Get
        Set(value As String)
            If m_middleName <> value Then hasChanged = True
            m_middleName = value
            NotifyPropertyChanged("middleName")
        End Set
    End Property
    ''' <summary>
    ''' First character of middleName, or an empty string when there is no middle name; no period is
    ''' added.
    ''' </summary>
    Public ReadOnly Property middleInitial() As String
        Get
            If middleName.Length > 0 Then
                Return middleName.Substring(0, 1)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public Property lastName() As String
        Get
            Return m_lastName
        End Get
        Set(value As String)
            If m_lastName <> value Then hasChanged = True
            m_lastName = value
            NotifyPropertyChanged("lastName")
        End Set
    End Property
    Public Property address1() As String
        Get
            Return m_address1
        End Get
        Set(value As String)
            If m_address1 <> value Then hasChanged = True
            m_address1 = value
            NotifyPropertyChanged("address1")
        End Set
    End Property
    Public Property address2() As String
        Get
            Return m_address2
        End Get
        Set(value As String)
            If m_address2 <> value Then hasChanged = True
            m_address2 = value
            NotifyPropertyChanged("address2")
        End Set
    End Property
    Public Property city() As String
        Get
            Return m_city
        End Get
        Set(value As String)
            If m_city <> value Then hasChanged = True
            m_city = value
            NotifyPropertyChanged("city")
        End Set
    End Property
    Public Property state() As String
        Get
            Return m_state
        End Get
        Set(value As String)
            If m_state <> value Then hasChanged = True
            m_state = value
            NotifyPropertyChanged("state")
        End Set
    End Property
    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get
        Set(value As String)
            If m_stateFull <> value Then hasChanged = True
            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
    Public Property zip() As String
        Get
            Return m_zip
        End Get
        Set(value As String)
            If m_zip <> value Then hasChanged = True
            m_zip = value
            NotifyPropertyChanged("zip")
        End Set
    End Property
    Public Property county() As String
        Get
            Return m_county
        End Get
        Set(value As String)
            If m_county <> value Then hasChanged = True
            m_county = value
            NotifyPropertyChanged("county")
        End Set
    End Property
    Public Property phone() As String
        Get
            Return m_phone
        End Get
        Set(value As String)
            If m_phone <> value Then hasChanged = True
            m_phone = value
            NotifyPropertyChanged("phone")
        End Set
    End Property
    Public Property email() As String
        Get
            Return m_email
        End Get
        Set(value As String)
            If m_email <> value Then hasChanged = True
            m_email = value
            NotifyPropertyChanged("email")
        End Set
    End Property
    Public Property dob() As String
        Get
            Return m_dob
        End Get
        Set(value As String)
            If m_dob <> value Then hasChanged = True
            m_dob = value
            NotifyPropertyChanged("dob")
        End Set
    End Property
    ''' <summary>
    ''' IsDate and CDate parse dob with the current culture's date rules, and the Integer part is
    ''' returned as text. For example, a dob parsing to the seventh day of the third month gives
    ''' dob_day "7" and dob_month "3".
    ''' </summary>
    Public ReadOnly Property dob_day() As String
        Get
            If IsDate(dob) Then
                Return CDate(dob).Day
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same parsing as dob_day, giving the month number as text, or an empty string when dob
    ''' doesn't parse.
    ''' </summary>
    Public ReadOnly Property dob_month() As String
        Get
            If IsDate(dob) Then
                Return CDate(dob).Month
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same parsing as dob_day, giving the four-digit year as text, or an empty string when dob
    ''' doesn't parse.
    ''' </summary>
    Public ReadOnly Property dob_year() As String
        Get
            If IsDate(dob) Then
                Return CDate(dob).Year
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public Property dod() As String
        Get
            Return m_dod
        End Get
        Set(value As String)
            If m_dod <> value Then hasChanged = True
            m_dod = value
            NotifyPropertyChanged("dod")
        End Set
    End Property
    Public Property dow() As String
        Get
            Return m_dow
        End Get
        Set(value As String)
            If m_dow <> value Then hasChanged = True
            m_dow = value
            NotifyPropertyChanged("dow")
        End Set
    End Property
    Public Property doe() As String
        Get
            Return m_doe
        End Get
        Set(value As String)
            If m_doe <> value Then hasChanged = True
            m_doe = value
            NotifyPropertyChanged("doe")
        End Set
    End Property
    Public Property relationship() As String
        Get
            Return m_relationship
        End Get
        Set(value As String)
            If m_relationship <> value Then hasChanged = True
            m_relationship = value
            NotifyPropertyChanged("relationship")
        End Set
    End Property
    Public Property pType() As String
        Get
            Return m_pType
        End Get
        Set(value As String)
            If m_pType <> value Then hasChanged = True
            m_pType = value
            NotifyPropertyChanged("pType")
        End Set
    End Property
    Public Property pPosition() As String
        Get
            Return m_pPosition
        End Get
        Set(value As String)
            If m_pPosition <> value Then hasChanged = True
            m_pPosition = value
            NotifyPropertyChanged("pPosition")
        End Set
    End Property
    Public Property aRef() As Long
        Get
            Return m_aRef
        End Get
        Set(value As Long)
            If m_aRef <> value Then hasChanged = True
            m_aRef = value
            NotifyPropertyChanged("aRef")
        End Set
    End Property
    Public Property alias1() As String
        Get
            Return m_alias1
        End Get
        Set(value As String)
            If m_alias1 <> value Then hasChanged = True
            m_alias1 = value
            NotifyPropertyChanged("alias1")
        End Set
    End Property
    Public Property alias2() As String
        Get
            Return m_alias2
        End Get
        Set(value As String)
            If m_alias2 <> value Then hasChanged = True
            m_alias2 = value
            NotifyPropertyChanged("alias2")
        End Set
    End Property
    ''' <summary>
    ''' Whole years from dob to today, counted by calendar anniversaries and truncated toward zero.
    ''' For example, one day short of the tenth birthday gives 9. A dob in the future gives a negative
    ''' count that truncates toward zero.
    ''' </summary>
    Public ReadOnly Property age() As String
        Get
            If IsDate(dob) Then
                Return WholeYears(CDate(dob), Date.Today)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Uses the same whole-year rule as age, measured from dob to dod. Returns an empty string
    ''' unless both dates parse.
    ''' </summary>
    Public ReadOnly Property age_at_death() As String
        Get
            If IsDate(dod) And IsDate(dob) Then
                Return WholeYears(CDate(dob), CDate(dod))
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Stores the raw code that GenderString translates, and ConvertTo passes this code along
    ''' unchanged to the other party types.
    ''' </summary>
    Public Property gender() As String

        Get
            Return m_gender
        End Get
        Set(value As String)
            If m_gender <> value Then hasChanged = True
            m_gender = value
            NotifyPropertyChanged("gender")
        End Set
    End Property
    Public Property dowe() As String
        Get
            Return m_dowe
        End Get
        Set(value As String)
            If m_dowe <> value Then hasChanged = True
            m_dowe = value
            NotifyPropertyChanged("dowe")
        End Set
    End Property
    Public Property domAddress1() As String
        Get
            Return m_domAddress1
        End Get
        Set(value As String)
            If m_domAddress1 <> value Then hasChanged = True
            m_domAddress1 = value
            NotifyPropertyChanged("domAddress1")
        End Set
    End Property
    Public Property domAddress2() As String
        Get
            Return m_domAddress2
        End Get
        Set(value As String)
            If m_domAddress2 <> value Then hasChanged = True
            m_domAddress2 = value
            NotifyPropertyChanged("domAddress2")
        End Set
    End Property
    Public Property domCity() As String
        Get
            Return m_domCity
        End Get
        Set(value As String)
            If m_domCity <> value Then hasChanged = True
            m_domCity = value
            NotifyPropertyChanged("domCity")
        End Set
    End Property
    Public Property domState() As String
        Get
            Return m_domState
        End Get
        Set(value As String)
            If m_domState <> value Then hasChanged = True
            m_domState = value
            NotifyPropertyChanged("domState")
        End Set
    End Property
    Public Property domStateFull() As String
        Get
            Return m_domStateFull
        End Get
        Set(value As String)
            If m_domStateFull <> value Then hasChanged = True
            m_domStateFull = value
            NotifyPropertyChanged("domStateFull")
        End Set
    End Property
    Public Property domCounty() As String
        Get
            Return m_domCounty
        End Get
        Set(value As String)
            If m_domCounty <> value Then hasChanged = True
            m_domCounty = value
            NotifyPropertyChanged("domCounty")
        End Set
    End Property
    Public Property domZip() As String
        Get
            Return m_domZip
        End Get
        Set(value As String)
            If m_domZip <> value Then hasChanged = True
            m_domZip = value
            NotifyPropertyChanged("domZip")
        End Set
    End Property
    ''' <summary>
    ''' Joins the non-empty domicile fields as "address1, address2, city, county County, state zip".
    ''' Empty fields drop out together with their separator. For example, domAddress1 "A1", domCity
    ''' "C", domCounty "K", domState "S" and domZip "Z" give "A1, C, K County, S Z".
    ''' </summary>
    Public ReadOnly Property DomAddressString() As String
        Get
            Dim sbAddress As New StringBuilder

            If Not String.IsNullOrEmpty(domAddress1) Then sbAddress.Append(domAddress1)
            If Not String.IsNullOrEmpty(domAddress2) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(domAddress2)
            End If
            If Not String.IsNullOrEmpty(domCity) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(domCity)
            End If
            If Not String.IsNullOrEmpty(domCounty) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(domCounty)
                ' The word "County" is appended here, so domCounty is expected to hold only the
                ' county's own name.
                sbAddress.Append(" County")
            End If
            If Not String.IsNullOrEmpty(domState) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(domState)
            End If
            If Not String.IsNullOrEmpty(domZip) Then
                ' The zip follows with a space rather than a comma, and starts the string with no
                ' separator when every other field is empty.
                If sbAddress.Length > 0 Then sbAddress.Append(" ")
                sbAddress.Append(domZip)
            End If

            Return sbAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Both domicile street lines on one line. The comma goes in only when both lines are
    ''' non-empty, so "A1" with an empty second line gives "A1".
    ''' </summary>
    Public ReadOnly Property DomStreetAddress() As String
        Get
            Dim sbAddress As New StringBuilder

            sbAddress.Append(domAddress1)
            If sbAddress.Length > 0 AndAlso domAddress2.Length > 0 Then sbAddress.Append(", ")
            sbAddress.Append(domAddress2)

            Return sbAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Reads the field directly and compares the whole string, so values such as " 0" or "F" fall
    ''' through to "N/A".
    ''' </summary>
    Public ReadOnly Property GenderString() As String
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
    ''' <summary>
    ''' Same joining rule as DomAddressString, applied to the mailing fields.
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim sbAddress As New StringBuilder

            If Not String.IsNullOrEmpty(address1) Then sbAddress.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(county) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(county)
                sbAddress.Append(" County")
            End If
            If Not String.IsNullOrEmpty(state) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If sbAddress.Length > 0 Then sbAddress.Append(" ")
                sbAddress.Append(zip)
            End If

            Return sbAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Mailing street lines joined with a comma only when both are present, mirroring
    ''' DomStreetAddress.
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim sbAddress As New StringBuilder

            sbAddress.Append(address1)
            If sbAddress.Length > 0 AndAlso address2.Length > 0 Then sbAddress.Append(", ")
            sbAddress.Append(address2)

            Return sbAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Multi-line mailing address that uses vbVerticalTab as the line separator and omits county.
    ''' City, state and zip share one line as "C, S Z". When city is empty, the state starts a new
    ''' line, and the zip follows with a space whenever city or state is present. For example, A1,
    ''' C, S, Z gives "A1&lt;VT&gt;C, S Z", and only address1 with zip gives "A1&lt;VT&gt;Z".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim sbAddress As New StringBuilder

            If Not String.IsNullOrEmpty(address1) Then sbAddress.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If sbAddress.Length > 0 Then sbAddress.Append(vbVerticalTab)
                sbAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If sbAddress.Length > 0 Then sbAddress.Append(vbVerticalTab)
                sbAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' A single-line If whose Else holds a second single-line If: ", " follows a city,
                ' and otherwise a line break is added only if text already precedes the state.
                If Not String.IsNullOrEmpty(city) Then sbAddress.Append(", ") Else If sbAddress.Length > 0 Then sbAddress.Append(vbVerticalTab)
                sbAddress.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' Or evaluates both tests. The zip shares the line when either city or state was
                ' written, and otherwise it gets its own line unless the block is still empty.
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then sbAddress.Append(" ") Else If sbAddress.Length > 0 Then sbAddress.Append(vbVerticalTab)
                sbAddress.Append(zip)
            End If

            Return sbAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Each AttorneyDisplay property calls Attorney.GetAttorney again with aRef converted to text,
    ''' and nothing is cached on this object, so reading several of them repeats the lookup each
    ''' time.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayName() As String
        Get
            Return Attorney.GetAttorney(CStr(aRef)).fullName
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayAddress() As String
        Get
            Return Attorney.GetAttorney(CStr(aRef)).AddressString
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayEmail() As String
        Get
            Return Attorney.GetAttorney(CStr(aRef)).email
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayPhone() As String
        Get
            Return Attorney.GetAttorney(CStr(aRef)).phone
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayFax() As String
        Get
            Return Attorney.GetAttorney(CStr(aRef)).fax
        End Get
    End Property
    ''' <summary>
    ''' Single-line "C, S Z" built from the mailing fields only; missing parts drop out with their
    ''' separators.
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim sbAddress As New StringBuilder

            If Not String.IsNullOrEmpty(city) Then sbAddress.Append(city)
            If Not String.IsNullOrEmpty(state) Then
                If sbAddress.Length > 0 Then sbAddress.Append(", ")
                sbAddress.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If sbAddress.Length > 0 Then sbAddress.Append(" ")
                sbAddress.Append(zip)
            End If
            Return sbAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' MemberwiseClone copies every field, including hasChanged, the name caches and the
    ''' PropertyChanged delegate list, so handlers subscribed to the original also receive the
    ''' copy's notifications. String fields are immutable, so later edits to either object don't
    ''' show in the other.
    ''' </summary>
    Public Function ShallowCopy() As Person
        Return DirectCast(Me.MemberwiseClone, Person)
    End Function
    ''' <summary>
    ''' Equal only for the same runtime type with an equal hash and equal values in every public,
    ''' non-inherited instance property. The properties include derived read-only ones, so comparing
    ''' reads hasChanged, age and the AttorneyDisplay values as well.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        ' The hash covers id and fml, so this gives a quick False before the reflection loop.
        ' Reading fml here also refreshes both objects' cached names.
        If Not GetHashCode.Equals(obj.GetHashCode) Then
            Return False
        End If
        Dim theType As Type = Me.GetType()
        Dim theObjectType As Type = obj.GetType()
        '   get properties defined on this class and declared public, not inherited
        Dim theProperties() As PropertyInfo = theType.GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
        ' res is overwritten by each property's comparison. The value returned is therefore the
        ' result for the last property compared, and that is True only when the loop ran through
        ' every property.
        Dim res As Boolean = False
        '   test each property
        For Each p As PropertyInfo In theProperties
            ' get property on parameter object
            Dim pObject As PropertyInfo = theObjectType.GetProperty(p.Name)
            ' get value of the property on the current object
            Dim v1 As Object = p.GetValue(Me, Nothing)
            ' get value of the property on the parameter object
            Dim v2 As Object = pObject.GetValue(obj, Nothing)
            ' if objects aren't both null, continue testing
            If Not v1 Is Nothing And Not v2 Is Nothing Then
                ' use object.Equals
                res = v1.Equals(v2)
            Else
                ' if objects are both null, they're equal
                If v1 Is Nothing And v2 Is Nothing Then
                    ' Two Nothing values count as a match, so the comparison continues.
                    res = True
                Else
                    ' Exactly one side being Nothing counts as a mismatch.
                    res = False
                End If
            End If
            ' Stops at the first unequal property, so later properties, including the attorney
            ' lookups, are not read once a difference is found.
            If Not res Then Exit For
        Next
        '   return the computed value
        Return res
    End Function
    ''' <summary>
    ''' Combines id and the recomputed fml with Xor, so the hash changes whenever id or any name
    ''' part changes. A Person used as a key in a hash-based collection must keep these values fixed
    ''' while it is stored.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return id.GetHashCode Xor fml.GetHashCode
    End Function
    ''' <summary>
    ''' Shows the "First Middle Last" name, or the stored whole name when all parts are empty.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return fml
    End Function
    ''' <summary>
    ''' Removes the row whose id matches this object; the object itself keeps its field values,
    ''' including id.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        TL2Database.dbConnect()

        Using ts As New Transactions.TransactionScope
            ' id is a Long, so the concatenated WHERE clause holds only digits. With id 0, the
            ' statement matches whatever row carries id 0, usually none.
            Using theCommand As DbCommand = TL2Database.NewCommand("DELETE FROM [PPeople] WHERE id=" & id)
                Try
                    theCommand.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' Reached only when the delete succeeded. If an exception escapes, the scope is
            ' disposed without Complete and the transaction is rolled back.
            ts.Complete()
        End Using

        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Updates the row when one already has this id, and otherwise inserts a new row and takes its
    ''' generated id. If the connection doesn't open, nothing is written and no error is raised.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using ts As New Transactions.TransactionScope
                Dim doesExist As Boolean

                ' Existence check by id. A new object with id 0 normally finds no row and so takes
                ' the insert path.
                Using theCommand As DbCommand = TL2Database.NewCommand("SELECT id FROM [PPeople] WHERE id=" & id)
                    Try
                        Using theData As DbDataReader = theCommand.ExecuteReader
                            doesExist = theData.HasRows
                            theData.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using

                ' Every column is rewritten from the current property values; hasChanged is not
                ' consulted.
                If doesExist Then
                    Using theCommand As DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    Using theCommand As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using

                    ' Must run right after the insert, inside the same scope and connection, so
                    ' that the last-row-id query returns the row just inserted; any statement
                    ' between them could change that value.
                    Using theCommand As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            ' Going through the id setter raises PropertyChanged("id") and sets
                            ' hasChanged when the id changes.
                            id = CLng(theCommand.ExecuteScalar)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' Commits the existence check and the write together; any exception before this
                ' point leaves the scope uncompleted.
                ts.Complete()
            End Using
        End If

        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Always inserts a new row, whatever the current id, and then points this object at the new
    ''' row. The row the object was loaded from is left as it was.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using ts As New Transactions.TransactionScope
                Using theCommand As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                    Try
                        theCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using

                ' Same ordering rule as in Save: the last-row-id query must follow the insert
                ' directly so that it reads this row's generated id.
                Using theCommand As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                    Try
                        id = CLng(theCommand.ExecuteScalar)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using

                ts.Complete()
            End Using
        End If

        TL2Database.dbDisconnect()
    End Sub

    ''' <summary>
    ''' Raised by every property setter; PropertyChanged carries the property's name as its string.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name passed in must match the property name exactly for bound controls to refresh.
    ''' RaiseEvent does nothing when no handler is attached.
    ''' </summary>
    Private Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Builds an object of the requested type from this person's fields. The match is by exact Type
    ''' identity, so subclasses and interfaces of the listed types are not accepted.
    ''' </summary>
    Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
        ' Asking for Person returns this same instance, not a copy.
        If theType Is GetType(Person) Then Return Me

        ' Each branch copies only the fields the target type receives, so what carries over
        ' differs by target.
        If theType Is GetType(Criminal.MA.Person) Then
            Return New Criminal.MA.Person With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .nameFML = Me.fml, .nameLFM = Me.lfm, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .homePhone = Me.phone}
        ElseIf theType Is GetType(Divorce.Common.Child) Then
            ' The Child target receives neither county nor phone nor email, and the display name
            ' goes into fullName.
            Return New Divorce.Common.Child With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fullName = Me.fml, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender}
        ElseIf theType Is GetType(Divorce.Common.Party) Then
            Return New Divorce.Common.Party With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fullName = Me.fml, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        ElseIf theType Is GetType(GenLit.MA.Person) Then
            Return New GenLit.MA.Person With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fml, .lfm = Me.lfm, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
            Return New PersonalInjury.MA.Person With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fml, .lfm = Me.lfm, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        ElseIf theType Is GetType(TLCommon.CommonParty) Then
            ' The only target that gets cReference and pType, as case_id and role. SourceObject
            ' holds a reference back to this instance rather than a copy.
            Return New TLCommon.CommonParty With {.case_id = Me.cReference, .role = Me.pType, .firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .nameFML = Me.fml, .nameLFM = Me.lfm, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .home_phone = Me.phone, .email = Me.email, .SourceObject = Me}
        ElseIf theType Is GetType(RealEstate.Common.Person) Then
            Return New RealEstate.Common.Person With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fml, .lfm = Me.lfm, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        ElseIf theType Is GetType(WorkersComp.MA.Employee) Then
            Return New WorkersComp.MA.Employee With {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .nameFML = Me.fml, .nameLFM = Me.lfm, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone}
        ElseIf theType Is GetType(WorkersComp.MA.Employer) Then
            ' These organisation-like targets have a single name. It ends up holding fml, that is
            ' the joined name parts or the stored whole name, followed by the mailing address and
            ' phone.
            Dim RV As New WorkersComp.MA.Employer
            RV.name = Me.firstName
            RV.name = Me.fml
            RV.address1 = Me.address1
            RV.address2 = Me.address2
            RV.city = Me.city
            RV.state = Me.state
            RV.stateFull = Me.stateFull
            RV.zip = Me.zip
            RV.phone = Me.phone
            Return RV
        ElseIf theType Is GetType(WorkersComp.MA.Insurer) Then
            Dim RV As New WorkersComp.MA.Insurer
            RV.name = Me.firstName
            RV.name = Me.fml
            RV.address1 = Me.address1
            RV.address2 = Me.address2
            RV.city = Me.city
            RV.state = Me.state
            RV.stateFull = Me.stateFull
            RV.zip = Me.zip
            RV.phone = Me.phone
            Return RV
        ElseIf theType Is GetType(WorkersComp.MA.ThirdParty) Then
            Dim RV As New WorkersComp.MA.ThirdParty
            RV.name = Me.firstName
            RV.name = Me.fml
            RV.address1 = Me.address1
            RV.address2 = Me.address2
            RV.city = Me.city
            RV.state = Me.state
            RV.stateFull = Me.stateFull
            RV.zip = Me.zip
            RV.phone = Me.phone
            Return RV
        ElseIf theType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
            Dim RV As New WorkersComp.MA.ThirdPartyInsurer
            RV.name = Me.firstName
            RV.name = Me.fml
            RV.address1 = Me.address1
            RV.address2 = Me.address2
            RV.city = Me.city
            RV.state = Me.state
            RV.stateFull = Me.stateFull
            RV.zip = Me.zip
            RV.phone = Me.phone
            Return RV
        ElseIf theType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
            Dim RV As New WorkersComp.MA.VocationalRehabilitation
            RV.name = Me.firstName
            RV.name = Me.fml
            RV.address1 = Me.address1
            RV.address2 = Me.address2
            RV.city = Me.city
            RV.state = Me.state
            RV.stateFull = Me.stateFull
            RV.zip = Me.zip
            RV.phone = Me.phone
            Return RV
        ElseIf theType Is GetType(ConsultationData) Then
            ' Only the display name is carried into ConsultationData.
            Return New ConsultationData() With {.name = Me.fml}
        ElseIf theType Is GetType(Corporate.MA.Party) Then
            Return New Corporate.MA.Party With {.fullName = Me.fml, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip}
        End If

        ' Reached for any type not listed above; the message names both this runtime type and the
        ' requested type.
        Throw New InvalidCastException("Object of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
    End Function

    ''' <summary>
    ''' Column list and value list run in the same order, so adding a field means adding it at
    ''' matching positions in both. id is omitted because the database generates it; Save and
    ''' SaveAsNew read it back afterwards. The Long values go in unquoted, and every string passes
    ''' through QuoteStringSQL. fml and lfm are read through their getters, so the stored names are
    ''' recomputed from the parts at save time.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [PPeople] (CReference, aRef, firstName, middleName, lastName, fml, lfm, Address1, Address2, City, State, StateFull, County, Zip, phone, email, gender, DOB, DOD, DOW, DOE, Relationship, pType, PPosition, Alias1, Alias2, dowe, domAddress1, domAddress2, domCity, domState, domStateFull, domCounty, domZip) VALUES (" & _
                cReference & ", " & _
                aRef & ", " & _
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
                TL2Database.QuoteStringSQL(email) & ", " & _
                TL2Database.QuoteStringSQL(gender) & ", " & _
                TL2Database.QuoteStringSQL(dob) & ", " & _
                TL2Database.QuoteStringSQL(dod) & ", " & _
                TL2Database.QuoteStringSQL(dow) & ", " & _
                TL2Database.QuoteStringSQL(doe) & ", " & _
                TL2Database.QuoteStringSQL(relationship) & ", " & _
                TL2Database.QuoteStringSQL(pType) & ", " & _
                TL2Database.QuoteStringSQL(pPosition) & ", " & _
                TL2Database.QuoteStringSQL(alias1) & ", " & _
                TL2Database.QuoteStringSQL(alias2) & ", " & _
                TL2Database.QuoteStringSQL(dowe) & ", " & _
                TL2Database.QuoteStringSQL(domAddress1) & ", " & _
                TL2Database.QuoteStringSQL(domAddress2) & ", " & _
                TL2Database.QuoteStringSQL(domCity) & ", " & _
                TL2Database.QuoteStringSQL(domState) & ", " & _
                TL2Database.QuoteStringSQL(domStateFull) & ", " & _
                TL2Database.QuoteStringSQL(domCounty) & ", " & _
                TL2Database.QuoteStringSQL(domZip) & ")"
    End Function
    ''' <summary>
    ''' Overwrites every non-key column of the row with this id using the current property values.
    ''' fml and lfm are recomputed from the parts here just as in the insert.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [PPeople] SET " & _
                "CReference=" & cReference & ", " & _
                "aRef=" & aRef & ", " & _
                "FirstName=" & TL2Database.QuoteStringSQL(firstName) & ", " & _
                "MiddleName=" & TL2Database.QuoteStringSQL(middleName) & ", " & _
                "LastName=" & TL2Database.QuoteStringSQL(lastName) & ", " & _
                "fml=" & TL2Database.QuoteStringSQL(fml) & ", " & _
                "lfm=" & TL2Database.QuoteStringSQL(lfm) & ", " & _
                "Address1=" & TL2Database.QuoteStringSQL(address1) & ", " & _
                "Address2=" & TL2Database.QuoteStringSQL(address2) & ", " & _
                "City=" & TL2Database.QuoteStringSQL(city) & ", " & _
                "State=" & TL2Database.QuoteStringSQL(state) & ", " & _
                "StateFull=" & TL2Database.QuoteStringSQL(stateFull) & ", " & _
                "Zip=" & TL2Database.QuoteStringSQL(zip) & ", " & _
                "County=" & TL2Database.QuoteStringSQL(county) & ", " & _
                "Phone=" & TL2Database.QuoteStringSQL(phone) & ", " & _
                "Email=" & TL2Database.QuoteStringSQL(email) & ", " & _
                "Gender=" & TL2Database.QuoteStringSQL(gender) & ", " & _
                "DOB=" & TL2Database.QuoteStringSQL(dob) & ", " & _
                "DOD=" & TL2Database.QuoteStringSQL(dod) & ", " & _
                "DOW=" & TL2Database.QuoteStringSQL(dow) & ", " & _
                "DOE=" & TL2Database.QuoteStringSQL(doe) & ", " & _
                "Relationship=" & TL2Database.QuoteStringSQL(relationship) & ", " & _
                "pType=" & TL2Database.QuoteStringSQL(pType) & ", " & _
                "pPosition=" & TL2Database.QuoteStringSQL(pPosition) & ", " & _
                "Alias1=" & TL2Database.QuoteStringSQL(alias1) & ", " & _
                "Alias2=" & TL2Database.QuoteStringSQL(alias2) & ", " & _
                "dowe=" & TL2Database.QuoteStringSQL(dowe) & ", " & _
                "domAddress1=" & TL2Database.QuoteStringSQL(domAddress1) & ", " & _
                "domAddress2=" & TL2Database.QuoteStringSQL(domAddress2) & ", " & _
                "domCity=" & TL2Database.QuoteStringSQL(domCity) & ", " & _
                "domState=" & TL2Database.QuoteStringSQL(domState) & ", " & _
                "domStateFull=" & TL2Database.QuoteStringSQL(domStateFull) & ", " & _
                "domCounty=" & TL2Database.QuoteStringSQL(domCounty) & ", " & _
                "domZip=" & TL2Database.QuoteStringSQL(domZip) & _
                " WHERE id=" & id
    End Function

    ''' <summary>
    ''' Maps the reader's current row onto a new Person. The caller must already have called Read,
    ''' and the reader is not advanced here.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Person
        Dim RV As New Person
        With RV
            ' DBNull columns are skipped, so the field keeps its default of 0 or an empty string;
            ' other values are converted to the property's type on assignment.
            If Not IsDBNull(theData("id")) Then .id = theData("id")
            If Not IsDBNull(theData("cReference")) Then .cReference = theData("cReference")
            If Not IsDBNull(theData("aRef")) Then .aRef = theData("aRef")
            If Not IsDBNull(theData("FirstName")) Then .firstName = theData("FirstName")
            If Not IsDBNull(theData("MiddleName")) Then .middleName = theData("MiddleName")
            If Not IsDBNull(theData("LastName")) Then .lastName = theData("LastName")
            ' Loaded after the name parts. A stored fml is therefore what the getter returns only
            ' when all three parts are empty; otherwise it is recomputed on the next read.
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
            If Not IsDBNull(theData("Email")) Then .email = theData("Email")
            If Not IsDBNull(theData("Gender")) Then .gender = theData("Gender")
            If Not IsDBNull(theData("DOB")) Then .dob = theData("DOB")
            If Not IsDBNull(theData("DOD")) Then .dod = theData("DOD")
            If Not IsDBNull(theData("DOW")) Then .dow = theData("DOW")
            If Not IsDBNull(theData("DOE")) Then .doe = theData("DOE")
            If Not IsDBNull(theData("Relationship")) Then .relationship = theData("Relationship")
            If Not IsDBNull(theData("pType")) Then .pType = theData("pType")
            If Not IsDBNull(theData("PPosition")) Then .pPosition = theData("PPosition")
            If Not IsDBNull(theData("Alias1")) Then .alias1 = theData("Alias1")
            If Not IsDBNull(theData("Alias2")) Then .alias2 = theData("Alias2")
            If Not IsDBNull(theData("dowe")) Then .dowe = theData("dowe")
            If Not IsDBNull(theData("domAddress1")) Then .domAddress1 = theData("domAddress1")
            If Not IsDBNull(theData("domAddress2")) Then .domAddress2 = theData("domAddress2")
            If Not IsDBNull(theData("domCity")) Then .domCity = theData("domCity")
            If Not IsDBNull(theData("domState")) Then .domState = theData("domState")
            If Not IsDBNull(theData("domStateFull")) Then .domStateFull = theData("domStateFull")
            If Not IsDBNull(theData("domCounty")) Then .domCounty = theData("domCounty")
            If Not IsDBNull(theData("domZip")) Then .domZip = theData("domZip")
        End With
        ' The setters above have marked the object changed, so the flag is cleared to show that
        ' the object matches the row.
        RV.hasChanged = False
        Return RV
    End Function

    ''' <summary>
    ''' Returns one Person for each [PPeople] row whose cReference equals the case ID, in the order
    ''' the reader gives them. The list is empty when no rows match or the connection doesn't open.
    ''' </summary>
    Public Shared Function GetPeople(theCaseID As Long) As ArrayList
        Dim RV As New ArrayList

        ' A case ID of 0 returns the empty list without connecting to the database.
        If theCaseID = 0 Then Return RV

        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using theCommand As DbCommand = TL2Database.NewCommand("SELECT * FROM [PPeople] WHERE cReference=" & theCaseID)
                Try
                    Using theData As DbDataReader = theCommand.ExecuteReader
                        ' Each Read moves to the next row before LoadData copies it into a new
                        ' object.
                        If theData.HasRows Then
                            Do While theData.Read
                                RV.Add(LoadData(theData))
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

        TL2Database.dbDisconnect()

        Return RV
    End Function
    ''' <summary>
    ''' Loads every row of [PPeople] with no filter, using the same row mapping as the case-filtered
    ''' overload.
    ''' </summary>
    Public Shared Function GetPeople() As ArrayList
        Dim RV As New ArrayList

        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using theCommand As DbCommand = TL2Database.NewCommand("SELECT * FROM [PPeople]")
                Try
                    Using theData As DbDataReader = theCommand.ExecuteReader
                        If theData.HasRows Then
                            Do While theData.Read
                                RV.Add(LoadData(theData))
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

        TL2Database.dbDisconnect()

        Return RV
    End Function
    ''' <summary>
    ''' Returns the row with the given id, or a new blank Person with id 0 when the text is not
    ''' numeric or no row matches. Callers should check id rather than test for Nothing.
    ''' </summary>
    Public Shared Function GetPerson(theID As String) As Person
        Dim RV As New Person
        ' IsNumeric limits the text that is concatenated into the WHERE clause to values VB reads
        ' as numbers.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return RV

        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using theCommand As DbCommand = TL2Database.NewCommand("SELECT * FROM [PPeople] WHERE id=" & theID)
                Try
                    Using theData As DbDataReader = theCommand.ExecuteReader
                        If theData.HasRows Then
                            ' id is expected to be unique, so only the first row is read and any
                            ' further matches are ignored.
                            theData.Read()
                            RV = LoadData(theData)
                        End If
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single party: " & ex.Message, ex)
                End Try
            End Using
        End If

        TL2Database.dbDisconnect()

        Return RV
    End Function

End Class
End Namespace
