' Holds one party's name, address, identity and contact details as strings, and tracks edits
' through a changed flag and PropertyChanged events. The name getters rebuild the full-name
' strings from the first, middle and last names and cache the result, so reading them can change
' state. AddressString joins the address parts into one line for display. ConvertTo copies the
' fields into a new object of one of the case-specific types, and UpdateSource writes them back
' into the object held in SourceObject. UpdateSource does nothing until SourceObject has been
' assigned, and nothing in the class clears the changed flag except its own setter.
Imports System.ComponentModel
Namespace TLCommon
''' <summary>
''' Contians general methods and properties used by all common party objects through the ICommonParty interface.
''' </summary>
Public Class CommonParty
    Implements ICommonParty, INotifyPropertyChanged, ICloneable

    ''' <summary>
    ''' Set to True by the tracked setters when a value differs, and by the two name getters when
    ''' they rebuild their cached name; only the public hasChanged setter can set it back to False.
    ''' </summary>
    Private m_hasChanged As Boolean

    ''' <summary>
    ''' Held as Object; its run-time type alone decides which branch UpdateSource takes.
    ''' </summary>
    Private m_sourceObject As Object

    Private m_case_id As Integer
    ''' <summary>
    ''' String fields start as empty strings, so the getters return "" rather than Nothing until a
    ''' caller assigns Nothing. Visual Basic's = and &lt;&gt; treat Nothing and "" as equal, so
    ''' replacing one with the other does not set hasChanged.
    ''' </summary>
    Private m_role As String = String.Empty
    ''' <summary>
    ''' Each of these two name fields holds either the value last assigned through the setter or the
    ''' name last built by the getter, whichever came later.
    ''' </summary>
    Private m_nameFML As String = String.Empty
    Private m_nameLFM As String = String.Empty
    Private m_firstName As String = String.Empty
    Private m_middleName As String = String.Empty
    Private m_lastName As String = String.Empty
    Private m_maidenName As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_county As String = String.Empty

    Private m_dob As String = String.Empty
    Private m_ssn As String = String.Empty
    Private m_gender As String = String.Empty

    Private m_home_phone As String = String.Empty
    Private m_cell_phone As String = String.Empty
    Private m_work_phone As String = String.Empty
    Private m_email As String = String.Empty

#Region "Properties"

    ''' <summary>
    ''' Returns boolean of whether or not any information stored in this party object has changed.
    ''' </summary>
    Public Property hasChanged As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(value As Boolean)
            ' The only way shown to clear the flag. Assigning it raises no PropertyChanged event.
            m_hasChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Object containing accessor to the original case type object.
    ''' </summary>
    Public Property SourceObject As Object
        Set(value As Object)
            ' Plain storage, with no change tracking. Assigning an object here copies none of its
            ' fields into this party; only UpdateSource reads it.
            m_sourceObject = value
        End Set
        Get
            Return m_sourceObject
        End Get
    End Property

    ''' <summary>
    ''' Like role below, plain storage: neither sets hasChanged nor raises PropertyChanged, and
    ''' neither ConvertTo nor UpdateSource copies it.
    ''' </summary>
    Public Property case_id As Integer
        Get
            Return m_case_id
        End Get
        Set(value As Integer)
            m_case_id = value
        End Set
    End Property

    ''' <summary>
    ''' Role of individual within case.
    ''' </summary>
    Public Property role As String
        Get
            Return m_role
        End Get
        Set(value As String)
            m_role = value
        End Set
    End Property

    Public Property nameFML As String
        Set(value As String)
            ' The stored value is only returned while first, middle and last names are all empty;
            ' otherwise the next Get overwrites it with the built name. PropertyChanged is raised
            ' even when the value is unchanged.
            If m_nameFML <> value Then hasChanged = True

            m_nameFML = value
            NotifyPropertyChanged("nameFML")
        End Set
        Get
            ' The name is rebuilt on every read from the three name parts. Parts are joined with
            ' single spaces and empty parts are skipped, so no double or leading spaces appear.
            Dim stageName As String = String.Empty

            ' These go through the public setters, so a plain read of nameFML can raise
            ' PropertyChanged for firstName, middleName or lastName. hasChanged stays False here
            ' because Nothing <> "" is False in Visual Basic.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            ' When all three parts are empty, the name falls back to whatever was assigned through
            ' the setter, or to "" if nothing was.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If Not String.IsNullOrEmpty(m_nameFML) Then
                    stageName = m_nameFML
                Else
                    stageName = String.Empty
                End If
            Else
                'Build name
                stageName = String.Empty
                ' Example: first "Ann", middle "", last "Lee" gives "Ann", skips the middle name,
                ' then gives "Ann Lee". With only a middle name "B" the result is just "B".
                If firstName.Length > 0 Then stageName = firstName
                If middleName.Length > 0 Then
                    If stageName.Length > 0 Then
                        stageName = stageName & " " & middleName
                    Else
                        stageName = middleName
                    End If
                End If
                If lastName.Length > 0 Then
                    If stageName.Length > 0 Then
                        stageName = stageName & " " & lastName
                    Else
                        stageName = lastName
                    End If
                End If
            End If

            ' Caches the built name and marks the party changed when it differs. No
            ' PropertyChanged is raised for nameFML here, so ToString, Equals and GetHashCode,
            ' which all read this property, can set hasChanged silently.
            If stageName <> m_nameFML Then
                m_nameFML = stageName
                hasChanged = True
            End If

            Return m_nameFML
        End Get
    End Property

    Public Property nameLFM As String
        Set(value As String)
            ' Same rule as the nameFML setter: the stored value only survives while all three name
            ' parts are empty.
            If m_nameLFM <> value Then hasChanged = True

            m_nameLFM = value
            NotifyPropertyChanged("nameLFM")
        End Set
        Get
            Dim stageName As String = String.Empty

            ' As in nameFML, a Nothing name part is first replaced with an empty string.
            If firstName Is Nothing Then firstName = String.Empty
            If middleName Is Nothing Then middleName = String.Empty
            If lastName Is Nothing Then lastName = String.Empty
            ' Falls back to the assigned value when no name parts are present, as in nameFML.
            If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
                If Not String.IsNullOrEmpty(m_nameLFM) Then
                    stageName = m_nameLFM
                Else
                    stageName = String.Empty
                End If
            Else
                'Build name
                If lastName.Length > 0 Then
                    If stageName.Length > 0 Then
                        stageName = stageName & " " & lastName
                    Else
                        stageName = lastName
                    End If
                End If
                If firstName.Length > 0 Then
                    If stageName.Length > 0 Then
                        stageName = stageName & ", " & firstName
                    Else
                        stageName = firstName
                    End If
                End If
                If middleName.Length > 0 Then
                    If stageName.Length > 0 Then
                        stageName = stageName & " " & middleName
                    Else
                        stageName = middleName
                    End If
                End If
            End If

            ' Same caching rule as nameFML: a differing result sets hasChanged without raising
            ' PropertyChanged.
            If stageName <> m_nameLFM Then
                m_nameLFM = stageName
                hasChanged = True
            End If

            Return m_nameLFM
        End Get
    End Property

    Public Property firstName As String
        Set(value As String)
            ' Every tracked setter follows this pattern. The flag is only ever raised, never
            ' lowered, and the comparison uses Visual Basic string equality. The event is raised
            ' whether or not the value changed.
            If m_firstName <> value Then hasChanged = True

            m_firstName = value
            NotifyPropertyChanged("firstName")
        End Set
        Get
            Return m_firstName
        End Get
    End Property

    Public Property middleName As String
        Set(value As String)
            If m_middleName <> value Then hasChanged = True

            m_middleName = value
            NotifyPropertyChanged("middleName")
        End Set
        Get
            Return m_middleName
        End Get
    End Property

    Public Property lastName As String
        Set(value As String)
            If m_lastName <> value Then hasChanged = True

            m_lastName = value
            NotifyPropertyChanged("lastName")
        End Set
        Get
            Return m_lastName
        End Get
    End Property

    ''' <summary>
    ''' Not copied by ConvertTo or UpdateSource, and not part of Equals or GetHashCode.
    ''' </summary>
    Public Property maidenName As String
        Set(value As String)
            If m_maidenName <> value Then hasChanged = True

            m_maidenName = value
            NotifyPropertyChanged("maidenName")
        End Set
        Get
            Return m_maidenName
        End Get
    End Property

    Public Property address1 As String
        Set(value As String)
            If m_address1 <> value Then hasChanged = True

            m_address1 = value
            NotifyPropertyChanged("address1")
        End Set
        Get
            Return m_address1
        End Get
    End Property

    Public Property address2 As String
        Set(value As String)
            If m_address2 <> value Then hasChanged = True

            m_address2 = value
            NotifyPropertyChanged("address2")
        End Set
        Get
            Return m_address2
        End Get
    End Property

    Public Property city As String
        Set(value As String)
            If m_city <> value Then hasChanged = True

            m_city = value
            NotifyPropertyChanged("city")
        End Set
        Get
            Return m_city
        End Get
    End Property

    Public Property state As String
        Set(value As String)
            If m_state <> value Then hasChanged = True

            m_state = value
            NotifyPropertyChanged("state")
        End Set
        Get
            Return m_state
        End Get
    End Property

    ''' <summary>
    ''' Kept separately from state; neither is derived from the other here, and AddressString uses
    ''' only state.
    ''' </summary>
    Public Property stateFull As String
        Set(value As String)
            If m_stateFull <> value Then hasChanged = True

            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
        Get
            Return m_stateFull
        End Get
    End Property

    Public Property zip As String
        Set(value As String)
            If m_zip <> value Then hasChanged = True

            m_zip = value
            NotifyPropertyChanged("zip")
        End Set
        Get
            Return m_zip
        End Get
    End Property

    ''' <summary>
    ''' Used by AddressString with a " County" suffix. It is not part of Equals or GetHashCode.
    ''' </summary>
    Public Property county As String
        Set(value As String)
            If m_county <> value Then hasChanged = True

            m_county = value
            NotifyPropertyChanged("county")
        End Set
        Get
            Return m_county
        End Get
    End Property

    ''' <summary>
    ''' Held as free text. It is neither parsed nor checked here and is copied as is.
    ''' </summary>
    Public Property dob As String
        Set(value As String)
            If m_dob <> value Then hasChanged = True

            m_dob = value
            NotifyPropertyChanged("dob")
        End Set
        Get
            Return m_dob
        End Get
    End Property

    ''' <summary>
    ''' Copied to most conversion targets. The Probate, Corporate and name-only WorkersComp types do
    ''' not receive it.
    ''' </summary>
    Public Property ssn As String
        Set(value As String)
            If m_ssn <> value Then hasChanged = True

            m_ssn = value
            NotifyPropertyChanged("ssn")
        End Set
        Get
            Return m_ssn
        End Get
    End Property

    Public Property gender As String
        Set(value As String)
            If m_gender <> value Then hasChanged = True

            m_gender = value
            NotifyPropertyChanged("gender")
        End Set
        Get
            Return m_gender
        End Get
    End Property

    ''' <summary>
    ''' The target's single phone field is filled from this value in ConvertTo. The same holds in
    ''' UpdateSource, apart from the WorkersComp types that receive work_phone.
    ''' </summary>
    Public Property home_phone As String
        Set(value As String)
            If m_home_phone <> value Then hasChanged = True

            m_home_phone = value
            NotifyPropertyChanged("home_phone")
        End Set
        Get
            Return m_home_phone
        End Get
    End Property

    Public Property cell_phone As String
        Set(value As String)
            If m_cell_phone <> value Then hasChanged = True

            m_cell_phone = value
            NotifyPropertyChanged("cell_phone")
        End Set
        Get
            Return m_cell_phone
        End Get
    End Property

    ''' <summary>
    ''' ConvertTo never copies this. UpdateSource writes it to Criminal.MA.Person and, as the phone,
    ''' to the WorkersComp Employer, Insurer, ThirdPartyInsurer and VocationalRehabilitation types.
    ''' </summary>
    Public Property work_phone As String
        Set(value As String)
            If m_work_phone <> value Then hasChanged = True

            m_work_phone = value
            NotifyPropertyChanged("work_phone")
        End Set
        Get
            Return m_work_phone
        End Get
    End Property

    ''' <summary>
    ''' Copied only to targets that have an email field: the Divorce Party, GenLit, PersonalInjury,
    ''' Probate and RealEstate types.
    ''' </summary>
    Public Property email As String
        Set(value As String)
            If m_email <> value Then hasChanged = True

            m_email = value
            NotifyPropertyChanged("email")
        End Set
        Get
            Return m_email
        End Get
    End Property

#End Region

#Region "Read Only properties"

    ''' <summary>
    ''' Builds a one-line address from the non-empty parts. Example: "12 Elm St", "", "Springfield",
    ''' "Hampden", "MA", "01101" gives "12 Elm St, Springfield, Hampden County, MA 01101". stateFull
    ''' is not used.
    ''' </summary>
    Public ReadOnly Property AddressString As String
        Get
            Dim strs As New Text.StringBuilder

            ' Each part is appended only when it is non-empty, and a separator is added only when
            ' something precedes it, so the result never starts with a comma. All parts empty
            ' gives "".
            If Not String.IsNullOrEmpty(address1) Then strs.Append(address1)

            If Not String.IsNullOrEmpty(address2) Then
                If strs.Length > 0 Then
                    strs.Append(", ")
                End If
                strs.Append(address2)
            End If

            If Not String.IsNullOrEmpty(city) Then
                If strs.Length > 0 Then
                    strs.Append(", ")
                End If
                strs.Append(city)
            End If

            If Not String.IsNullOrEmpty(county) Then
                If strs.Length > 0 Then
                    strs.Append(", ")
                End If
                strs.Append(county)
                ' The suffix is added to any non-empty county, even one that already ends in
                ' "County".
                strs.Append(" County")
            End If

            If Not String.IsNullOrEmpty(state) Then
                If strs.Length > 0 Then
                    strs.Append(", ")
                End If
                strs.Append(state)
            End If

            ' The zip is joined with a space instead of a comma, so it follows the state as "MA
            ' 01101".
            If Not String.IsNullOrEmpty(zip) Then
                If strs.Length > 0 Then
                    strs.Append(" ")
                End If
                strs.Append(zip)
            End If

            Return strs.ToString
        End Get
    End Property

#End Region

    Public Overrides Function [Equals](obj As Object) As Boolean
        ' Requires the exact same run-time type, so an instance of a derived class never equals a
        ' CommonParty.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        ' A quick reject using the hash. zip affects the result only through this check, because
        ' it is missing from the field list below.
        If Not GetHashCode().Equals(obj.GetHashCode()) Then
            Return False
        End If
        ' obj is typed Object, so these members are resolved at run time. Only the listed fields
        ' are compared: county, nameLFM, maidenName, the phones, email, role, case_id and
        ' SourceObject are ignored. Reading nameFML on both objects may rebuild their caches and
        ' set hasChanged.
        If address1 = obj.address1 And _
          address2 = obj.address2 And _
          city = obj.city And _
          firstName = obj.firstName And _
          middleName = obj.middleName And _
          lastName = obj.lastName And _
          nameFML = obj.nameFML And _
          state = obj.state And _
          stateFull = obj.stateFull And _
          dob = obj.dob And _
          ssn = obj.ssn And _
          gender = obj.gender Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' A field holding Nothing is hashed as an empty string, in line with how Visual Basic
    ''' compares Nothing with an empty string. XOR lets equal values cancel: firstName and lastName both "Lee" add
    ''' nothing to the hash.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' nameFML is read through its getter, so hashing can update m_nameFML and hasChanged. The
        ' hash changes whenever any listed field changes, so a party should not be edited while it
        ' is a key in a hash-based collection.
        Return If(address1, String.Empty).GetHashCode Xor If(address2, String.Empty).GetHashCode Xor If(city, String.Empty).GetHashCode _
               Xor If(firstName, String.Empty).GetHashCode Xor If(middleName, String.Empty).GetHashCode Xor If(lastName, String.Empty).GetHashCode _
               Xor If(nameFML, String.Empty).GetHashCode Xor If(state, String.Empty).GetHashCode Xor If(stateFull, String.Empty).GetHashCode _
               Xor If(zip, String.Empty).GetHashCode Xor If(dob, String.Empty).GetHashCode Xor If(ssn, String.Empty).GetHashCode Xor If(gender, String.Empty).GetHashCode
    End Function

    Public Overrides Function ToString() As String
        ' Returns the rebuilt full name, with the same side effects as reading nameFML.
        Return nameFML
    End Function

    ''' <summary>
    ''' Raised by every tracked setter and by the name getters' writes to the name parts. It is not
    ''' raised for hasChanged, role, case_id, SourceObject or the cached full names.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(propertyName As String)
        ' RaiseEvent runs the handlers synchronously and does nothing when there are no
        ' subscribers.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Matches the requested type by exact identity with Is, so a subclass of a listed type falls
    ''' through to the exception. Each branch builds a new object and copies the fields that target
    ''' type has. The result is not stored in SourceObject.
    ''' </summary>
    Public Function ConvertTo(theType As System.Type) As Object Implements ICommonParty.ConvertTo
        If theType Is GetType(CommonParty) Then
            ' The assignment to the function name becomes the return value when End Function is
            ' reached. It returns this same instance, not a copy, so edits to the result change
            ' this party.
            ConvertTo = Me

        ElseIf theType Is GetType(Criminal.MA.Person) Then
            ' Both name forms come from the getters, so the target receives the built names rather
            ' than the values last assigned.
            Dim party As Criminal.MA.Person = New Criminal.MA.Person
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.nameFML = nameFML
            party.nameLFM = nameLFM
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.county = county
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            party.homePhone = home_phone
            Return party

        ElseIf theType Is GetType(Divorce.Common.Child) Then
            ' Child receives only the first-middle-last full name, and no county, phone or email.
            Dim party As New Divorce.Common.Child
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.fullName = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            Return party

        ElseIf theType Is GetType(Divorce.Common.Party) Then
            ' fullName takes the first-middle-last form; phone comes from home_phone.
            Dim party As New Divorce.Common.Party
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.fullName = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.county = county
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            party.phone = home_phone
            party.email = email
            Return party

        ElseIf theType Is GetType(GenLit.MA.Person) Then
            ' fml and lfm receive the two built name forms.
            Dim party As New GenLit.MA.Person
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.fml = nameFML
            party.lfm = nameLFM
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.county = county
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            party.phone = home_phone
            party.email = email
            Return party

        ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
            ' Same as GenLit except that county is not copied.
            Dim party As New PersonalInjury.MA.Person
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.fml = nameFML
            party.lfm = nameLFM
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            party.phone = home_phone
            party.email = email
            Return party

        ElseIf theType Is GetType(Probate.Common.Person) Then
            ' ssn is not copied for Probate.
            Dim party As New Probate.Common.Person
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.fml = nameFML
            party.lfm = nameLFM
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.county = county
            party.zip = zip
            party.dob = dob
            party.gender = gender
            party.phone = home_phone
            party.email = email
            Return party

        ElseIf theType Is GetType(RealEstate.Common.Person) Then
            Dim party As New RealEstate.Common.Person
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.fml = nameFML
            party.lfm = nameLFM
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.county = county
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            party.phone = home_phone
            party.email = email
            Return party

        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employee) Then
            Dim party As New WorkersComp.MA.Employee
            party.firstName = firstName
            party.middleName = middleName
            party.lastName = lastName
            party.nameFML = nameFML
            party.nameLFM = nameLFM
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.ssn = ssn
            party.dob = dob
            party.gender = gender
            party.phone = home_phone
            Return party

        ElseIf theType Is GetType(WorkersComp.MA.Employer) Then
            Dim party As New WorkersComp.MA.Employer
            ' name is assigned twice, so the value that remains is nameFML. The same holds in the
            ' four branches below.
            party.name = firstName
            party.name = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.phone = home_phone
            Return party

        ElseIf theType Is GetType(WorkersComp.MA.Insurer) Then
            Dim party As New WorkersComp.MA.Insurer
            party.name = firstName
            party.name = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.phone = home_phone
            Return party

        ElseIf theType Is GetType(WorkersComp.MA.ThirdParty) Then
            Dim party As New WorkersComp.MA.ThirdParty
            party.name = firstName
            party.name = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.phone = home_phone
            Return party

        ElseIf theType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
            Dim party As New WorkersComp.MA.ThirdPartyInsurer
            party.name = firstName
            party.name = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.phone = home_phone
            Return party

        ElseIf theType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
            Dim party As New WorkersComp.MA.VocationalRehabilitation
            party.name = firstName
            party.name = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.zip = zip
            party.phone = home_phone
            Return party

        ElseIf theType Is GetType(Corporate.MA.Party) Then
            ' Corporate receives only the full name and the address fields: no phone, ssn, dob or
            ' gender.
            Dim party As New Corporate.MA.Party
            party.fullName = nameFML
            party.address1 = address1
            party.address2 = address2
            party.city = city
            party.state = state
            party.stateFull = stateFull
            party.county = county
            party.zip = zip
            Return party

        ElseIf theType Is GetType(ConsultationData) Then
            ' Only the full name and ssn carry over.
            Dim party As New ConsultationData
            party.name = nameFML
            party.ssn = ssn
            Return party

        Else
            ' Any type not listed above, including Object, ends here.
            Throw New InvalidCastException("Party of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")

        End If

    End Function


    ''' <summary>
    ''' Updates stored Source Object (meta data) with current information.
    ''' </summary>
    Public Sub UpdateSource()


        ' Does nothing when no source object is set. hasChanged is left as it is in every case, so
        ' callers must clear it themselves.
        If SourceObject IsNot Nothing Then

            ' Branches compare exact types, as in ConvertTo. A source of any type not listed
            ' reaches the exception at the end.
            Dim objType As Type = SourceObject.GetType

            If objType Is GetType(Criminal.MA.Person) Then
                ' CType only casts the reference; the writes below land in the same object that
                ' anyone else holding SourceObject sees.
                Dim party As Criminal.MA.Person = CType(SourceObject, Criminal.MA.Person)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.nameFML = nameFML
                party.nameLFM = nameLFM
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.county = county
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender
                party.homePhone = home_phone
                ' Criminal is the only target here that receives cell_phone and work_phone. Email
                ' is written back only to the types that ConvertTo copies it to.
                party.cellPhone = cell_phone
                party.workPhone = work_phone

            ElseIf objType Is GetType(Divorce.Common.Child) Then
                ' Child receives no county, phone or email, matching what ConvertTo copies for it.
                Dim party As Divorce.Common.Child = CType(Me.SourceObject, Divorce.Common.Child)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.fullName = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender

            ElseIf objType Is GetType(Divorce.Common.Party) Then
                Dim party As Divorce.Common.Party = CType(Me.SourceObject, Divorce.Common.Party)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.fullName = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.county = county
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender
                party.phone = home_phone
                party.email = email

            ElseIf objType Is GetType(GenLit.MA.Person) Then
                Dim party As GenLit.MA.Person = CType(Me.SourceObject, GenLit.MA.Person)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.fml = nameFML
                party.lfm = nameLFM
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.county = county
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender
                party.phone = home_phone
                party.email = email

            ElseIf objType Is GetType(PersonalInjury.MA.Person) Then
                Dim party As PersonalInjury.MA.Person = CType(Me.SourceObject, PersonalInjury.MA.Person)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.fml = nameFML
                party.lfm = nameLFM
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender
                party.phone = home_phone
                party.email = email

            ElseIf objType Is GetType(Probate.Common.Person) Then
                Dim party As Probate.Common.Person = CType(Me.SourceObject, Probate.Common.Person)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.fml = nameFML
                party.lfm = nameLFM
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.county = county
                party.zip = zip
                party.dob = dob
                party.gender = gender
                party.phone = home_phone
                party.email = email

            ElseIf objType Is GetType(RealEstate.Common.Person) Then
                Dim party As RealEstate.Common.Person = CType(Me.SourceObject, RealEstate.Common.Person)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.fml = nameFML
                party.lfm = nameLFM
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.county = county
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender
                party.phone = home_phone
                party.email = email

            ElseIf objType Is GetType(WorkersComp.MA.Employee) Then
                Dim party As WorkersComp.MA.Employee = CType(Me.SourceObject, WorkersComp.MA.Employee)

                party.firstName = firstName
                party.middleName = middleName
                party.lastName = lastName
                party.nameFML = nameFML
                party.nameLFM = nameLFM
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.ssn = ssn
                party.dob = dob
                party.gender = gender
                party.phone = home_phone

            ElseIf objType Is GetType(WorkersComp.MA.Employer) Then
                Dim party As WorkersComp.MA.Employer = CType(Me.SourceObject, WorkersComp.MA.Employer)

                ' As in ConvertTo, name ends up holding nameFML, but here phone comes from
                ' work_phone.
                party.name = firstName
                party.name = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.phone = work_phone

            ElseIf objType Is GetType(WorkersComp.MA.Insurer) Then
                Dim party As WorkersComp.MA.Insurer = CType(Me.SourceObject, WorkersComp.MA.Insurer)

                party.name = firstName
                party.name = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.phone = work_phone

            ElseIf objType Is GetType(WorkersComp.MA.ThirdParty) Then
                Dim party As WorkersComp.MA.ThirdParty = CType(Me.SourceObject, WorkersComp.MA.ThirdParty)

                party.name = firstName
                party.name = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                ' For ThirdParty, phone comes from home_phone.
                party.phone = home_phone

            ElseIf objType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
                Dim party As WorkersComp.MA.ThirdPartyInsurer = CType(Me.SourceObject, WorkersComp.MA.ThirdPartyInsurer)

                party.name = firstName
                party.name = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.phone = work_phone

            ElseIf objType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
                Dim party As WorkersComp.MA.VocationalRehabilitation = CType(Me.SourceObject, WorkersComp.MA.VocationalRehabilitation)

                party.name = firstName
                party.name = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.zip = zip
                party.phone = work_phone

            ElseIf objType Is GetType(Corporate.MA.Party) Then
                Dim party As Corporate.MA.Party = CType(Me.SourceObject, Corporate.MA.Party)

                ' Only the full name and address fields are written back.
                party.fullName = nameFML
                party.address1 = address1
                party.address2 = address2
                party.city = city
                party.state = state
                party.stateFull = stateFull
                party.county = county
                party.zip = zip

            ElseIf objType Is GetType(ConsultationData) Then
                ' Only name and ssn are written back.
                Dim data As ConsultationData = CType(SourceObject, ConsultationData)
                data.name = nameFML
                data.ssn = ssn

            Else
                ' Thrown for a source of any unlisted type, after the Nothing check has passed.
                Throw New InvalidCastException("Unable to update source object type '" & objType.Name & "'.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' MemberwiseClone is shallow. The clone shares the same SourceObject reference, but it starts
    ''' with no PropertyChanged subscribers.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' String fields can share references because strings are immutable. SourceObject is
        ' shared, so UpdateSource on the clone writes into the same object as on the original.
        ' hasChanged keeps its current value.
        Dim copy As CommonParty = CType(MemberwiseClone(), CommonParty)
        ' Without this, the copy would keep the original's handler list, and edits to the copy
        ' would notify the original's listeners.
        copy.PropertyChangedEvent = Nothing
        Return copy
    End Function

End Class

End Namespace
