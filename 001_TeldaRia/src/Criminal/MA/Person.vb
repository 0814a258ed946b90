' Holds one person record from the crPeople table, tracks edits with a dirty flag, and raises a
' change notification from each setter. The shared GetPeople and GetPerson functions read rows and
' hand each one to LoadData, which fills a new object through its setters and then clears the
' flag. Save, SaveAsNew and Delete write back between dbConnect and dbDisconnect inside a
' TransactionScope, using SQL text built by MakeInsertQuery and MakeUpdateQuery. Display
' properties build names and addresses from the stored parts, and the Mother, Father and Attorney
' properties look up their reference fields again on every read. ConvertTo copies the shared
' fields into party types from other namespaces.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Transactions
Imports TeldaRia.TLCommon

Namespace Criminal.MA
''' <summary>
''' Each public setter follows one pattern: compare with the stored value, set hasChanged only on a
''' real change, store the value, then raise PropertyChanged with the property's name whether or not
''' the value differed. If a property is renamed, the string passed to NotifyPropertyChanged must
''' change too, because listeners match on that text.
''' </summary>
Public Class Person
    Implements ICommonDB, INotifyPropertyChanged, ICommonParty
    ''' <summary>
    ''' Dirty flag. Setters raise it only when the new value differs, and the nameFML and nameLFM
    ''' getters raise it when their rebuilt text differs from the cached text. Within this class
    ''' only LoadData lowers it again.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Row key in crPeople. Delete, Save's existence check and MakeUpdateQuery all target the row
    ''' with this value, and Save and SaveAsNew overwrite it with the id read back after an insert.
    ''' </summary>
    Private m_id As Int64
    ''' <summary>
    ''' Case id kept as text: GetPeople compares it with the numeric case id turned into a string,
    ''' and ConvertTo turns it back into an Integer with CInt.
    ''' </summary>
    Private m_cRef As String = System.String.Empty
    ''' <summary>
    ''' Cached first-middle-last name. The getter returns it as stored only when all three name
    ''' parts are empty, and rebuilds it from the parts otherwise.
    ''' </summary>
    Private m_nameFML As String = System.String.Empty
    ''' <summary>
    ''' Cached last-first-middle name, with the same fallback rule as m_nameFML.
    ''' </summary>
    Private m_nameLFM As String = System.String.Empty
    Private m_firstName As String = System.String.Empty
    Private m_middleName As String = System.String.Empty
    Private m_lastName As String = System.String.Empty
    Private m_maidenName As String = System.String.Empty
    Private m_address1 As String = System.String.Empty
    Private m_address2 As String = System.String.Empty
    Private m_city As String = System.String.Empty
    Private m_state As String = System.String.Empty
    Private m_stateFull As String = System.String.Empty
    Private m_zip As String = System.String.Empty
    Private m_county As String = System.String.Empty
    Private m_homePhone As String = System.String.Empty
    Private m_workPhone As String = System.String.Empty
    ''' <summary>
    ''' Unlike most string fields this one starts as Nothing. VB's = treats Nothing and an empty
    ''' string as equal, so setting it to "" does not raise hasChanged, and a blank Person from
    ''' GetPerson gives Nothing to MotherDisplayCellPhone and FatherDisplayCellPhone.
    ''' </summary>
    Private m_cellPhone As String
    Private m_pob As String = System.String.Empty
    ''' <summary>
    ''' Dates are kept as free text. age parses dob only when IsDate accepts it, and dom, dos and
    ''' dod are stored and copied without parsing.
    ''' </summary>
    Private m_dob As String = System.String.Empty
    Private m_dom As String = System.String.Empty
    Private m_dos As String = System.String.Empty
    Private m_dod As String = System.String.Empty
    Private m_isJuvinile As Boolean
    Private m_ssn As String = System.String.Empty
    Private m_dss As Boolean
    Private m_childSupport As Boolean
    Private m_restraining_order As String = System.String.Empty
    Private m_restraining_order_court As String = System.String.Empty
    Private m_health_insurance As String = System.String.Empty
    Private m_siblings As String = System.String.Empty
    Private m_probation_officer As String = System.String.Empty
    Private m_height As String = System.String.Empty
    Private m_weight As String = System.String.Empty
    Private m_citizenship As String = System.String.Empty
    Private m_features_marks As String = System.String.Empty
    Private m_greencard As Boolean
    Private m_clothing As String = System.String.Empty
    Private m_school As String = System.String.Empty
    Private m_grade As String = System.String.Empty
    Private m_enrolled As Boolean
    Private m_special_ed As Boolean
    ''' <summary>
    ''' Coded text read by GenderString, where "0" and "1" are the only codes given a label.
    ''' </summary>
    Private m_gender As String = System.String.Empty
    ''' <summary>
    ''' mRef and fRef hold ids of other crPeople rows, which the Mother and Father display
    ''' properties pass to GetPerson. aRef is the key passed to Attorney.GetAttorney.
    ''' </summary>
    Private m_mRef As String = System.String.Empty
    Private m_fRef As String = System.String.Empty
    Private m_pRef As String = System.String.Empty
    Private m_aRef As String = System.String.Empty
    Private m_isGuardian As Boolean
    Private m_employment As String = System.String.Empty
    Private m_reside_with_client As Boolean
    ''' <summary>
    ''' Passed on as the role of a CommonParty in ConvertTo.
    ''' </summary>
    Private m_pType As String = System.String.Empty
    Private m_pSelected As Boolean
    Private m_maritalStatus As String = System.String.Empty
    Private m_DLNumber As String = System.String.Empty
    Private m_DLState As String = System.String.Empty
    Private m_eyes As String = System.String.Empty
    Private m_hair As String = System.String.Empty
    Private m_race As String = System.String.Empty
    ''' <summary>
    ''' Starts as Nothing, like m_cellPhone, so a loaded row with a NULL Complexion leaves it
    ''' Nothing.
    ''' </summary>
    Private m_complexion As String
    ''' <summary>
    ''' Setting this flag raises no PropertyChanged event, so listeners are not told when it
    ''' changes.
    ''' </summary>
    Public Property hasChanged As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(value As Boolean)
            m_hasChanged = value
        End Set
    End Property
    Public Property id As Int64
        Get
            Return m_id
        End Get
        Set(value As Int64)
            ' Integer comparison here. The string setters below use VB's = on strings instead,
            ' under which Nothing and "" compare equal.
            If m_id <> value Then hasChanged = True
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property
    Public Property cRef As String
        Get
            Return m_cRef
        End Get
        Set(value As String)
            If Not m_cRef = value Then hasChanged = True
            m_cRef = value
            NotifyPropertyChanged("cRef")
        End Set
    End Property
    Public Property nameFML As String
        Get
            ' Rebuilds the first-middle-last name from its parts on every read. Whenever any part
            ' is non-empty, the parts win over the cached m_nameFML.
            Dim tmp As String = String.Empty
            ' A Nothing name part is replaced with "" through its setter, which also raises
            ' PropertyChanged for that part. The Length tests below depend on this, and nameLFM
            ' has no such step of its own.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            ' When there are no parts at all, the cached text stands, so a name loaded only into
            ' the namefml column, or set through the setter, survives being read.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_nameFML.Length > 0 Then
                    tmp = m_nameFML
                Else
                    tmp = String.Empty
                End If
            Else
                tmp = String.Empty
                ' Parts are joined by single spaces and empty parts are skipped. For example,
                ' first "Ann", middle "" and last "Lee" give "Ann Lee" with no double space.
                If firstName.Length > 0 Then tmp = firstName
                If middleName.Length > 0 Then
                    If tmp.Length > 0 Then
                        tmp = tmp & " " & middleName
                    Else
                        tmp = middleName
                    End If
                End If
                If lastName.Length > 0 Then
                    If tmp.Length > 0 Then
                        tmp = tmp & " " & lastName
                    Else
                        tmp = lastName
                    End If
                End If
            End If ' firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 
            ' Writing back the rebuilt name marks the object dirty but raises no PropertyChanged
            ' for nameFML. Any read, including those from GetHashCode, Equals, toString, ConvertTo
            ' and the query builders, can therefore set hasChanged.
            If tmp <> m_nameFML Then
                m_nameFML = tmp
                hasChanged = True
            End If
            Return m_nameFML
        End Get
        Set(value As String)
            ' A value set here is replaced at the next read whenever any name part is non-empty,
            ' because the getter rebuilds the name from the parts.
            If Not m_nameFML = value Then hasChanged = True
            m_nameFML = value
            NotifyPropertyChanged("nameFML")
        End Set
    End Property
    Public Property nameLFM As String
        Get
            ' Same rebuild as nameFML, but with the last name first and a comma before the first
            ' name. Last "Lee", first "Ann" and middle "Marie" give "Lee, Ann Marie"; with no last
            ' name, first "Ann" and middle "Marie" give "Ann Marie".
            Dim tmp As String = String.Empty
            ' No Nothing-to-empty step comes before these Length tests, so the three parts are
            ' expected to be non-null strings, as their field initialisers and nameFML's getter
            ' leave them.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If m_nameLFM.Length > 0 Then
                    tmp = m_nameLFM
                Else
                    tmp = String.Empty
                End If
            Else
                If lastName.Length > 0 Then
                    If tmp.Length > 0 Then
                        tmp = tmp & " " & lastName
                    Else
                        tmp = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If tmp.Length > 0 Then
                        ' The comma goes only before the first name. A middle name that directly
                        ' follows a last name is joined with a space, so last "Lee" and middle "Q"
                        ' with no first name give "Lee Q".
                        tmp = tmp & ", " & firstName
                    Else
                        tmp = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If tmp.Length > 0 Then
                        tmp = tmp & " " & middleName
                    Else
                        tmp = middleName
                    End If
                End If
            End If ' firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 
            ' As in nameFML, a rebuilt value that differs sets hasChanged without raising a
            ' PropertyChanged event.
            If tmp <> m_nameLFM Then
                m_nameLFM = tmp
                hasChanged = True
            End If
            Return m_nameLFM
        End Get
        Set(value As String)
            ' As with nameFML, the getter replaces a value set here as soon as any name part is
            ' non-empty.
            If Not m_nameLFM = value Then hasChanged = True
            m_nameLFM = value
            NotifyPropertyChanged("nameLFM")
        End Set
    End Property
    Public Property firstName As String
        Get
            Return m_firstName
        End Get
        Set(value As String)
            ' Changing firstName, middleName or lastName raises no event for nameFML or nameLFM.
            ' Those two refresh only when they are next read.
            If Not m_firstName = value Then hasChanged = True
            m_firstName = value
            NotifyPropertyChanged("firstName")
        End Set
    End Property
    Public Property middleName As String
        Get
            Return m_middleName
        End Get
        Set(value As String)
            If Not m_middleName = value Then hasChanged = True
            m_middleName = value
            NotifyPropertyChanged("middleName")
        End Set
    End Property
    Public Property lastName As String
        Get
            Return m_lastName
        End Get
        Set(value As String)
            If Not m_lastName = value Then hasChanged = True
            m_lastName = value
            NotifyPropertyChanged("lastName")
        End Set
    End Property
    Public Property maidenName As String
        Get
            Return m_maidenName
        End Get
        Set(value As String)
            If Not m_maidenName = value Then hasChanged = True
            m_maidenName = value
            NotifyPropertyChanged("maidenName")
        End Set
    End Property
    ''' <summary>
    ''' address1 through zip feed the address builders below, and each builder skips empty parts.
    ''' </summary>
    Public Property address1 As String
        Get
            Return m_address1
        End Get
        Set(value As String)
            If Not m_address1 = value Then hasChanged = True
            m_address1 = value
            NotifyPropertyChanged("address1")
        End Set
    End Property
    Public Property address2 As String
        Get
            Return m_address2
        End Get
        Set(value As String)
            If Not m_address2 = value Then hasChanged = True
            m_address2 = value
            NotifyPropertyChanged("address2")
        End Set
    End Property
    Public Property city As String
        Get
            Return m_city
        End Get
        Set(value As String)
            If Not m_city = value Then hasChanged = True
            m_city = value
            NotifyPropertyChanged("city")
        End Set
    End Property
    Public Property state As String
        Get
            Return m_state
        End Get
        Set(value As String)
            If Not m_state = value Then hasChanged = True
            m_state = value
            NotifyPropertyChanged("state")
        End Set
    End Property
    ''' <summary>
    ''' The display builders use the short state. stateFull is only saved, loaded, compared in
    ''' Equals and copied by ConvertTo.
    ''' </summary>
    Public Property stateFull As String
        Get
            Return m_stateFull
        End Get
        Set(value As String)
            If Not m_stateFull = value Then hasChanged = True
            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property
    Public Property zip As String
        Get
            Return m_zip
        End Get
        Set(value As String)
            If Not m_zip = value Then hasChanged = True
            m_zip = value
            NotifyPropertyChanged("zip")
        End Set
    End Property
    ''' <summary>
    ''' AddressString appends " County" to this value, while AddressBlock and CityStateZip leave the
    ''' county out.
    ''' </summary>
    Public Property county As String
        Get
            Return m_county
        End Get
        Set(value As String)
            If Not m_county = value Then hasChanged = True
            m_county = value
            NotifyPropertyChanged("county")
        End Set
    End Property
    Public Property homePhone As String
        Get
            Return m_homePhone
        End Get
        Set(value As String)
            If Not m_homePhone = value Then hasChanged = True
            m_homePhone = value
            NotifyPropertyChanged("homePhone")
        End Set
    End Property
    Public Property workPhone As String
        Get
            Return m_workPhone
        End Get
        Set(value As String)
            If Not m_workPhone = value Then hasChanged = True
            m_workPhone = value
            NotifyPropertyChanged("workPhone")
        End Set
    End Property
    Public Property cellPhone As String
        Get
            Return m_cellPhone
        End Get
        Set(value As String)
            If Not m_cellPhone = value Then hasChanged = True
            m_cellPhone = value
            NotifyPropertyChanged("cellPhone")
        End Set
    End Property
    Public Property pob As String
        Get
            Return m_pob
        End Get
        Set(value As String)
            If Not m_pob = value Then hasChanged = True
            m_pob = value
            NotifyPropertyChanged("pob")
        End Set
    End Property
    Public Property dob As String
        Get
            Return m_dob
        End Get
        Set(value As String)
            If Not m_dob = value Then hasChanged = True
            m_dob = value
            NotifyPropertyChanged("dob")
        End Set
    End Property
    Public Property dom As String
        Get
            Return m_dom
        End Get
        Set(value As String)
            If Not m_dom = value Then hasChanged = True
            m_dom = value
            NotifyPropertyChanged("dom")
        End Set
    End Property
    Public Property dos As String
        Get
            Return m_dos
        End Get
        Set(value As String)
            If Not m_dos = value Then hasChanged = True
            m_dos = value
            NotifyPropertyChanged("dos")
        End Set
    End Property
    Public Property dod As String
        Get
            Return m_dod
        End Get
        Set(value As String)
            If Not m_dod = value Then hasChanged = True
            m_dod = value
            NotifyPropertyChanged("dod")
        End Set
    End Property
    ''' <summary>
    ''' Boolean flags such as this one are written into the SQL text unquoted, as the word True or
    ''' False.
    ''' </summary>
    Public Property isJuvinile As Boolean
        Get
            Return m_isJuvinile
        End Get
        Set(value As Boolean)
            If m_isJuvinile <> value Then hasChanged = True
            m_isJuvinile = value
            NotifyPropertyChanged("isJuvinile")
        End Set
    End Property
    Public Property ssn As String
        Get
            Return m_ssn
        End Get
        Set(value As String)
            If Not m_ssn = value Then hasChanged = True
            m_ssn = value
            NotifyPropertyChanged("ssn")
        End Set
    End Property
    Public Property dss As Boolean
        Get
            Return m_dss
        End Get
        Set(value As Boolean)
            If m_dss <> value Then hasChanged = True
            m_dss = value
            NotifyPropertyChanged("dss")
        End Set
    End Property
    Public Property childSupport As Boolean
        Get
            Return m_childSupport
        End Get
        Set(value As Boolean)
            If m_childSupport <> value Then hasChanged = True
            m_childSupport = value
            NotifyPropertyChanged("childSupport")
        End Set
    End Property
    Public Property restraining_order As String
        Get
            Return m_restraining_order
        End Get
        Set(value As String)
            If Not m_restraining_order = value Then hasChanged = True
            m_restraining_order = value
            NotifyPropertyChanged("restraining_order")
        End Set
    End Property
    Public Property restraining_order_court As String
        Get
            Return m_restraining_order_court
        End Get
        Set(value As String)
            If Not m_restraining_order_court = value Then hasChanged = True
            m_restraining_order_court = value
            NotifyPropertyChanged("restraining_order_court")
        End Set
    End Property
    Public Property health_insurance As String
        Get
            Return m_health_insurance
        End Get
        Set(value As String)
            If Not m_health_insurance = value Then hasChanged = True
            m_health_insurance = value
            NotifyPropertyChanged("health_insurance")
        End Set
    End Property
    Public Property siblings As String
        Get
            Return m_siblings
        End Get
        Set(value As String)
            If Not m_siblings = value Then hasChanged = True
            m_siblings = value
            NotifyPropertyChanged("siblings")
        End Set
    End Property
    Public Property probation_officer As String
        Get
            Return m_probation_officer
        End Get
        Set(value As String)
            If Not m_probation_officer = value Then hasChanged = True
            m_probation_officer = value
            NotifyPropertyChanged("probation_officer")
        End Set
    End Property
    Public Property height As String
        Get
            Return m_height
        End Get
        Set(value As String)
            If Not m_height = value Then hasChanged = True
            m_height = value
            NotifyPropertyChanged("height")
        End Set
    End Property
    Public Property weight As String
        Get
            Return m_weight
        End Get
        Set(value As String)
            If Not m_weight = value Then hasChanged = True
            m_weight = value
            NotifyPropertyChanged("weight")
        End Set
    End Property
    Public Property citizenship As String
        Get
            Return m_citizenship
        End Get
        Set(value As String)
            If Not m_citizenship = value Then hasChanged = True
            m_citizenship = value
            NotifyPropertyChanged("citizenship")
        End Set
    End Property
    Public Property features_marks As String
        Get
            Return m_features_marks
        End Get
        Set(value As String)
            If Not m_features_marks = value Then hasChanged = True
            m_features_marks = value
            NotifyPropertyChanged("features_marks")
        End Set
    End Property
    Public Property greencard As Boolean
        Get
            Return m_greencard
        End Get
        Set(value As Boolean)
            If m_greencard <> value Then hasChanged = True
            m_greencard = value
            NotifyPropertyChanged("greencard")
        End Set
    End Property
    Public Property clothing As String
        Get
            Return m_clothing
        End Get
        Set(value As String)
            If Not m_clothing = value Then hasChanged = True
            m_clothing = value
            NotifyPropertyChanged("clothing")
        End Set
    End Property
    Public Property school As String
        Get
            Return m_school
        End Get
        Set(value As String)
            If Not m_school = value Then hasChanged = True
            m_school = value
            NotifyPropertyChanged("school")
        End Set
    End Property
    Public Property grade As String
        Get
            Return m_grade
        End Get
        Set(value As String)
            If Not m_grade = value Then hasChanged = True
            m_grade = value
            NotifyPropertyChanged("grade")
        End Set
    End Property
    Public Property enrolled As Boolean
        Get
            Return m_enrolled
        End Get
        Set(value As Boolean)
            If m_enrolled <> value Then hasChanged = True
            m_enrolled = value
            NotifyPropertyChanged("enrolled")
        End Set
    End Property
    Public Property special_ed As Boolean
        Get
            Return m_special_ed
        End Get
        Set(value As Boolean)
            If m_special_ed <> value Then hasChanged = True
            m_special_ed = value
            NotifyPropertyChanged("special_ed")
        End Set
    End Property
    Public Property gender As String
        Get
            Return m_gender
        End Get
        Set(value As String)
            If Not m_gender = value Then hasChanged = True
            m_gender = value
            NotifyPropertyChanged("gender")
        End Set
    End Property
    ''' <summary>
    ''' Turns the stored code into a label: "0" gives Female, "1" gives Male, and empty text or any
    ''' other code gives N/A. Matching is exact, so " 1" also gives N/A.
    ''' </summary>
    Public ReadOnly Property GenderString As String
        Get
            Dim theGender As String
            Select Case m_gender
                Case "0"
                    theGender = "Female"
                Case "1"
                    theGender = "Male"
                Case Else
                    theGender = "N/A"
            End Select
            Return theGender
        End Get
    End Property
    ''' <summary>
    ''' A non-numeric or empty value makes GetPerson return a blank Person, so the Mother properties
    ''' then show empty text and False instead of raising an error.
    ''' </summary>
    Public Property mRef As String
        Get
            Return m_mRef
        End Get
        Set(value As String)
            If Not m_mRef = value Then hasChanged = True
            m_mRef = value
            NotifyPropertyChanged("mRef")
        End Set
    End Property
    Public Property fRef As String
        Get
            Return m_fRef
        End Get
        Set(value As String)
            If Not m_fRef = value Then hasChanged = True
            m_fRef = value
            NotifyPropertyChanged("fRef")
        End Set
    End Property
    Public Property pRef As String
        Get
            Return m_pRef
        End Get
        Set(value As String)
            If Not m_pRef = value Then hasChanged = True
            m_pRef = value
            NotifyPropertyChanged("pRef")
        End Set
    End Property
    ''' <summary>
    ''' Each Attorney display property looks this key up again through Attorney.GetAttorney.
    ''' </summary>
    Public Property aRef As String
        Get
            Return m_aRef
        End Get
        Set(value As String)
            If Not m_aRef = value Then hasChanged = True
            m_aRef = value
            NotifyPropertyChanged("aRef")
        End Set
    End Property
    ''' <summary>
    ''' Read from the parent's own record by MotherIsGuardian and FatherIsGuardian.
    ''' </summary>
    Public Property isGuardian As Boolean
        Get
            Return m_isGuardian
        End Get
        Set(value As Boolean)
            If m_isGuardian <> value Then hasChanged = True
            m_isGuardian = value
            NotifyPropertyChanged("isGuardian")
        End Set
    End Property
    Public Property employment As String
        Get
            Return m_employment
        End Get
        Set(value As String)
            If Not m_employment = value Then hasChanged = True
            m_employment = value
            NotifyPropertyChanged("employment")
        End Set
    End Property
    Public Property reside_with_client As Boolean
        Get
            Return m_reside_with_client
        End Get
        Set(value As Boolean)
            If m_reside_with_client <> value Then hasChanged = True
            m_reside_with_client = value
            NotifyPropertyChanged("reside_with_client")
        End Set
    End Property
    Public Property pType As String
        Get
            Return m_pType
        End Get
        Set(value As String)
            If Not m_pType = value Then hasChanged = True
            m_pType = value
            NotifyPropertyChanged("pType")
        End Set
    End Property
    ''' <summary>
    ''' Apart from being saved, loaded and compared in Equals, pSelected is not read anywhere in
    ''' this class.
    ''' </summary>
    Public Property pSelected As Boolean
        Get
            Return m_pSelected
        End Get
        Set(value As Boolean)
            If m_pSelected <> value Then hasChanged = True
            m_pSelected = value
            NotifyPropertyChanged("pSelected")
        End Set
    End Property
    Public Property maritalStatus As String
        Get
            Return m_maritalStatus
        End Get
        Set(value As String)
            If Not m_maritalStatus = value Then hasChanged = True
            m_maritalStatus = value
            NotifyPropertyChanged("maritalStatus")
        End Set
    End Property
    Public Property DLNumber As String
        Get
            Return m_DLNumber
        End Get
        Set(value As String)
            If Not m_DLNumber = value Then hasChanged = True
            m_DLNumber = value
            NotifyPropertyChanged("DLNumber")
        End Set
    End Property
    Public Property DLState As String
        Get
            Return m_DLState
        End Get
        Set(value As String)
            If Not m_DLState = value Then hasChanged = True
            m_DLState = value
            NotifyPropertyChanged("DLState")
        End Set
    End Property
    Public Property eyes As String
        Get
            Return m_eyes
        End Get
        Set(value As String)
            If Not m_eyes = value Then hasChanged = True
            m_eyes = value
            NotifyPropertyChanged("eyes")
        End Set
    End Property
    Public Property hair As String
        Get
            Return m_hair
        End Get
        Set(value As String)
            If Not m_hair = value Then hasChanged = True
            m_hair = value
            NotifyPropertyChanged("hair")
        End Set
    End Property
    Public Property race As String
        Get
            Return m_race
        End Get
        Set(value As String)
            If Not m_race = value Then hasChanged = True
            m_race = value
            NotifyPropertyChanged("race")
        End Set
    End Property
    Public Property complexion As String
        Get
            Return m_complexion
        End Get
        Set(value As String)
            If Not m_complexion = value Then hasChanged = True
            m_complexion = value
            NotifyPropertyChanged("complexion")
        End Set
    End Property
    ''' <summary>
    ''' The age in whole years is the count of birthdays passed since dob. For example, one day
    ''' before the tenth birthday gives 9. A dob that IsDate
    ''' rejects, including an empty one, gives an empty string. The date text is parsed under the
    ''' current culture.
    ''' </summary>
    Public ReadOnly Property age As String
        Get
            Dim theAge As String
            If IsDate(dob) Then
                theAge = CStr(WholeYears(CDate(dob), Date.Today))
            Else
                theAge = String.Empty
            End If
            Return theAge
        End Get
    End Property
    ''' <summary>
    ''' Joins the non-empty parts with ", " and puts the zip after a single space. address1 "A1",
    ''' address2 "", city "C", county "K", state "S" and zip "Z" give "A1, C, K County, S Z", and
    ''' all-empty parts give an empty string.
    ''' </summary>
    Public ReadOnly Property AddressString As String
        Get
            Dim tmp As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(address1) Then tmp.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If tmp.Length > 0 Then tmp.Append(", ")
                tmp.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tmp.Length > 0 Then tmp.Append(", ")
                tmp.Append(city)
            End If
            If Not String.IsNullOrEmpty(county) Then
                If tmp.Length > 0 Then tmp.Append(", ")
                tmp.Append(county)
                tmp.Append(" County")
            End If
            If Not String.IsNullOrEmpty(state) Then
                If tmp.Length > 0 Then tmp.Append(", ")
                tmp.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' A space goes before the zip only when something comes before it, so a zip on its
                ' own is returned with no leading space.
                If tmp.Length > 0 Then tmp.Append(" ")
                tmp.Append(zip)
            End If
            Return tmp.ToString
        End Get
    End Property
    ''' <summary>
    ''' Each Attorney property calls Attorney.GetAttorney(aRef) again and nothing is cached here, so
    ''' reading all five makes five lookups.
    ''' </summary>
    Public ReadOnly Property AttorneyDisplayName As String
        Get
            Return Attorney.GetAttorney(aRef).nameFML
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayAddress As String
        Get
            Return Attorney.GetAttorney(aRef).AddressString
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayEmail As String
        Get
            Return Attorney.GetAttorney(aRef).email
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayPhone As String
        Get
            Return Attorney.GetAttorney(aRef).phone
        End Get
    End Property
    Public ReadOnly Property AttorneyDisplayFax As String
        Get
            Return Attorney.GetAttorney(aRef).fax
        End Get
    End Property
    ''' <summary>
    ''' Every Mother and Father property calls GetPerson on each read. That call connects, queries
    ''' crPeople by id and disconnects, so each property read costs one query.
    ''' </summary>
    Public ReadOnly Property MotherDisplayName As String
        Get
            Return GetPerson(mRef).nameFML
        End Get
    End Property
    Public ReadOnly Property FatherDisplayName As String
        Get
            Return GetPerson(fRef).nameFML
        End Get
    End Property
    Public ReadOnly Property MotherDisplayAddress As String
        Get
            Return GetPerson(mRef).AddressString
        End Get
    End Property
    Public ReadOnly Property FatherDisplayAddress As String
        Get
            Return GetPerson(fRef).AddressString
        End Get
    End Property
    Public ReadOnly Property MotherDisplayHomePhone As String
        Get
            Return GetPerson(mRef).homePhone
        End Get
    End Property
    Public ReadOnly Property MotherDisplayWorkPhone As String
        Get
            Return GetPerson(mRef).workPhone
        End Get
    End Property
    Public ReadOnly Property MotherDisplayCellPhone As String
        Get
            Return GetPerson(mRef).cellPhone
        End Get
    End Property
    Public ReadOnly Property FatherDisplayHomePhone As String
        Get
            Return GetPerson(fRef).homePhone
        End Get
    End Property
    Public ReadOnly Property FatherDisplayWorkPhone As String
        Get
            Return GetPerson(fRef).workPhone
        End Get
    End Property
    Public ReadOnly Property FatherDisplayCellPhone As String
        Get
            Return GetPerson(fRef).cellPhone
        End Get
    End Property
    ''' <summary>
    ''' Gives False when mRef does not resolve, because GetPerson then returns a new Person whose
    ''' flag was never set.
    ''' </summary>
    Public ReadOnly Property MotherIsGuardian As Boolean
        Get
            Return GetPerson(mRef).isGuardian
        End Get
    End Property
    Public ReadOnly Property FatherIsGuardian As Boolean
        Get
            Return GetPerson(fRef).isGuardian
        End Get
    End Property
    ''' <summary>
    ''' Joins address1 and address2 with ", " only when both are non-empty: "A1" and "Unit 2" give
    ''' "A1, Unit 2", while "" and "Unit 2" give "Unit 2". The Length check expects address2 to be
    ''' non-null, as its initialiser makes it.
    ''' </summary>
    Public ReadOnly Property StreetAddress As String
        Get
            Dim tmp As New System.Text.StringBuilder
            tmp.Append(address1)
            If tmp.Length > 0 AndAlso address2.Length > 0 Then tmp.Append(", ")
            tmp.Append(address2)
            Return tmp.ToString
        End Get
    End Property
    ''' <summary>
    ''' Builds a block of lines separated by vertical-tab characters. Each street line stands on its
    ''' own line, then city, state and zip share one line as "C, S Z".
    ''' </summary>
    Public ReadOnly Property AddressBlock As String
        Get
            Dim tmp As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(address1) Then tmp.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
                tmp.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
                tmp.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' A state follows the city after ", " on the same line. Without a city it starts a
                ' new line, or begins the text if nothing comes before it. For example, address1
                ' "A1", no city, state "S" and zip "Z" give "A1", a vertical tab, then "S Z".
                If Not String.IsNullOrEmpty(city) Then tmp.Append(", ") Else If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
                tmp.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' The zip joins the city-or-state line with a space when either one is present.
                ' Otherwise it becomes its own line after the street lines.
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then tmp.Append(" ") Else If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
                tmp.Append(zip)
            End If
            Return tmp.ToString
        End Get
    End Property
    ''' <summary>
    ''' Gives "C, S Z" with the same skipping rules as AddressString, without the county. For
    ''' example, city "", state "S" and zip "Z" give "S Z".
    ''' </summary>
    Public ReadOnly Property CityStateZip As String
        Get
            Dim tmp As New System.Text.StringBuilder
            If Not String.IsNullOrEmpty(city) Then tmp.Append(city)
            If Not String.IsNullOrEmpty(state) Then
                If tmp.Length > 0 Then tmp.Append(", ")
                tmp.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If tmp.Length > 0 Then tmp.Append(" ")
                tmp.Append(zip)
            End If
            Return tmp.ToString
        End Get
    End Property
    ''' <summary>
    ''' MemberwiseClone copies every field as it is, including the id, the dirty flag and the
    ''' event's handler list. The copy therefore starts with the original's PropertyChanged
    ''' subscribers, and Save on it targets the original's row.
    ''' </summary>
    Public Function ShallowCopy() As Person
        Return CType(Me.MemberwiseClone(), Person)
    End Function
    ''' <summary>
    ''' Two Persons are equal only if they have the same runtime type and the same hash, and every
    ''' public instance property declared on this class matches by Equals. The properties are
    ''' compared in reflection order, stopping at the first mismatch.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        ' The hash check rejects early: a differing id or nameFML text usually gives different
        ' hashes, which skips the reflection walk.
        Dim hash As Integer = Me.GetHashCode()
        If Not hash.Equals(obj.GetHashCode()) Then
            Return False
        End If
        Dim ty As Type = Me.GetType()
        Dim objTy As Type = obj.GetType()
        ' DeclaredOnly with Public and Instance takes this class's own public properties,
        ' read-only ones included. So hasChanged must match as well, and the Mother, Father and
        ' Attorney properties each run their lookups during the comparison.
        Dim myProps As Reflection.PropertyInfo() = ty.GetProperties(System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
        Dim compare As Boolean = False
        For Each aProp As Reflection.PropertyInfo In myProps
            Dim objProp As Reflection.PropertyInfo = objTy.GetProperty(aProp.Name)
            Dim thisValue As Object = aProp.GetValue(Me, Nothing)
            Dim objValue As Object = objProp.GetValue(obj, Nothing)
            ' Two Nothing values count as equal, and Nothing against a value counts as unequal. A
            ' cellPhone of Nothing compared with "" is therefore unequal here, even though the
            ' setter's = treats the two as equal.
            If (Not thisValue Is Nothing) And (Not objValue Is Nothing) Then
                compare = thisValue.Equals(objValue)
            ElseIf thisValue Is Nothing And objValue Is Nothing Then
                compare = True
            Else
                compare = False
            End If
            If Not compare Then Exit For
        Next
        Return compare
    End Function
    ''' <summary>
    ''' Combines the id with the rebuilt nameFML, so the hash changes whenever the id or any name
    ''' part changes, and reading nameFML here can set hasChanged. Persons with equal id and equal
    ''' name text get equal hashes, which Equals requires before comparing properties.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return id.GetHashCode Xor nameFML.GetHashCode
    End Function
    ''' <summary>
    ''' Shows the person as the first-middle-last name and shares nameFML's effect on hasChanged.
    ''' </summary>
    Public Overrides Function toString() As String
        Return nameFML
    End Function
    ''' <summary>
    ''' Deletes the row whose id matches this object's id, and the object keeps its fields and id
    ''' afterwards. Complete is reached only when the command succeeds, so on failure the scope is
    ''' disposed uncompleted and rolls back; the error is logged and rethrown as a DataException
    ''' carrying the SQL text.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        dbConnect()
        Using theTransaction As New TransactionScope
            Using theCommand As DbCommand = NewCommand("DELETE FROM [crPeople] WHERE id=" & id)
                Try
                    theCommand.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & theCommand.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            theTransaction.Complete()
        End Using
        dbDisconnect()
    End Sub
    Public Sub Save() Implements ICommonDB.Save
        dbConnect()
        ' Nothing is written unless dbConnect left the shared connection open. Otherwise Save
        ' returns without writing and without raising an error.
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using theTransaction As New TransactionScope
                Dim hasRows As Boolean
                ' The SELECT only tests whether a row with this id exists. The reader is closed
                ' before the next command runs, since many ADO.NET providers allow only one open
                ' reader per connection.
                Using theCommand As DbCommand = NewCommand("SELECT id FROM [crPeople] WHERE id=" & id)
                    Try
                        Using theReader As DbDataReader = theCommand.ExecuteReader()
                            hasRows = theReader.HasRows
                            theReader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using
                If hasRows Then
                    ' A row exists, so the UPDATE rewrites every persisted column of that row,
                    ' keyed by id.
                    Using theCommand As DbCommand = NewCommand(MakeUpdateQuery())
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & theCommand.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' No row with this id exists, so the record is inserted. The id is not part of
                    ' the insert, so the new id is fetched next.
                    Using theCommand As DbCommand = NewCommand(MakeInsertQuery())
                        Try
                            theCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & theCommand.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' The id read back becomes this object's id, so a later Save updates the new
                    ' row instead of inserting again; assigning it also sets hasChanged when the
                    ' value differs. The insert and this read share the transaction scope, so they
                    ' complete or roll back together.
                    Using theCommand As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            id = CType(theCommand.ExecuteScalar(), Int64)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                        End Try
                    End Using
                End If ' hasRows
                ' This line runs only after every command above succeeded. Any exception leaves
                ' the scope uncompleted, so its work is rolled back on disposal.
                theTransaction.Complete()
            End Using ' theTransaction
        End If
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' Always inserts, even when a row with this id already exists, and then points this object at
    ''' the new row through the id read back. The earlier row is left as it was, so the record ends
    ''' up stored twice.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using theTransaction As New TransactionScope
                Using theCommand As DbCommand = NewCommand(MakeInsertQuery())
                    Try
                        theCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & theCommand.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                Using theCommand As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        id = CType(theCommand.ExecuteScalar(), Int64)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                    End Try
                End Using
                theTransaction.Complete()
            End Using ' theTransaction
        End If
        dbDisconnect()
    End Sub
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name. Listeners refresh by that name, so it must be
    ''' the property's exact name.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
    ''' <summary>
    ''' Converts this person to the requested type by copying the fields both types share into a new
    ''' instance. Asking for Person returns this same object, not a copy. Each branch copies its own
    ''' subset of fields, and any type not listed raises InvalidCastException naming both types.
    ''' </summary>
    Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
        If (theType Is GetType(Person)) Then
            Return Me
        ElseIf (theType Is GetType(CommonParty)) Then
            ' CInt(cRef) throws InvalidCastException when cRef is empty or not numeric, so a
            ' CommonParty can only be made for a person whose cRef holds a case id. SourceObject
            ' keeps a link back to this Person.
            Return New CommonParty With {.case_id = CInt(cRef), _
                                         .role = pType, _
                                         .firstName = firstName, _
                                         .middleName = middleName, _
                                         .lastName = lastName, _
                                         .nameFML = nameFML, _
                                         .nameLFM = nameLFM, _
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
                                         .home_phone = homePhone, _
                                         .work_phone = workPhone, _
                                         .cell_phone = cellPhone, _
                                         .SourceObject = Me}
        ElseIf (theType Is GetType(Divorce.Common.Child)) Then
            ' A Child gets no county and no phone, and its fullName comes from the rebuilt
            ' nameFML.
            Return New Divorce.Common.Child With {.firstName = firstName, _
                                                  .middleName = middleName, _
                                                  .lastName = lastName, _
                                                  .fullName = nameFML, _
                                                  .address1 = address1, _
                                                  .address2 = address2, _
                                                  .city = city, _
                                                  .state = state, _
                                                  .stateFull = stateFull, _
                                                  .zip = zip, _
                                                  .ssn = ssn, _
                                                  .dob = dob, _
                                                  .gender = gender}
        ElseIf (theType Is GetType(Divorce.Common.Party)) Then
            ' A Divorce party gets the county, and homePhone as its single phone.
            Return New Divorce.Common.Party With {.firstName = firstName, _
                                                  .middleName = middleName, _
                                                  .lastName = lastName, _
                                                  .fullName = nameFML, _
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
                                                  .phone = homePhone}
        ElseIf (theType Is GetType(GenLit.MA.Person)) Then
            ' Both name forms are copied, read through their getters, so they reflect the current
            ' name parts.
            Return New GenLit.MA.Person With {.firstName = firstName, _
                                              .middleName = middleName, _
                                              .lastName = lastName, _
                                              .fml = nameFML, _
                                              .lfm = nameLFM, _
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
                                              .phone = homePhone}
        ElseIf (theType Is GetType(PersonalInjury.MA.Person)) Then
            ' This target gets no county. homePhone becomes its phone.
            Return New PersonalInjury.MA.Person With {.firstName = firstName, _
                                                      .middleName = middleName, _
                                                      .lastName = lastName, _
                                                      .fml = nameFML, _
                                                      .lfm = nameLFM, _
                                                      .address1 = address1, _
                                                      .address2 = address2, _
                                                      .city = city, _
                                                      .state = state, _
                                                      .stateFull = stateFull, _
                                                      .zip = zip, _
                                                      .ssn = ssn, _
                                                      .dob = dob, _
                                                      .gender = gender, _
                                                      .phone = homePhone}
        ElseIf (theType Is GetType(Probate.Common.Person)) Then
            ' Probate persons get no ssn. The other name and address fields are copied as in the
            ' other branches.
            Return New Probate.Common.Person With {.firstName = firstName, _
                                                       .middleName = middleName, _
                                                       .lastName = lastName, _
                                                       .fml = nameFML, _
                                                       .lfm = nameLFM, _
                                                       .address1 = address1, _
                                                       .address2 = address2, _
                                                       .city = city, _
                                                       .state = state, _
                                                      .stateFull = stateFull, _
                                                       .county = county, _
                                                       .zip = zip, _
                                                       .dob = dob, _
                                                       .gender = gender, _
                                                       .phone = homePhone}
        ElseIf (theType Is GetType(RealEstate.Common.Person)) Then
            Return New RealEstate.Common.Person With {.firstName = firstName, _
                                      .middleName = middleName, _
                                      .lastName = lastName, _
                                      .fml = nameFML, _
                                      .lfm = nameLFM, _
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
                                      .phone = homePhone}
        ElseIf (theType Is GetType(WorkersComp.MA.Employee)) Then
            ' The Employee gets both name forms and homePhone, but no county.
            Return New WorkersComp.MA.Employee With {.firstName = firstName, _
                                      .middleName = middleName, _
                                      .lastName = lastName, _
                                      .nameFML = nameFML, _
                                      .nameLFM = nameLFM, _
                                      .address1 = address1, _
                                      .address2 = address2, _
                                      .city = city, _
                                      .state = state, _
                                      .stateFull = stateFull, _
                                      .zip = zip, _
                                      .ssn = ssn, _
                                      .dob = dob, _
                                      .gender = gender, _
                                      .phone = homePhone}
        ElseIf (theType Is GetType(WorkersComp.MA.Employer)) Then
            ' For the WorkersComp party types, name ends up holding nameFML because the second
            ' assignment replaces the first. Besides the name, only address, city, state, zip and
            ' homePhone are copied, with no county, ssn or dob.
            Dim aParty As New WorkersComp.MA.Employer
            aParty.name = firstName
            aParty.name = nameFML
            aParty.address1 = address1
            aParty.address2 = address2
            aParty.city = city
            aParty.state = state
            aParty.stateFull = stateFull
            aParty.zip = zip
            aParty.phone = homePhone
            Return aParty
        ElseIf (theType Is GetType(WorkersComp.MA.Insurer)) Then
            Dim aParty As New WorkersComp.MA.Insurer
            aParty.name = firstName
            aParty.name = nameFML
            aParty.address1 = address1
            aParty.address2 = address2
            aParty.city = city
            aParty.state = state
            aParty.stateFull = stateFull
            aParty.zip = zip
            aParty.phone = homePhone
            Return aParty
        ElseIf (theType Is GetType(WorkersComp.MA.ThirdParty)) Then
            Dim aParty As New WorkersComp.MA.ThirdParty
            aParty.name = firstName
            aParty.name = nameFML
            aParty.address1 = address1
            aParty.address2 = address2
            aParty.city = city
            aParty.state = state
            aParty.stateFull = stateFull
            aParty.zip = zip
            aParty.phone = homePhone
            Return aParty
        ElseIf (theType Is GetType(WorkersComp.MA.ThirdPartyInsurer)) Then
            Dim aParty As New WorkersComp.MA.ThirdPartyInsurer
            aParty.name = firstName
            aParty.name = nameFML
            aParty.address1 = address1
            aParty.address2 = address2
            aParty.city = city
            aParty.state = state
            aParty.stateFull = stateFull
            aParty.zip = zip
            aParty.phone = homePhone
            Return aParty
        ElseIf (theType Is GetType(WorkersComp.MA.VocationalRehabilitation)) Then
            Dim aParty As New WorkersComp.MA.VocationalRehabilitation
            aParty.name = firstName
            aParty.name = nameFML
            aParty.address1 = address1
            aParty.address2 = address2
            aParty.city = city
            aParty.state = state
            aParty.stateFull = stateFull
            aParty.zip = zip
            aParty.phone = homePhone
            Return aParty
        ElseIf (theType Is GetType(ConsultationData)) Then
            ' A consultation record takes only the first-middle-last name and the ssn.
            Return New ConsultationData With {.name = nameFML, _
                                              .ssn = ssn}
        ElseIf (theType Is GetType(Corporate.MA.Party)) Then
            ' A Corporate party gets the full name and address with county, but no name parts, ssn
            ' or phone.
            Return New Corporate.MA.Party With {.fullName = nameFML, _
                                      .address1 = address1, _
                                      .address2 = address2, _
                                      .city = city, _
                                      .state = state, _
                                      .stateFull = stateFull, _
                                      .county = county, _
                                      .zip = zip}
        Else
            Throw New InvalidCastException("Object of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
        End If
    End Function
    ''' <summary>
    ''' Builds the INSERT text with the column list and the VALUES list in the same order. A new
    ''' field must go in at the same position in both lists, and also into MakeUpdateQuery and
    ''' LoadData. Strings pass through QuoteStringSQL, and the id column is left out for the
    ''' database to fill.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        ' nameFML and nameLFM are read through their getters, so the namefml and namelfm columns
        ' hold the text rebuilt from the name parts at save time.
        Return "INSERT INTO [crPeople] " & _
            "(cRef, firstName, middleName, lastName, namefml, namelfm, Address1, Address2, City, State, StateFull, County, Zip, homephone, workphone, cellphone, pob, dob, isJuvinile, dom, dos, dod, ssn, dss, childsupport, restraining_order, restraining_order_court, health_insurance, siblings, probation_officer, height, weight, citizenship, features_marks, greencard, clothing, school, grade, enrolled, special_ed, gender, mRef, fRef, pRef, aRef, maidenname, isGuardian, employment, reside_with_client, pType, pSelected, MaritalStatus, DLNumber, DLState, Eyes, Hair, Race, Complexion) " & _
            "VALUES (" & _
            QuoteStringSQL(cRef) & ", " & _
            QuoteStringSQL(firstName) & ", " & _
            QuoteStringSQL(middleName) & ", " & _
            QuoteStringSQL(lastName) & ", " & _
            QuoteStringSQL(nameFML) & ", " & _
            QuoteStringSQL(nameLFM) & ", " & _
            QuoteStringSQL(address1) & ", " & _
            QuoteStringSQL(address2) & ", " & _
            QuoteStringSQL(city) & ", " & _
            QuoteStringSQL(state) & ", " & _
            QuoteStringSQL(stateFull) & ", " & _
            QuoteStringSQL(county) & ", " & _
            QuoteStringSQL(zip) & ", " & _
            QuoteStringSQL(homePhone) & ", " & _
            QuoteStringSQL(workPhone) & ", " & _
            QuoteStringSQL(cellPhone) & ", " & _
            QuoteStringSQL(pob) & ", " & _
            QuoteStringSQL(dob) & ", " & _
            isJuvinile.ToString & ", " & _
            QuoteStringSQL(dom) & ", " & _
            QuoteStringSQL(dos) & ", " & _
            QuoteStringSQL(dod) & ", " & _
            QuoteStringSQL(ssn) & ", " & _
            dss.ToString & ", " & _
            childSupport.ToString & ", " & _
            QuoteStringSQL(restraining_order) & ", " & _
            QuoteStringSQL(restraining_order_court) & ", " & _
            QuoteStringSQL(health_insurance) & ", " & _
            QuoteStringSQL(siblings) & ", " & _
            QuoteStringSQL(probation_officer) & ", " & _
            QuoteStringSQL(height) & ", " & _
            QuoteStringSQL(weight) & ", " & _
            QuoteStringSQL(citizenship) & ", " & _
            QuoteStringSQL(features_marks) & ", " & _
            greencard.ToString & ", " & _
            QuoteStringSQL(clothing) & ", " & _
            QuoteStringSQL(school) & ", " & _
            QuoteStringSQL(grade) & ", " & _
            enrolled.ToString & ", " & _
            special_ed.ToString & ", " & _
            QuoteStringSQL(gender) & ", " & _
            QuoteStringSQL(mRef) & ", " & _
            QuoteStringSQL(fRef) & ", " & _
            QuoteStringSQL(pRef) & ", " & _
            QuoteStringSQL(aRef) & ", " & _
            QuoteStringSQL(maidenName) & ", " & _
            isGuardian.ToString & ", " & _
            QuoteStringSQL(employment) & ", " & _
            reside_with_client.ToString & ", " & _
            QuoteStringSQL(pType) & ", " & _
            pSelected.ToString & ", " & _
            QuoteStringSQL(maritalStatus) & ", " & _
            QuoteStringSQL(DLNumber) & ", " & _
            QuoteStringSQL(DLState) & ", " & _
            QuoteStringSQL(eyes) & ", " & _
            QuoteStringSQL(hair) & ", " & _
            QuoteStringSQL(race) & ", " & _
            QuoteStringSQL(complexion) & ")"
    End Function
    ''' <summary>
    ''' Sets every persisted column from the current fields for the row with this object's id. There
    ''' is no partial update, so each Save rewrites all columns whichever properties changed.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [crPeople] " & _
            "SET cRef=" & QuoteStringSQL(cRef) & ", " & _
            "firstname=" & QuoteStringSQL(firstName) & ", " & _
            "middlename=" & QuoteStringSQL(middleName) & ", " & _
            "lastname=" & QuoteStringSQL(lastName) & ", " & _
            "namefml=" & QuoteStringSQL(nameFML) & ", " & _
            "namelfm=" & QuoteStringSQL(nameLFM) & ", " & _
            "address1=" & QuoteStringSQL(address1) & ", " & _
            "address2=" & QuoteStringSQL(address2) & ", " & _
            "city=" & QuoteStringSQL(city) & ", " & _
            "state=" & QuoteStringSQL(state) & ", " & _
            "stateFull=" & QuoteStringSQL(stateFull) & ", " & _
            "county=" & QuoteStringSQL(county) & ", " & _
            "zip=" & QuoteStringSQL(zip) & ", " & _
            "homephone=" & QuoteStringSQL(homePhone) & ", " & _
            "workphone=" & QuoteStringSQL(workPhone) & ", " & _
            "cellphone=" & QuoteStringSQL(cellPhone) & ", " & _
            "pob=" & QuoteStringSQL(pob) & ", " & _
            "dob=" & QuoteStringSQL(dob) & ", " & _
            "isJuvinile=" & isJuvinile.ToString & ", " & _
            "dom=" & QuoteStringSQL(dom) & ", " & _
            "dos=" & QuoteStringSQL(dos) & ", " & _
            "dod=" & QuoteStringSQL(dod) & ", " & _
            "ssn=" & QuoteStringSQL(ssn) & ", " & _
            "dss=" & dss.ToString & ", " & _
            "childsupport=" & childSupport.ToString & ", " & _
            "restraining_order=" & QuoteStringSQL(restraining_order) & ", " & _
            "restraining_order_court=" & QuoteStringSQL(restraining_order_court) & ", " & _
            "health_insurance=" & QuoteStringSQL(health_insurance) & ", " & _
            "siblings=" & QuoteStringSQL(siblings) & ", " & _
            "probation_officer=" & QuoteStringSQL(probation_officer) & ", " & _
            "height=" & QuoteStringSQL(height) & ", " & _
            "weight=" & QuoteStringSQL(weight) & ", " & _
            "citizenship=" & QuoteStringSQL(citizenship) & ", " & _
            "features_marks=" & QuoteStringSQL(features_marks) & ", " & _
            "greencard=" & greencard.ToString & ", " & _
            "clothing=" & QuoteStringSQL(clothing) & ", " & _
            "school=" & QuoteStringSQL(school) & ", " & _
            "grade=" & QuoteStringSQL(grade) & ", " & _
            "enrolled=" & enrolled.ToString & ", " & _
            "special_ed=" & special_ed.ToString & ", " & _
            "gender=" & QuoteStringSQL(gender) & ", " & _
            "mRef=" & QuoteStringSQL(mRef) & ", " & _
            "fRef=" & QuoteStringSQL(fRef) & ", " & _
            "pRef=" & QuoteStringSQL(pRef) & ", " & _
            "aRef=" & QuoteStringSQL(aRef) & ", " & _
            "maidenname=" & QuoteStringSQL(maidenName) & ", " & _
            "isGuardian=" & isGuardian.ToString & ", " & _
            "employment=" & QuoteStringSQL(employment) & ", " & _
            "reside_with_client=" & reside_with_client.ToString & ", " & _
            "pType=" & QuoteStringSQL(pType) & ", " & _
            "pSelected=" & pSelected.ToString & ", " & _
            "MaritalStatus=" & QuoteStringSQL(maritalStatus) & ", " & _
            "DLNumber=" & QuoteStringSQL(DLNumber) & ", " & _
            "DLState=" & QuoteStringSQL(DLState) & ", " & _
            "Eyes=" & QuoteStringSQL(eyes) & ", " & _
            "hair=" & QuoteStringSQL(hair) & ", " & _
            "race=" & QuoteStringSQL(race) & ", " & _
            "Complexion=" & QuoteStringSQL(complexion) & " " & _
            "WHERE id=" & id
    End Function
    ''' <summary>
    ''' Builds a Person from the reader's current row; the caller must already have called Read and
    ''' keeps ownership of the reader. A DBNull column leaves the field at its initial value, and a
    ''' column name absent from the result makes the reader's indexer throw.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As Person
        Dim tmpData As New Person
        With tmpData
            ' Values pass through the property setters, which set hasChanged and raise
            ' PropertyChanged on the fresh object. No one can be subscribed yet, but the flag must
            ' be cleared at the end.
            If Not IsDBNull(theData("id")) Then .id = CType(theData("id"), Int64)
            If Not IsDBNull(theData("cRef")) Then .cRef = CType(theData("cRef"), String)
            If Not IsDBNull(theData("firstname")) Then .firstName = CType(theData("firstname"), String)
            If Not IsDBNull(theData("middlename")) Then .middleName = CType(theData("middlename"), String)
            If Not IsDBNull(theData("lastname")) Then .lastName = CType(theData("lastname"), String)
            ' The stored namefml only counts when all three name parts are empty. Otherwise the
            ' nameFML getter rebuilds the name from the parts loaded just above.
            If Not IsDBNull(theData("namefml")) Then .nameFML = CType(theData("namefml"), String)
            If Not IsDBNull(theData("namelfm")) Then .nameLFM = CType(theData("namelfm"), String)
            If Not IsDBNull(theData("address1")) Then .address1 = CType(theData("address1"), String)
            If Not IsDBNull(theData("address2")) Then .address2 = CType(theData("address2"), String)
            If Not IsDBNull(theData("city")) Then .city = CType(theData("city"), String)
            If Not IsDBNull(theData("state")) Then .state = CType(theData("state"), String)
            If Not IsDBNull(theData("stateFull")) Then .stateFull = CType(theData("stateFull"), String)
            If Not IsDBNull(theData("county")) Then .county = CType(theData("county"), String)
            If Not IsDBNull(theData("zip")) Then .zip = CType(theData("zip"), String)
            If Not IsDBNull(theData("homephone")) Then .homePhone = CType(theData("homephone"), String)
            If Not IsDBNull(theData("workphone")) Then .workPhone = CType(theData("workphone"), String)
            If Not IsDBNull(theData("cellphone")) Then .cellPhone = CType(theData("cellphone"), String)
            If Not IsDBNull(theData("pob")) Then .pob = CType(theData("pob"), String)
            If Not IsDBNull(theData("dob")) Then .dob = CType(theData("dob"), String)
            If Not IsDBNull(theData("isJuvinile")) Then .isJuvinile = CType(theData("isJuvinile"), Boolean)
            If Not IsDBNull(theData("dom")) Then .dom = CType(theData("dom"), String)
            If Not IsDBNull(theData("dos")) Then .dos = CType(theData("dos"), String)
            If Not IsDBNull(theData("dod")) Then .dod = CType(theData("dod"), String)
            If Not IsDBNull(theData("ssn")) Then .ssn = CType(theData("ssn"), String)
            If Not IsDBNull(theData("dss")) Then .dss = CType(theData("dss"), Boolean)
            If Not IsDBNull(theData("childsupport")) Then .childSupport = CType(theData("childsupport"), Boolean)
            If Not IsDBNull(theData("restraining_order")) Then .restraining_order = CType(theData("restraining_order"), String)
            If Not IsDBNull(theData("restraining_order_court")) Then .restraining_order_court = CType(theData("restraining_order_court"), String)
            If Not IsDBNull(theData("health_insurance")) Then .health_insurance = CType(theData("health_insurance"), String)
            If Not IsDBNull(theData("siblings")) Then .siblings = CType(theData("siblings"), String)
            If Not IsDBNull(theData("probation_officer")) Then .probation_officer = CType(theData("probation_officer"), String)
            If Not IsDBNull(theData("height")) Then .height = CType(theData("height"), String)
            If Not IsDBNull(theData("weight")) Then .weight = CType(theData("weight"), String)
            If Not IsDBNull(theData("citizenship")) Then .citizenship = CType(theData("citizenship"), String)
            If Not IsDBNull(theData("features_marks")) Then .features_marks = CType(theData("features_marks"), String)
            If Not IsDBNull(theData("greencard")) Then .greencard = CType(theData("greencard"), Boolean)
            If Not IsDBNull(theData("clothing")) Then .clothing = CType(theData("clothing"), String)
            If Not IsDBNull(theData("school")) Then .school = CType(theData("school"), String)
            If Not IsDBNull(theData("grade")) Then .grade = CType(theData("grade"), String)
            If Not IsDBNull(theData("enrolled")) Then .enrolled = CType(theData("enrolled"), Boolean)
            If Not IsDBNull(theData("special_ed")) Then .special_ed = CType(theData("special_ed"), Boolean)
            If Not IsDBNull(theData("gender")) Then .gender = CType(theData("gender"), String)
            If Not IsDBNull(theData("mRef")) Then .mRef = CType(theData("mRef"), String)
            If Not IsDBNull(theData("fRef")) Then .fRef = CType(theData("fRef"), String)
            If Not IsDBNull(theData("pRef")) Then .pRef = CType(theData("pRef"), String)
            If Not IsDBNull(theData("aRef")) Then .aRef = CType(theData("aRef"), String)
            If Not IsDBNull(theData("maidenname")) Then .maidenName = CType(theData("maidenname"), String)
            If Not IsDBNull(theData("isGuardian")) Then .isGuardian = CType(theData("isGuardian"), Boolean)
            If Not IsDBNull(theData("employment")) Then .employment = CType(theData("employment"), String)
            If Not IsDBNull(theData("reside_with_client")) Then .reside_with_client = CType(theData("reside_with_client"), Boolean)
            If Not IsDBNull(theData("pType")) Then .pType = CType(theData("pType"), String)
            If Not IsDBNull(theData("pSelected")) Then .pSelected = CType(theData("pSelected"), Boolean)
            If Not IsDBNull(theData("MaritalStatus")) Then .maritalStatus = CType(theData("MaritalStatus"), String)
            If Not IsDBNull(theData("DLNumber")) Then .DLNumber = CType(theData("DLNumber"), String)
            If Not IsDBNull(theData("DLState")) Then .DLState = CType(theData("DLState"), String)
            If Not IsDBNull(theData("Eyes")) Then .eyes = CType(theData("Eyes"), String)
            If Not IsDBNull(theData("Hair")) Then .hair = CType(theData("Hair"), String)
            If Not IsDBNull(theData("Race")) Then .race = CType(theData("Race"), String)
            If Not IsDBNull(theData("Complexion")) Then .complexion = CType(theData("Complexion"), String)
        End With ' tmpData
        ' Clearing the flag last marks the loaded object as matching its row, undoing what the
        ' setters above did to it.
        tmpData.hasChanged = False
        Return tmpData
    End Function
    ''' <summary>
    ''' Returns, as an ArrayList of Person objects in the order the reader yields them, every Person
    ''' whose cRef equals the case id as text. A case id of 0 gives an empty list without touching
    ''' the database, and so does a connection that is not open after dbConnect.
    ''' </summary>
    Public Shared Function GetPeople(ByVal theCaseID As Int64) As ArrayList
        Dim tmpList As New ArrayList
        If theCaseID = 0 Then Return tmpList
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            ' The numeric id is turned into text and quoted because cRef is compared as a string,
            ' so case 42 matches cRef "42".
            Using myCommand As DbCommand = NewCommand("SELECT * FROM [crPeople] WHERE cRef=" & QuoteStringSQL(CStr(theCaseID)))
                Try
                    Using theData As DbDataReader = myCommand.ExecuteReader()
                        If theData.HasRows Then
                            Do While theData.Read
                                Dim tmpData As Person = LoadData(theData)
                                tmpList.Add(tmpData)
                            Loop
                        End If ' If theData.HasRows 
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' A read error is logged and rethrown as a DataException, and no list is
                    ' returned.
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return tmpList
    End Function
    ''' <summary>
    ''' Loads every row of crPeople regardless of case. Otherwise it behaves like the case-filtered
    ''' overload, including the empty list when the connection is not open.
    ''' </summary>
    Public Shared Function GetPeople() As ArrayList
        Dim tmpList As New ArrayList
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using myCommand As DbCommand = NewCommand("SELECT * FROM [crPeople]")
                Try
                    Using theData As DbDataReader = myCommand.ExecuteReader()
                        If theData.HasRows Then
                            Do While theData.Read
                                Dim tmpData As Person = LoadData(theData)
                                tmpList.Add(tmpData)
                            Loop
                        End If ' If theData.HasRows 
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return tmpList
    End Function
    ''' <summary>
    ''' Returns the Person whose id equals theID. A new blank Person with default field values is
    ''' returned instead when theID is Nothing, empty or not numeric, when no row matches, or when
    ''' the connection is not open. The Mother and Father properties depend on this to read fields
    ''' without testing for Nothing.
    ''' </summary>
    Public Shared Function GetPerson(ByVal theID As String) As Person
        Dim tmpData As New Person
        ' IsNumeric rejects Nothing and empty text, and OrElse stops before theID.Length is
        ' evaluated, so a Nothing id never reaches the Length call.
        If IsNumeric(theID) = False OrElse theID.Length = 0 Then Return tmpData
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using myCommand As DbCommand = NewCommand("SELECT * FROM [crPeople] WHERE id=" & theID)
                Try
                    Using theData As DbDataReader = myCommand.ExecuteReader()
                        If theData.HasRows Then
                            ' Only the first row is read, so if several rows shared this id the
                            ' rest would be ignored.
                            theData.Read()
                            tmpData = LoadData(theData)
                        End If ' If theData.HasRows 
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single party: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return tmpData
    End Function
End Class
End Namespace
