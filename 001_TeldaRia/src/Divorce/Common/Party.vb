' Holds one party of a case as a row of the ClientInfo table, with name, address, identity,
' employer and free-form custom fields, and builds display strings from them. Every property
' setter raises PropertyChanged, and sets hasChanged when the new value differs, so bound views
' refresh and callers can tell the record was edited. The shared GetParty and GetParties functions
' read rows and turn each one into an instance through LoadData, which clears the flag afterwards.
' Save, SaveAsNew and Delete write back with SQL text built by MakeInsertQuery and
' MakeUpdateQuery, each between dbConnect and dbDisconnect inside a TransactionScope. The attorney
' display properties resolve custom5 against attorneys and opposing counsel, falling back to the
' case's ocReference, and ConvertTo copies fields into the party types used by other practice
' areas.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection


Namespace Divorce.Common
''' <summary>
''' ICommonDB supplies the Save, SaveAsNew and Delete round trip, INotifyPropertyChanged the change
''' events raised by every setter, and ICommonParty the ConvertTo method near the end of the class.
''' </summary>
Public Class Party
    Implements ICommonDB, INotifyPropertyChanged, ICommonParty

    ''' <summary>
    ''' Dirty flag shared by every setter in the class. In this class only LoadData sets it back to
    ''' False, after filling a fresh instance from a row.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Unlike the data properties, this setter raises no PropertyChanged event and does not compare
    ''' old and new values.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(ByVal Value As Boolean)
            m_hasChanged = Value
        End Set
    End Property

    Private m_id As Long
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal Value As Long)
            ' The comparison runs before the store, so the flag records only a real change. The
            ' event below is raised even when the value is the same.
            If m_id <> Value Then hasChanged = True
            m_id = Value
            NotifyPropertyChanged("id")
        End Set
    End Property

    ''' <summary>
    ''' Links the party to its case. The GetParties overloads filter on this column, and the
    ''' attorney display properties use it to load the case when the custom5 lookup finds nothing.
    ''' </summary>
    Private m_caseReference As Long
    Public Property caseReference() As Long
        Get
            Return m_caseReference
        End Get
        Set(ByVal Value As Long)
            ' A reference of 0 is treated as no case by the GetParties overloads, which return an
            ' empty list for it.
            If m_caseReference <> Value Then hasChanged = True
            m_caseReference = Value
            NotifyPropertyChanged("caseReference")
        End Set
    End Property

    ''' <summary>
    ''' Holds either an explicit full name (from the setter or from the FullName column) or the last
    ''' name composed by the getter. The name-part setters do not update it, so it stays unchanged
    ''' until fullName is read again.
    ''' </summary>
    Private m_fullName As String = String.Empty
    Public Property fullName() As String
        Get
            ' Composes "first middle last" from the parts that are present, each separated by one
            ' space. It falls back to the stored explicit full name only when all three parts are
            ' empty.
            Dim tempName As String = String.Empty
            ' Parts that are Nothing are replaced with empty strings through their setters, which
            ' raise PropertyChanged. VB's <> treats Nothing and an empty string as equal, so these
            ' assignments do not set hasChanged.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            ' The parts take precedence over the stored full name. A party loaded with only a
            ' FullName column keeps that name, but it is replaced by the composition as soon as
            ' any part is set.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                ' No first, middle, or last name is present, so let's see if there's a full name
                If m_fullName.Length > 0 Then
                    ' there is a full name, so let's use that
                    tempName = m_fullName
                Else
                    ' there is no full name, so let's not return anything
                    tempName = String.Empty
                End If
            Else
                ' There is a first, middle, or last name, so return those appropriately
                tempName = String.Empty
                ' Examples: first "Jane", middle "", last "Doe" gives "Jane Doe". First "", middle
                ' "Ann", last "Doe" gives "Ann Doe". A lone middle name is returned on its own.
                If firstName.Length > 0 Then tempName = firstName
                If middleName.Length > 0 Then
                    If tempName.Length > 0 Then
                        tempName = tempName & " " & middleName
                    Else
                        tempName = middleName
                    End If
                End If
                If lastName.Length > 0 Then
                    If tempName.Length > 0 Then
                        tempName = tempName & " " & lastName
                    Else
                        tempName = lastName
                    End If
                End If
            End If
            ' Reading fullName caches the composed value and sets hasChanged when it differs from
            ' the stored one, but raises no event. GetHashCode, ToString, Equals, the SQL builders
            ' and ConvertTo all read this getter, so any of them can update the cache.
            If tempName <> m_fullName Then
                m_fullName = tempName
                hasChanged = True
            End If
            Return m_fullName
        End Get
        Set(ByVal Value As String)
            ' Setting an explicit full name only sticks while first, middle and last are all
            ' empty. Otherwise the next read replaces it with the composed name.
            If m_fullName <> Value Then hasChanged = True
            m_fullName = Value
            NotifyPropertyChanged("fullName")
        End Set
    End Property
    ''' <summary>
    ''' Builds "last, first middle". Unlike fullName, it reads the parts without replacing Nothing,
    ''' so they must already be strings. They start as empty strings, and LoadData assigns only
    ''' non-null column values.
    ''' </summary>
    Public ReadOnly Property nameLFM() As String
        Get
            Dim theName As String = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                ' No first, middle, or last name is present, so let's see if there's a full name
                If m_fullName.Length > 0 Then
                    ' there is a full name, so let's use that
                    theName = m_fullName
                Else
                    ' there is no full name, so let's not return anything
                    theName = String.Empty
                End If
            Else
                ' There is a first, middle, or last name, so return those appropriately
                If lastName.Length > 0 Then
                    ' The last name goes first, so it becomes the head of the string whenever it
                    ' is present.
                    If theName.Length > 0 Then
                        theName = theName & " " & lastName
                    Else
                        theName = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If theName.Length > 0 Then
                        ' The comma separates the last name from the given names. Without a last
                        ' name the first name starts the string with no comma. "Doe", "Jane",
                        ' "Ann" gives "Doe, Jane Ann".
                        theName = theName & ", " & firstName
                    Else
                        theName = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If theName.Length > 0 Then
                        ' The middle name is appended in full here. Only last "Doe" and middle
                        ' "Ann" gives "Doe Ann".
                        theName = theName & " " & middleName
                    Else
                        theName = middleName
                    End If
                End If
            End If
            Return theName
        End Get
    End Property
    ''' <summary>
    ''' Same order and fallback as nameLFM, but the middle name is cut to its initial whenever
    ''' something comes before it. "Doe", "Jane", "Ann" gives "Doe, Jane A".
    ''' </summary>
    Public ReadOnly Property nameLFMI() As String
        Get
            Dim theName As String = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                ' No first, middle, or last name is present, so let's see if there's a full name
                If m_fullName.Length > 0 Then
                    ' there is a full name, so let's use that
                    theName = m_fullName
                Else
                    ' there is no full name, so let's not return anything
                    theName = String.Empty
                End If
            Else
                ' There is a first, middle, or last name, so return those appropriately
                If lastName.Length > 0 Then
                    If theName.Length > 0 Then
                        theName = theName & " " & lastName
                    Else
                        theName = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If theName.Length > 0 Then
                        theName = theName & ", " & firstName
                    Else
                        theName = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If theName.Length > 0 Then
                        theName = theName & " " & middleName.Substring(0, 1)
                    Else
                        theName = middleName
                    End If
                End If
            End If
            Return theName
        End Get
    End Property
    ''' <summary>
    ''' Builds "first middle-initial last" with single spaces, falling back to the stored full name
    ''' when all parts are empty. "Jane", "Ann", "Doe" gives "Jane A Doe".
    ''' </summary>
    Public ReadOnly Property nameFMIL() As String
        Get
            Dim theName As String = String.Empty
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                ' No first, middle, or last name is present, so let's see if there's a full name
                If m_fullName.Length > 0 Then
                    ' there is a full name, so let's use that
                    theName = m_fullName
                Else
                    ' there is no full name, so let's not return anything
                    theName = String.Empty
                End If
            Else
                ' There is a first, middle, or last name, so return those appropriately
                If firstName.Length > 0 Then
                    If theName.Length > 0 Then
                        theName = theName & " " & firstName
                    Else
                        theName = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If theName.Length > 0 Then
                        theName = theName & " " & middleName.Substring(0, 1)
                    Else
                        ' Unlike nameLFMI, this format cuts a lone middle name to its initial as
                        ' well, so only middle "Ann" gives "A".
                        theName = middleName.Substring(0, 1)
                    End If
                End If
                If lastName.Length > 0 Then
                    If theName.Length > 0 Then
                        theName = theName & " " & lastName
                    Else
                        theName = lastName
                    End If
                End If
            End If
            Return theName
        End Get
    End Property

    ''' <summary>
    ''' The three name parts feed every composed name in the class. Each setter also notifies
    ''' fullName, so bindings re-read it and the getter stores the new composition.
    ''' </summary>
    Private m_firstName As String = String.Empty
    Public Property firstName() As String
        Get
            Return m_firstName
        End Get
        Set(ByVal Value As String)
            If m_firstName <> Value Then hasChanged = True
            m_firstName = Value
            NotifyPropertyChanged("firstName")
            ' fullName is only announced here, not recomputed. The new composition reaches
            ' m_fullName when something next reads the fullName property.
            NotifyPropertyChanged("fullName")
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
            NotifyPropertyChanged("fullName")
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
            NotifyPropertyChanged("fullName")
        End Set
    End Property

    ''' <summary>
    ''' Maiden name is saved and loaded with the row. None of the name strings composed in this
    ''' class read it.
    ''' </summary>
    Private m_maidenName As String = String.Empty
    Public Property maidenName() As String
        Get
            Return m_maidenName
        End Get
        Set(ByVal Value As String)
            If m_maidenName <> Value Then hasChanged = True
            m_maidenName = Value
            NotifyPropertyChanged("maidenName")
            NotifyPropertyChanged("fullName")
        End Set
    End Property

    ''' <summary>
    ''' The street, city, state, zip and county setters notify AddressString so bindings to it
    ''' refresh. AddressBlock, CityStateZip and StreetAddress are computed fresh on every read.
    ''' </summary>
    Private m_address1 As String = String.Empty
    Public Property address1() As String
        Get
            Return m_address1
        End Get
        Set(ByVal Value As String)
            If m_address1 <> Value Then hasChanged = True
            m_address1 = Value
            NotifyPropertyChanged("address1")
            NotifyPropertyChanged("AddressString")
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
            NotifyPropertyChanged("AddressString")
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
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    ''' <summary>
    ''' state is the value every address string in this class prints. stateFull is stored and
    ''' converted alongside it.
    ''' </summary>
    Private m_state As String = String.Empty
    Public Property state() As String
        Get
            Return m_state
        End Get
        Set(ByVal Value As String)
            If m_state <> Value Then hasChanged = True
            m_state = Value
            NotifyPropertyChanged("state")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    ''' <summary>
    ''' stateFull is persisted and copied by ConvertTo. None of the address strings built here read
    ''' it.
    ''' </summary>
    Private m_stateFull As String = String.Empty
    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get
        Set(ByVal Value As String)
            If m_stateFull <> Value Then hasChanged = True
            m_stateFull = Value
            NotifyPropertyChanged("stateFull")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    ''' <summary>
    ''' Zip is text, so leading zeros survive the round trip through the quoted SQL value.
    ''' </summary>
    Private m_zip As String = String.Empty
    Public Property zip() As String
        Get
            Return m_zip
        End Get
        Set(ByVal Value As String)
            If m_zip <> Value Then hasChanged = True
            m_zip = Value
            NotifyPropertyChanged("zip")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    ''' <summary>
    ''' County appears only in AddressString, where it is followed by the word " County". The
    ''' address blocks and CityStateZip leave it out.
    ''' </summary>
    Private m_county As String = String.Empty
    Public Property county() As String
        Get
            Return m_county
        End Get
        Set(ByVal Value As String)
            If m_county <> Value Then hasChanged = True
            m_county = Value
            NotifyPropertyChanged("county")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property
    ''' <summary>
    ''' Phone is copied into most ConvertTo targets, as homePhone, home_phone or phone depending on
    ''' the target type.
    ''' </summary>
    Private m_phone As String = String.Empty
    Public Property phone() As String
        Get
            Return m_phone
        End Get
        Set(ByVal Value As String)
            If m_phone <> Value Then hasChanged = True
            m_phone = Value
            NotifyPropertyChanged("phone")
        End Set
    End Property
    Private m_fax As String = String.Empty
    Public Property fax() As String
        Get
            Return m_fax
        End Get
        Set(ByVal Value As String)
            If m_fax <> Value Then hasChanged = True
            m_fax = Value
            NotifyPropertyChanged("fax")
        End Set
    End Property
    Private m_email As String = String.Empty
    Public Property email() As String
        Get
            Return m_email
        End Get
        Set(ByVal Value As String)
            If m_email <> Value Then hasChanged = True
            m_email = Value
            NotifyPropertyChanged("email")
        End Set
    End Property

    ''' <summary>
    ''' Stored and persisted as text. ConvertTo copies it to every target except the probate person
    ''' and the workers' compensation organisation types.
    ''' </summary>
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

    ''' <summary>
    ''' dob is kept as text, and dob_day, dob_month, dob_year and age parse it on each read. The
    ''' setter also notifies age so a bound age display updates.
    ''' </summary>
    Private m_dob As String = String.Empty
    Public Property dob() As String
        Get
            Return m_dob
        End Get
        Set(ByVal Value As String)
            If m_dob <> Value Then hasChanged = True
            m_dob = Value
            NotifyPropertyChanged("dob")
            NotifyPropertyChanged("age")
        End Set
    End Property
    ''' <summary>
    ''' IsDate and CDate parse with the current culture's date rules, so "3/15/1980" gives day "15"
    ''' only where the month comes first. Empty or unparseable text gives an empty string instead of
    ''' an exception.
    ''' </summary>
    Public ReadOnly Property dob_day() As String
        Get
            If IsDate(dob) Then
                Return CStr(CDate(dob).Day)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same parsing as dob_day. Under a month-first culture, "3/15/1980" gives "3", with no leading
    ''' zero because CStr formats the integer.
    ''' </summary>
    Public ReadOnly Property dob_month() As String
        Get
            If IsDate(dob) Then
                Return CStr(CDate(dob).Month)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same parsing as dob_day. Under the example above it gives "1980".
    ''' </summary>
    Public ReadOnly Property dob_year() As String
        Get
            If IsDate(dob) Then
                Return CStr(CDate(dob).Year)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stored and persisted as free text. No other property here reads it.
    ''' </summary>
    Private m_pob As String = String.Empty
    Public Property pob() As String
        Get
            Return m_pob
        End Get
        Set(ByVal Value As String)
            If m_pob <> Value Then hasChanged = True
            m_pob = Value
            NotifyPropertyChanged("pob")
        End Set
    End Property
    ''' <summary>
    ''' Recomputed from dob and today's date on every read, so the value changes over time without
    ''' any setter firing. Text that is not a date gives an empty string.
    ''' </summary>
    Public ReadOnly Property age() As String
        Get
            If IsDate(dob) Then
                ' Counts birthdays passed, so leap days do not shift the result. A future dob
                ' gives 0 or a negative count of years.
                Return CStr(WholeYears(CDate(dob), Date.Today))
            Else : Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Starts as "-1", which GenderString shows as "N/A" until a code is set. The code is persisted
    ''' as text in the Gender column.
    ''' </summary>
    Private m_gender As String = "-1"
    Public Property gender() As String
        Get
            Return m_gender
        End Get
        Set(ByVal Value As String)
            If m_gender <> Value Then hasChanged = True
            m_gender = Value
            NotifyPropertyChanged("gender")
            NotifyPropertyChanged("GenderString")
        End Set
    End Property
    Public ReadOnly Property GenderString() As String
        Get
            ' Only the exact strings "0" and "1" map to a word. Any other code, including the
            ' default "-1" and an empty string, falls to "N/A".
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
    ''' The role of the party in the case. The two-argument GetParties overload filters on it, and
    ''' ConvertTo passes it as role to CommonParty.
    ''' </summary>
    Private m_PositionInCase As String = String.Empty
    Public Property positionInCase() As String
        Get
            Return m_PositionInCase
        End Get
        Set(ByVal Value As String)
            If m_PositionInCase <> Value Then hasChanged = True
            m_PositionInCase = Value
            NotifyPropertyChanged("positionInCase")
        End Set
    End Property

    ''' <summary>
    ''' custom1 to custom4 are free-text fields that are only stored, loaded and persisted.
    ''' </summary>
    Private m_custom1 As String = String.Empty
    Public Property custom1() As String
        Get
            Return m_custom1
        End Get
        Set(ByVal Value As String)
            If m_custom1 <> Value Then hasChanged = True
            m_custom1 = Value
            NotifyPropertyChanged("custom1")
        End Set
    End Property

    Private m_custom2 As String = String.Empty
    Public Property custom2() As String
        Get
            Return m_custom2
        End Get
        Set(ByVal Value As String)
            If m_custom2 <> Value Then hasChanged = True
            m_custom2 = Value
            NotifyPropertyChanged("custom2")
        End Set
    End Property

    Private m_custom3 As String = String.Empty
    Public Property custom3() As String
        Get
            Return m_custom3
        End Get
        Set(ByVal Value As String)
            If m_custom3 <> Value Then hasChanged = True
            m_custom3 = Value
            NotifyPropertyChanged("custom3")
        End Set
    End Property

    Private m_custom4 As String = String.Empty
    Public Property custom4() As String
        Get
            Return m_custom4
        End Get
        Set(ByVal Value As String)
            If m_custom4 <> Value Then hasChanged = True
            m_custom4 = Value
            NotifyPropertyChanged("custom4")
        End Set
    End Property

    ''' <summary>
    ''' custom5 holds the attorney reference that every AttorneyDisplay property resolves. Those
    ''' getters may overwrite it with the case's ocReference.
    ''' </summary>
    Private m_custom5 As String = String.Empty
    Public Property custom5() As String
        Get
            Return m_custom5
        End Get
        Set(ByVal Value As String)
            If m_custom5 <> Value Then hasChanged = True
            m_custom5 = Value
            NotifyPropertyChanged("custom5")
        End Set
    End Property

    ''' <summary>
    ''' Joins the non-empty parts with ", " and puts the zip after a single space. For example, "10
    ''' Elm St", city "Ashford", county "Essex", state "MA" and zip "01234" give "10 Elm St,
    ''' Ashford, Essex County, MA 01234".
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(address1) Then tempString.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(city)
            End If
            If Not String.IsNullOrEmpty(county) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(county)
                ' The suffix is added to any non-empty county, so a value that already ends in
                ' "County" is printed with the word twice.
                tempString.Append(" County")
            End If
            If Not String.IsNullOrEmpty(state) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' The zip is separated by a space rather than a comma. With only a zip present,
                ' nothing precedes it.
                If tempString.Length > 0 Then tempString.Append(" ")
                tempString.Append(zip)
            End If
            Return tempString.ToString
        End Get
    End Property

    ''' <summary>
    ''' If custom5 names an attorney of the firm, this returns that attorney's name. Otherwise it
    ''' looks up opposing counsel by custom5 and, when that finds nothing, by the case's
    ''' ocReference. A counsel that is never found yields the name of the object the failed lookup
    ''' returned.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayName() As String
        Get
            If Attorney.IsAttorneyInMyFirm(custom5) Then
                ' Opposing counsel is an attorney in my firm. Get the name of the attorney.
                Return Attorney.GetAttorney(custom5).fullName
            Else
                ' Opposing counsel is someone else. Get the name of the other attorney.
                Dim otherAttorney As New OpposingCounsel
                ' The lookup result replaces the object constructed on the line above, so only the
                ' returned counsel's fields count.
                otherAttorney = OpposingCounsel.GetOpposingCounsel(custom5)
                ' -=-=-=- BEGIN PATCH 1.3.8.04 -=-=-=-
                Dim theCase As New TLCase
                ' The case is loaded only when the custom5 lookup returned a counsel with id 0,
                ' which the code takes as not found.
                If otherAttorney.id = 0 Then
                    theCase = TLCase.GetCase(caseReference)
                End If
                ' The fallback runs only when nothing was found by custom5 and the case carries a
                ' non-empty counsel reference.
                If otherAttorney.id = 0 And theCase.ocReference.Length > 0 Then
                    otherAttorney = OpposingCounsel.GetOpposingCounsel(theCase.ocReference)
                    If otherAttorney.id <> 0 Then
                        ' The assignment goes through the custom5 setter, so simply reading this
                        ' display property can set hasChanged and raise PropertyChanged. A later
                        ' Save then stores the resolved reference.
                        custom5 = theCase.ocReference
                    End If
                End If
                ' -=-=-=- END PATCH 1.3.8.04 -=-=-=-
                Return otherAttorney.fullName
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a multi-line block separated by Chr(11), the vertical-tab control character. Street
    ''' lines and the city each start a line, the state joins the city with ", ", and the zip
    ''' follows with a space. "10 Elm St", "Ashford", "MA", "01234" gives "10 Elm St", a separator,
    ''' then "Ashford, MA 01234".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(address1) Then tempString.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If tempString.Length > 0 Then tempString.Append(Chr(11))
                tempString.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tempString.Length > 0 Then tempString.Append(Chr(11))
                tempString.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' With no city, the state starts its own line, unless the block is still empty.
                If Not String.IsNullOrEmpty(city) Then
                    tempString.Append(", ")
                ElseIf tempString.Length > 0 Then
                    tempString.Append(Chr(11))
                End If
                tempString.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' The zip shares the city/state line when either is present. With only street
                ' lines before it, the zip goes on a new line.
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
                    tempString.Append(" ")
                ElseIf tempString.Length > 0 Then
                    tempString.Append(Chr(11))
                End If
                tempString.Append(zip)
            End If
            Return tempString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Same layout rules as AddressBlock, applied to the employer fields.
    ''' </summary>
    Public ReadOnly Property EmployerAddressBlock() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(employerAddress1) Then tempString.Append(employerAddress1)
            If Not String.IsNullOrEmpty(employerAddress2) Then
                If tempString.Length > 0 Then tempString.Append(Chr(11))
                tempString.Append(employerAddress2)
            End If
            If Not String.IsNullOrEmpty(employerCity) Then
                If tempString.Length > 0 Then tempString.Append(Chr(11))
                tempString.Append(employerCity)
            End If
            If Not String.IsNullOrEmpty(employerState) Then
                If Not String.IsNullOrEmpty(employerCity) Then
                    tempString.Append(", ")
                ElseIf tempString.Length > 0 Then
                    tempString.Append(Chr(11))
                End If
                tempString.Append(employerState)
            End If
            If Not String.IsNullOrEmpty(employerZip) Then
                If Not String.IsNullOrEmpty(employerCity) Or Not String.IsNullOrEmpty(employerState) Then
                    tempString.Append(" ")
                ElseIf tempString.Length > 0 Then
                    tempString.Append(Chr(11))
                End If
                tempString.Append(employerZip)
            End If
            Return tempString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Joins the two street lines with ", " only when both are non-empty. Both must be non-Nothing,
    ''' because address2.Length is read directly. "10 Elm St" and "Apt 2" give "10 Elm St, Apt 2",
    ''' and an empty first line gives just the second.
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            tempString.Append(address1)
            If tempString.Length > 0 AndAlso address2.Length > 0 Then
                tempString.Append(", ")
            End If
            tempString.Append(address2)
            Return tempString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Same joining as StreetAddress, applied to the two employer street lines, which must likewise
    ''' be non-Nothing.
    ''' </summary>
    Public ReadOnly Property EmployerStreetAddress() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            tempString.Append(employerAddress1)
            If tempString.Length > 0 AndAlso employerAddress2.Length > 0 Then
                tempString.Append(", ")
            End If
            tempString.Append(employerAddress2)
            Return tempString.ToString
        End Get
    End Property
    ''' <summary>
    ''' Joins city and state with ", " and adds the zip after a space, skipping empty parts.
    ''' "Ashford", "MA", "01234" gives "Ashford, MA 01234", and only a zip gives "01234".
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(city) Then tempString.Append(city)
            If Not String.IsNullOrEmpty(state) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If tempString.Length > 0 Then tempString.Append(" ")
                tempString.Append(zip)
            End If
            Return tempString.ToString
        End Get
    End Property

    ''' <summary>
    ''' Returns the firm's AddressString when custom5 names an attorney of the firm. Otherwise it
    ''' resolves opposing counsel with the same case fallback, and the same write-back to custom5,
    ''' as AttorneyDisplayName.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayAddress() As String
        Get
            If Attorney.IsAttorneyInMyFirm(custom5) Then
                ' Opposing counsel is an attorney in my firm. Get the address of the firm.
                Return FirmInfo.GetFirm.AddressString
            Else
                ' Opposing counsel is someone else. Get the address of the other attorney.
                Dim otherAttorney As New OpposingCounsel
                otherAttorney = OpposingCounsel.GetOpposingCounsel(custom5)
                ' -=-=-=- BEGIN PATCH 1.3.8.04 -=-=-=-
                Dim theCase As New TLCase
                If otherAttorney.id = 0 Then
                    theCase = TLCase.GetCase(caseReference)
                End If
                If otherAttorney.id = 0 And theCase.ocReference.Length > 0 Then
                    otherAttorney = OpposingCounsel.GetOpposingCounsel(theCase.ocReference)
                    If otherAttorney.id <> 0 Then
                        custom5 = theCase.ocReference
                    End If
                End If
                ' -=-=-=- END PATCH 1.3.8.04 -=-=-=-
                Return otherAttorney.AddressString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the firm's phone for an attorney of the firm, or the resolved opposing counsel's
    ''' phone. The same case fallback and write-back to custom5 apply.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayPhone() As String
        Get
            If Attorney.IsAttorneyInMyFirm(custom5) Then
                ' Opposing counsel is an attorney in my firm. Get the phone no of the firm.
                Return FirmInfo.GetFirm.phone
            Else
                ' Opposing counsel is someone else. Get the phone no of the other attorney.
                Dim otherAttorney As New OpposingCounsel
                otherAttorney = OpposingCounsel.GetOpposingCounsel(custom5)
                ' -=-=-=- BEGIN PATCH 1.3.8.04 -=-=-=-
                Dim theCase As New TLCase
                If otherAttorney.id = 0 Then
                    theCase = TLCase.GetCase(caseReference)
                End If
                If otherAttorney.id = 0 And theCase.ocReference.Length > 0 Then
                    otherAttorney = OpposingCounsel.GetOpposingCounsel(theCase.ocReference)
                    If otherAttorney.id <> 0 Then
                        custom5 = theCase.ocReference
                    End If
                End If
                ' -=-=-=- END PATCH 1.3.8.04 -=-=-=-
                Return otherAttorney.phone
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the firm's fax for an attorney of the firm, or the resolved opposing counsel's fax.
    ''' The same case fallback and write-back to custom5 apply.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayFax() As String
        Get
            If Attorney.IsAttorneyInMyFirm(custom5) Then
                ' Opposing counsel is an attorney in my firm. Get the fax of the firm.
                Return FirmInfo.GetFirm.fax
            Else
                ' Opposing counsel is someone else. Get the fax of the other attorney.
                Dim otherAttorney As New OpposingCounsel
                otherAttorney = OpposingCounsel.GetOpposingCounsel(custom5)
                ' -=-=-=- BEGIN PATCH 1.3.8.04 -=-=-=-
                Dim theCase As New TLCase
                If otherAttorney.id = 0 Then
                    theCase = TLCase.GetCase(caseReference)
                End If
                If otherAttorney.id = 0 And theCase.ocReference.Length > 0 Then
                    otherAttorney = OpposingCounsel.GetOpposingCounsel(theCase.ocReference)
                    If otherAttorney.id <> 0 Then
                        custom5 = theCase.ocReference
                    End If
                End If
                ' -=-=-=- END PATCH 1.3.8.04 -=-=-=-
                Return otherAttorney.fax
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike phone and fax, the firm branch returns the individual attorney's email rather than
    ''' the firm's. The opposing-counsel branch uses the same fallback as the other display
    ''' properties.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayEmail() As String
        Get
            If Attorney.IsAttorneyInMyFirm(custom5) Then
                ' Opposing counsel is an attorney in my firm. Get the email of the attorney.
                Return Attorney.GetAttorney(custom5).email
            Else
                ' Opposing counsel is someone else. Get the email of the other attorney.
                Dim otherAttorney As New OpposingCounsel
                otherAttorney = OpposingCounsel.GetOpposingCounsel(custom5)
                ' -=-=-=- BEGIN PATCH 1.3.8.04 -=-=-=-
                Dim theCase As New TLCase
                If otherAttorney.id = 0 Then
                    theCase = TLCase.GetCase(caseReference)
                End If
                If otherAttorney.id = 0 And theCase.ocReference.Length > 0 Then
                    otherAttorney = OpposingCounsel.GetOpposingCounsel(theCase.ocReference)
                    If otherAttorney.id <> 0 Then
                        custom5 = theCase.ocReference
                    End If
                End If
                ' -=-=-=- END PATCH 1.3.8.04 -=-=-=-
                Return otherAttorney.email
            End If
        End Get
    End Property
    ''' <summary>
    ''' The employer name is stored and persisted only. It is not part of either employer address
    ''' string.
    ''' </summary>
    Private m_employerName As String = String.Empty
    Public Property employerName() As String
        Get
            Return m_employerName
        End Get
        Set(ByVal Value As String)
            If m_employerName <> Value Then hasChanged = True
            m_employerName = Value
            NotifyPropertyChanged("employerName")
        End Set
    End Property
    ''' <summary>
    ''' Each employer address setter notifies EmployerAddressString. EmployerAddressBlock and
    ''' EmployerStreetAddress are computed on every read.
    ''' </summary>
    Private m_employerAddress1 As String = String.Empty
    Public Property employerAddress1() As String
        Get
            Return m_employerAddress1
        End Get
        Set(ByVal Value As String)
            If m_employerAddress1 <> Value Then hasChanged = True
            m_employerAddress1 = Value
            NotifyPropertyChanged("employerAddress1")
            NotifyPropertyChanged("EmployerAddressString")
        End Set
    End Property
    Private m_employerAddress2 As String = String.Empty
    Public Property employerAddress2() As String
        Get
            Return m_employerAddress2
        End Get
        Set(ByVal Value As String)
            If m_employerAddress2 <> Value Then hasChanged = True
            m_employerAddress2 = Value
            NotifyPropertyChanged("employerAddress2")
            NotifyPropertyChanged("EmployerAddressString")
        End Set
    End Property
    Private m_employerCity As String = String.Empty
    Public Property employerCity() As String
        Get
            Return m_employerCity
        End Get
        Set(ByVal Value As String)
            If m_employerCity <> Value Then hasChanged = True
            m_employerCity = Value
            NotifyPropertyChanged("employerCity")
            NotifyPropertyChanged("EmployerAddressString")
        End Set
    End Property
    Private m_employerState As String = String.Empty
    Public Property employerState() As String
        Get
            Return m_employerState
        End Get
        Set(ByVal Value As String)
            If m_employerState <> Value Then hasChanged = True
            m_employerState = Value
            NotifyPropertyChanged("employerState")
            NotifyPropertyChanged("EmployerAddressString")
        End Set
    End Property
    ''' <summary>
    ''' Like stateFull, this is persisted but not read by the employer address strings.
    ''' </summary>
    Private m_employerStateFull As String = String.Empty
    Public Property employerStateFull() As String
        Get
            Return m_employerStateFull
        End Get
        Set(ByVal Value As String)
            If m_employerStateFull <> Value Then hasChanged = True
            m_employerStateFull = Value
            NotifyPropertyChanged("employerStateFull")
            NotifyPropertyChanged("EmployerAddressString")
        End Set
    End Property
    Private m_employerZip As String = String.Empty
    Public Property employerZip() As String
        Get
            Return m_employerZip
        End Get
        Set(ByVal Value As String)
            If m_employerZip <> Value Then hasChanged = True
            m_employerZip = Value
            NotifyPropertyChanged("employerZip")
            NotifyPropertyChanged("EmployerAddressString")
        End Set
    End Property

    Private m_employerPhone As String = String.Empty
    Public Property employerPhone() As String
        Get
            Return m_employerPhone
        End Get
        Set(ByVal Value As String)
            If m_employerPhone <> Value Then hasChanged = True
            m_employerPhone = Value
            NotifyPropertyChanged("employerPhone")
        End Set
    End Property

    ''' <summary>
    ''' Same joining rules as AddressString, without a county part. "5 Mill Rd", "Ashford", "MA",
    ''' "01234" gives "5 Mill Rd, Ashford, MA 01234".
    ''' </summary>
    Public ReadOnly Property EmployerAddressString() As String
        Get
            Dim tempString As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(employerAddress1) Then tempString.Append(employerAddress1)
            If Not String.IsNullOrEmpty(employerAddress2) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(employerAddress2)
            End If
            If Not String.IsNullOrEmpty(employerCity) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(employerCity)
            End If
            If Not String.IsNullOrEmpty(employerState) Then
                If tempString.Length > 0 Then tempString.Append(", ")
                tempString.Append(employerState)
            End If
            If Not String.IsNullOrEmpty(employerZip) Then
                If tempString.Length > 0 Then tempString.Append(" ")
                tempString.Append(employerZip)
            End If
            Return tempString.ToString
        End Get
    End Property
    ''' <summary>
    ''' MemberwiseClone copies every field, including the backing delegate of PropertyChanged. The
    ''' copy therefore notifies the same subscribers as the original, and both copies share the same
    ''' id, so saving either one updates the same row.
    ''' </summary>
    Public Function ShallowCopy() As Party
        Return DirectCast(MemberwiseClone(), Party)
    End Function

    ''' <summary>
    ''' Two parties are equal when they have the exact same runtime type, equal hash codes and equal
    ''' values for every public instance property declared in Party.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Everything.Equals(Nothing) should always return false.
        If obj Is Nothing Then Return False

        ' Only a Party can be equal to another Party.
        If Not Me.GetType.Equals(obj.GetType) Then Return False

        ' If their hashcodes differ, they are definitely unequal.
        Dim myHashCode As Integer = Me.GetHashCode
        ' The cheap hash comparison rejects most unequal pairs before reflection runs. It relies
        ' on GetHashCode below, which combines id and fullName.
        Dim objHashCode As Integer = obj.GetHashCode
        If Not myHashCode.Equals(objHashCode) Then Return False

        Dim objType As Type = Me.GetType
        Dim itemType As Type = obj.GetType
        ' DeclaredOnly limits the set to properties declared in Party, which includes hasChanged
        ' and the read-only computed ones. Reading the AttorneyDisplay properties here performs
        ' their lookups and may rewrite custom5.
        Dim myProperties As PropertyInfo() = objType.GetProperties(BindingFlags.Instance Or _
           BindingFlags.Public Or BindingFlags.DeclaredOnly)
        Dim resultOfAnd As Boolean = False
        For Each objP As PropertyInfo In myProperties
            ' Because the types were checked to be identical, GetProperty by name always finds the
            ' matching property on obj.
            Dim objPItem As PropertyInfo = itemType.GetProperty(objP.Name)
            Dim objPValue As Object = objP.GetValue(Me, Nothing)
            Dim objPIValue As Object = objPItem.GetValue(obj, Nothing)
            ' Objects are only equal if all of their properties are equal
            If Not (objPValue Is Nothing Or objPIValue Is Nothing) Then
                resultOfAnd = objPValue.Equals(objPIValue)
            ElseIf (objPValue Is Nothing And objPIValue Is Nothing) Then
                ' Both are equal if they are both nothing
                resultOfAnd = True
            Else
                resultOfAnd = False
            End If
            ' The loop stops at the first differing property, so resultOfAnd then holds False.
            If Not resultOfAnd Then Exit For
        Next
        Return resultOfAnd
    End Function

    ''' <summary>
    ''' Combines the id and the composed full name with XOR. Reading fullName may update the cached
    ''' name and set hasChanged, and any change to id or the name parts changes the hash of an
    ''' instance already stored in a hashed collection.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.id.GetHashCode Xor Me.fullName.GetHashCode
    End Function

    ''' <summary>
    ''' A party displays as its composed full name, or as an empty string when it has no name parts
    ''' and no explicit full name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return fullName
    End Function

    ''' <summary>
    ''' Removes the row whose id matches this instance. The in-memory object keeps its fields and id
    ''' afterwards.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        dbConnect()
        ' The scope commits only if Complete runs. If the command throws, Complete is skipped,
        ' disposal rolls the scope back, and the exception leaves before dbDisconnect.
        Using theScope As New Transactions.TransactionScope
            Using deleteComm As DbCommand = NewCommand("DELETE FROM [ClientInfo] WHERE id=" & id)
                Try
                    deleteComm.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' The original error is logged, then rethrown as a DataException that carries
                    ' the command text and keeps the original as InnerException.
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & deleteComm.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            theScope.Complete()
        End Using
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' Updates the row with this id if one exists, otherwise inserts a new row and takes the id the
    ''' database assigned.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        dbConnect()
        ' If dbConnect did not leave the connection open, nothing is written and no error is
        ' raised.
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using theScope As New Transactions.TransactionScope
                Dim isExistingEntry As Boolean
                ' A party that has never been saved keeps id 0, so this check normally finds no
                ' row and the insert path runs.
                Using existComm As DbCommand = NewCommand("SELECT id FROM [ClientInfo] WHERE id=" & id)
                    Try
                        Using r As DbDataReader = existComm.ExecuteReader
                            isExistingEntry = r.HasRows
                            r.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using
                ' An existing row is overwritten with every column from MakeUpdateQuery, whether
                ' or not hasChanged is set.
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
                    Using saveComm As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            saveComm.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & saveComm.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' The new id is read right after the insert, on the same connection and inside
                    ' the same scope, so it refers to the row just written.
                    Using idComm As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' Assigning id goes through its setter, which sets hasChanged and
                            ' raises PropertyChanged("id").
                            id = CLng(idComm.ExecuteScalar)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Both the existence check and the write commit together here. An exception on
                ' either path skips this line.
                theScope.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' Always inserts, even when this instance already has a row. On success the object points to
    ''' the new row and leaves the old row unchanged, which makes this the way to duplicate a party.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using theScope As New Transactions.TransactionScope
                Using saveComm As DbCommand = NewCommand(MakeInsertQuery)
                    Try
                        saveComm.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & saveComm.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                Using idComm As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        ' As in Save, the id read here replaces the instance's old id through the
                        ' setter.
                        id = CLng(idComm.ExecuteScalar)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                    End Try
                End Using
                theScope.Complete()
            End Using
        End If
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' Raised by every data setter, sometimes twice, once for the field itself and once for a
    ''' dependent display property such as fullName or AddressString.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so setters work the same with or
    ''' without bindings.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Each If tests one exact target type and returns a new object carrying the fields that type
    ''' accepts. Fields a target does not list keep that target's defaults. Asking for Party returns
    ''' this same instance, not a copy.
    ''' </summary>
    Public Function ConvertTo(ByVal theType As Type) As Object Implements ICommonParty.ConvertTo
        If theType Is GetType(Party) Then Return Me
        If theType Is GetType(TeldaRia.Criminal.MA.Person) Then
            Return New Criminal.MA.Person With _
                   {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .nameFML = Me.fullName, .address1 = Me.address1, _
                    .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, _
                    .zip = Me.zip, .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .homePhone = Me.phone}

        End If
        If theType Is GetType(Child) Then Return New Child With _
            {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fullName = Me.fullName, _
             .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, _
             .zip = Me.zip, .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender}
        ' CInt throws an OverflowException for a caseReference outside the Integer range.
        ' SourceObject keeps a reference back to this Party on the converted object.
        If theType Is GetType(TeldaRia.TLCommon.CommonParty) Then Return New TeldaRia.TLCommon.CommonParty With _
           {.case_id = CInt(Me.caseReference), .role = Me.positionInCase, .firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, _
            .nameFML = Me.fullName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, _
            .county = Me.county, .zip = Me.zip, .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .home_phone = Me.phone, .email = Me.email, .SourceObject = Me}
        If theType Is GetType(TeldaRia.GenLit.MA.Person) Then Return New TeldaRia.GenLit.MA.Person With _
             {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fullName, .address1 = Me.address1, _
             .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, _
             .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        If theType Is GetType(TeldaRia.PersonalInjury.MA.Person) Then Return New TeldaRia.PersonalInjury.MA.Person With _
             {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fullName, .address1 = Me.address1, _
             .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, _
             .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        If theType Is GetType(TeldaRia.Probate.Common.Person) Then Return New TeldaRia.Probate.Common.Person With _
             {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fullName, .address1 = Me.address1, _
             .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, _
             .dob = Me.dob, .gender = Me.gender, .phone = Me.phone}
        If theType Is GetType(TeldaRia.RealEstate.Common.Person) Then Return New TeldaRia.RealEstate.Common.Person With _
            {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .fml = Me.fullName, .address1 = Me.address1, _
             .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip, _
             .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone, .email = Me.email}
        If theType Is GetType(TeldaRia.WorkersComp.MA.Employee) Then Return New TeldaRia.WorkersComp.MA.Employee With _
            {.firstName = Me.firstName, .middleName = Me.middleName, .lastName = Me.lastName, .nameFML = Me.fullName, .address1 = Me.address1, _
             .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, _
             .ssn = Me.ssn, .dob = Me.dob, .gender = Me.gender, .phone = Me.phone}
        ' The workers' compensation organisation types receive the composed full name as their
        ' name plus the address and phone fields. They do not receive county, ssn or dob.
        If theType Is GetType(TeldaRia.WorkersComp.MA.Employer) Then
            Dim convertedEmployer As New WorkersComp.MA.Employer With {.name = Me.firstName}
            convertedEmployer.name = Me.fullName
            convertedEmployer.address1 = Me.address1
            convertedEmployer.address2 = Me.address2
            convertedEmployer.city = Me.city
            convertedEmployer.state = Me.state
            convertedEmployer.stateFull = Me.stateFull
            convertedEmployer.zip = Me.zip
            convertedEmployer.phone = Me.phone
            Return convertedEmployer
        End If

        If theType Is GetType(TeldaRia.WorkersComp.MA.Insurer) Then
            Dim convertedInsurer As New WorkersComp.MA.Insurer With {.name = Me.firstName}
            convertedInsurer.name = Me.fullName
            convertedInsurer.address1 = Me.address1
            convertedInsurer.address2 = Me.address2
            convertedInsurer.city = Me.city
            convertedInsurer.state = Me.state
            convertedInsurer.stateFull = Me.stateFull
            convertedInsurer.zip = Me.zip
            convertedInsurer.phone = Me.phone
            Return convertedInsurer
        End If
        If theType Is GetType(TeldaRia.WorkersComp.MA.ThirdParty) Then
            Dim convertedThirdParty As New WorkersComp.MA.ThirdParty With {.name = Me.firstName}
            convertedThirdParty.name = Me.fullName
            convertedThirdParty.address1 = Me.address1
            convertedThirdParty.address2 = Me.address2
            convertedThirdParty.city = Me.city
            convertedThirdParty.state = Me.state
            convertedThirdParty.stateFull = Me.stateFull
            convertedThirdParty.zip = Me.zip
            convertedThirdParty.phone = Me.phone
            Return convertedThirdParty
        End If
        If theType Is GetType(TeldaRia.WorkersComp.MA.ThirdPartyInsurer) Then
            Dim convertedInsurer As New WorkersComp.MA.ThirdPartyInsurer With {.name = Me.firstName}
            convertedInsurer.name = Me.fullName
            convertedInsurer.address1 = Me.address1
            convertedInsurer.address2 = Me.address2
            convertedInsurer.city = Me.city
            convertedInsurer.state = Me.state
            convertedInsurer.stateFull = Me.stateFull
            convertedInsurer.zip = Me.zip
            convertedInsurer.phone = Me.phone
            Return convertedInsurer
        End If
        If theType Is GetType(TeldaRia.WorkersComp.MA.VocationalRehabilitation) Then
            Dim convertedInsurer As New WorkersComp.MA.VocationalRehabilitation With {.name = Me.firstName}
            convertedInsurer.name = Me.fullName
            convertedInsurer.address1 = Me.address1
            convertedInsurer.address2 = Me.address2
            convertedInsurer.city = Me.city
            convertedInsurer.state = Me.state
            convertedInsurer.stateFull = Me.stateFull
            convertedInsurer.zip = Me.zip
            convertedInsurer.phone = Me.phone
            Return convertedInsurer
        End If

        ' Only the composed name and ssn carry over to consultation data.
        If theType Is GetType(ConsultationData) Then _
            Return New ConsultationData With {.name = Me.fullName, .ssn = Me.ssn}
        ' This final test decides the error case: any type not matched by an earlier If reaches
        ' the Else and gets an InvalidCastException naming both types.
        If theType Is GetType(TeldaRia.Corporate.MA.Party) Then
            Return New Corporate.MA.Party With _
                        {.fullName = Me.fullName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, _
                         .stateFull = Me.stateFull, .county = Me.county, .zip = Me.zip}
        Else
            Throw New InvalidCastException("Object of type " & Me.GetType.Name & _
                                           " cannot be converted to " & theType.Name & ".")
        End If
    End Function

    ''' <summary>
    ''' The column list and the value list must stay in the same order, field for field. id is left
    ''' out so the database assigns it, caseReference is written as a bare number, and every text
    ''' value goes through QuoteStringSQL. Reading fullName here stores the composed name before it
    ''' is written.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [ClientInfo] (CaseReference, FullName, FirstName, MiddleName, LastName, MaidenName, Address1, Address2, City, State, StateFull, Zip, County, Phone, SSN, dob, pob, Email, fax, Gender, PositionInCase, custom1, custom2, custom3, custom4, custom5, EmployerName, EmployerAddress1, EmployerAddress2, EmployerCity, EmployerState, EmployerStateFull, EmployerZip, EmployerPhone) VALUES (" & _
            caseReference & ", " & _
            QuoteStringSQL(fullName) & ", " & _
            QuoteStringSQL(firstName) & ", " & _
            QuoteStringSQL(middleName) & ", " & _
            QuoteStringSQL(lastName) & ", " & _
            QuoteStringSQL(maidenName) & ", " & _
            QuoteStringSQL(address1) & ", " & _
            QuoteStringSQL(address2) & ", " & _
            QuoteStringSQL(city) & ", " & _
            QuoteStringSQL(state) & ", " & _
            QuoteStringSQL(stateFull) & ", " & _
            QuoteStringSQL(zip) & ", " & _
            QuoteStringSQL(county) & ", " & _
            QuoteStringSQL(phone) & ", " & _
            QuoteStringSQL(ssn) & ", " & _
            QuoteStringSQL(dob) & ", " & _
            QuoteStringSQL(pob) & ", " & _
            QuoteStringSQL(email) & ", " & _
            QuoteStringSQL(fax) & ", " & _
            QuoteStringSQL(gender) & ", " & _
            QuoteStringSQL(positionInCase) & ", " & _
            QuoteStringSQL(custom1) & ", " & _
            QuoteStringSQL(custom2) & ", " & _
            QuoteStringSQL(custom3) & ", " & _
            QuoteStringSQL(custom4) & ", " & _
            QuoteStringSQL(custom5) & ", " & _
            QuoteStringSQL(employerName) & ", " & _
            QuoteStringSQL(employerAddress1) & ", " & _
            QuoteStringSQL(employerAddress2) & ", " & _
            QuoteStringSQL(employerCity) & ", " & _
            QuoteStringSQL(employerState) & ", " & _
            QuoteStringSQL(employerStateFull) & ", " & _
            QuoteStringSQL(employerZip) & ", " & _
            QuoteStringSQL(employerPhone) & _
            ")"
    End Function
    ''' <summary>
    ''' Writes every column for the row matching id. Adding a property to the table means extending
    ''' this method, MakeInsertQuery and LoadData together.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [ClientInfo] SET " & _
            "CaseReference=" & caseReference & ", " & _
            "FullName=" & QuoteStringSQL(fullName) & ", " & _
            "FirstName=" & QuoteStringSQL(firstName) & ", " & _
            "MiddleName=" & QuoteStringSQL(middleName) & ", " & _
            "LastName=" & QuoteStringSQL(lastName) & ", " & _
            "MaidenName=" & QuoteStringSQL(maidenName) & ", " & _
            "Address1=" & QuoteStringSQL(address1) & ", " & _
            "Address2=" & QuoteStringSQL(address2) & ", " & _
            "City=" & QuoteStringSQL(city) & ", " & _
            "State=" & QuoteStringSQL(state) & ", " & _
            "StateFull=" & QuoteStringSQL(stateFull) & ", " & _
            "Zip=" & QuoteStringSQL(zip) & ", " & _
            "County=" & QuoteStringSQL(county) & ", " & _
            "Phone=" & QuoteStringSQL(phone) & ", " & _
            "SSN=" & QuoteStringSQL(ssn) & ", " & _
            "dob=" & QuoteStringSQL(dob) & ", " & _
            "pob=" & QuoteStringSQL(pob) & ", " & _
            "Email=" & QuoteStringSQL(email) & ", " & _
            "fax=" & QuoteStringSQL(fax) & ", " & _
            "Gender=" & QuoteStringSQL(gender) & ", " & _
            "PositionInCase=" & QuoteStringSQL(positionInCase) & ", " & _
            "custom1=" & QuoteStringSQL(custom1) & ", " & _
            "custom2=" & QuoteStringSQL(custom2) & ", " & _
            "custom3=" & QuoteStringSQL(custom3) & ", " & _
            "custom4=" & QuoteStringSQL(custom4) & ", " & _
            "custom5=" & QuoteStringSQL(custom5) & _
            ", EmployerName=" & QuoteStringSQL(employerName) & _
            ", EmployerAddress1=" & QuoteStringSQL(employerAddress1) & _
            ", EmployerAddress2=" & QuoteStringSQL(employerAddress2) & _
            ", EmployerCity=" & QuoteStringSQL(employerCity) & _
            ", EmployerState=" & QuoteStringSQL(employerState) & _
            ", EmployerStateFull=" & QuoteStringSQL(employerStateFull) & _
            ", EmployerZip=" & QuoteStringSQL(employerZip) & _
            ", EmployerPhone=" & QuoteStringSQL(employerPhone) & _
            " WHERE id=" & id
    End Function
    ''' <summary>
    ''' Builds a Party from the row the reader is currently on. It does not advance the reader, and
    ''' every column name read here must exist in the result set.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Party
        Dim newParty As New Party
        With newParty
            ' A DBNull column leaves the field at its default: 0 for the numbers, an empty string
            ' for text and "-1" for gender.
            If Not IsDBNull(theData("id")) Then .id = CLng(theData("id"))
            If Not IsDBNull(theData("CaseReference")) Then .caseReference = CLng(theData("CaseReference"))
            ' The explicit FullName column is loaded before the parts. Once any part is non-empty,
            ' the fullName getter recomposes the name from the parts on its next read.
            If Not IsDBNull(theData("FullName")) Then .fullName = CStr(theData("FullName"))
            If Not IsDBNull(theData("FirstName")) Then .firstName = CStr(theData("FirstName"))
            If Not IsDBNull(theData("MiddleName")) Then .middleName = CStr(theData("MiddleName"))
            If Not IsDBNull(theData("LastName")) Then .lastName = CStr(theData("LastName"))
            If Not IsDBNull(theData("MaidenName")) Then .maidenName = CStr(theData("MaidenName"))

            If Not IsDBNull(theData("Address1")) Then .address1 = CStr(theData("Address1"))
            If Not IsDBNull(theData("Address2")) Then .address2 = CStr(theData("Address2"))
            If Not IsDBNull(theData("City")) Then .city = CStr(theData("City"))
            If Not IsDBNull(theData("State")) Then .state = CStr(theData("State"))
            If Not IsDBNull(theData("StateFull")) Then .stateFull = CStr(theData("StateFull"))
            If Not IsDBNull(theData("Zip")) Then .zip = CStr(theData("Zip"))
            If Not IsDBNull(theData("County")) Then .county = CStr(theData("County"))
            If Not IsDBNull(theData("Phone")) Then .phone = CStr(theData("Phone"))
            If Not IsDBNull(theData("fax")) Then .fax = CStr(theData("fax"))

            If Not IsDBNull(theData("SSN")) Then .ssn = CStr(theData("SSN"))
            If Not IsDBNull(theData("dob")) Then .dob = CStr(theData("dob"))
            If Not IsDBNull(theData("pob")) Then .pob = CStr(theData("pob"))
            If Not IsDBNull(theData("Email")) Then .email = CStr(theData("Email"))
            If Not IsDBNull(theData("Gender")) Then .gender = CStr(theData("Gender"))
            If Not IsDBNull(theData("PositionInCase")) Then .positionInCase = CStr(theData("PositionInCase"))

            If Not IsDBNull(theData("custom1")) Then .custom1 = CStr(theData("custom1"))
            If Not IsDBNull(theData("custom2")) Then .custom2 = CStr(theData("custom2"))
            If Not IsDBNull(theData("custom3")) Then .custom3 = CStr(theData("custom3"))
            If Not IsDBNull(theData("custom4")) Then .custom4 = CStr(theData("custom4"))
            If Not IsDBNull(theData("custom5")) Then .custom5 = CStr(theData("custom5"))
            If Not IsDBNull(theData("EmployerName")) Then .employerName = CStr(theData("EmployerName"))
            If Not IsDBNull(theData("EmployerAddress1")) Then .employerAddress1 = CStr(theData("EmployerAddress1"))
            If Not IsDBNull(theData("EmployerAddress2")) Then .employerAddress2 = CStr(theData("EmployerAddress2"))
            If Not IsDBNull(theData("EmployerCity")) Then .employerCity = CStr(theData("EmployerCity"))
            If Not IsDBNull(theData("EmployerState")) Then .employerState = CStr(theData("EmployerState"))
            If Not IsDBNull(theData("EmployerStateFull")) Then .employerStateFull = CStr(theData("EmployerStateFull"))
            If Not IsDBNull(theData("EmployerZip")) Then .employerZip = CStr(theData("EmployerZip"))
            If Not IsDBNull(theData("EmployerPhone")) Then .employerPhone = CStr(theData("EmployerPhone"))
        End With
        ' The setters above raised events and set hasChanged while the fields were filled, so the
        ' flag is cleared to mark the fresh instance as matching the database.
        newParty.hasChanged = False
        Return newParty
    End Function
    ' Get the Client List of the specified case
    Public Shared Function GetParties(ByVal theCaseID As Long) As ArrayList
        ' Returns an ArrayList of Party objects, one per ClientInfo row of the case, in the order
        ' the database returns them.
        Dim Parties As New ArrayList
        ' For a Long, Nothing means 0, so a case id of 0 returns an empty list without touching
        ' the database.
        If theCaseID = Nothing Then Return Parties
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then

            ' The case id is a Long concatenated into the text, so only digits and a sign reach
            ' the query.
            Using clsComm As DbCommand = NewCommand("SELECT * FROM [ClientInfo] WHERE CaseReference=" & theCaseID)

                Try
                    Using clsReader As DbDataReader = clsComm.ExecuteReader
                        If clsReader.HasRows Then
                            Do While clsReader.Read
                                ' LoadData reads the current row only, and Read advances the
                                ' reader one row per loop pass.
                                Dim cl As Party = Party.LoadData(clsReader)
                                Parties.Add(cl)
                            Loop
                        End If
                        clsReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        ' When the connection was not open, the empty list is still returned after dbDisconnect.
        dbDisconnect()
        Return Parties
    End Function
    ''' <summary>
    ''' Loads every ClientInfo row across all cases, with no filter and no early exit.
    ''' </summary>
    Public Shared Function GetParties() As ArrayList
        Dim Parties As New ArrayList
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then

            Using clsComm As DbCommand = NewCommand("SELECT * FROM [ClientInfo]")

                Try
                    Using clsReader As DbDataReader = clsComm.ExecuteReader
                        If clsReader.HasRows Then
                            Do While clsReader.Read
                                Dim cl As Party = Party.LoadData(clsReader)
                                Parties.Add(cl)
                            Loop
                        End If
                        clsReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return Parties
    End Function

    ''' <summary>
    ''' Returns the parties of one case that have the given role. It uses the same 0 check as the
    ''' single-argument overload, and the role text goes through QuoteStringSQL.
    ''' </summary>
    Public Shared Function GetParties(ByVal theCaseID As Long, ByVal theCasePosition As String) As ArrayList
        Dim Parties As New ArrayList
        If theCaseID = Nothing Then Return Parties
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using clsComm As DbCommand = NewCommand("SELECT * FROM [ClientInfo] WHERE PositionInCase=" & QuoteStringSQL(theCasePosition) & " AND CaseReference=" & theCaseID)
                Try
                    Using clsReader As DbDataReader = clsComm.ExecuteReader
                        If clsReader.HasRows Then
                            Do While clsReader.Read
                                Dim cl As Party = Party.LoadData(clsReader)
                                Parties.Add(cl)
                            Loop
                        End If
                        clsReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party:" & ex.Message, ex)

                End Try
            End Using
        End If
        dbDisconnect()
        Return Parties
    End Function

    ''' <summary>
    ''' Always returns a Party. A blank one with id 0 means the id was not numeric, the connection
    ''' was not open, or no row matched.
    ''' </summary>
    Public Shared Function GetParty(ByVal theID As String) As Party
        Dim thisParty As New Party
        ' IsNumeric screens theID before it is concatenated into the query, and a Nothing or empty
        ' id returns the blank Party.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return thisParty
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using clsComm As DbCommand = NewCommand("SELECT * FROM [ClientInfo] WHERE id=" & theID)
                Try
                    Using clsReader As DbDataReader = clsComm.ExecuteReader
                        If clsReader.HasRows Then
                            ' Only the first matching row is read, although id is expected to
                            ' match at most one row.
                            clsReader.Read()
                            thisParty = Party.LoadData(clsReader)
                        End If
                        clsReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return thisParty
    End Function
End Class
End Namespace
