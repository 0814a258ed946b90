Imports System.ComponentModel

Namespace WorkersComp.MA
''' <summary>
''' Holds one row of the InsurerInfo table. It carries the insurer's own contact data, a second set
''' of CR-prefixed contact fields, and attorney fields stored in IRA-prefixed columns. Setters raise
''' PropertyChanged and flag hasChanged. The Shared Get functions build instances from the table,
''' Save and SaveAsNew write them back, and ConvertTo copies the name and address into other party
''' types.
''' </summary>
Public Class Insurer
    Implements ICommonDB, ComponentModel.INotifyPropertyChanged, ICommonParty

#Region "Instance Variables"
    ''' <summary>
    ''' Set to True by NotifyPropertyChanged on every property write, including the writes LoadData
    ''' makes and the id assignment after an insert. Nothing in this class sets it back to False, so
    ''' callers that track edits must clear it themselves after loading or saving.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Stays zero until Save or SaveAsNew inserts a row and reads back the new key, or until
    ''' LoadData copies it from the table. Every query built here writes this value into its WHERE
    ''' clause.
    ''' </summary>
    Private m_id As Long
    ''' <summary>
    ''' Kept in memory and announced through PropertyChanged, but MakeInsertQuery, MakeUpdateQuery
    ''' and LoadData never touch it. Its value therefore does not survive a save and reload through
    ''' this class.
    ''' </summary>
    Private m_case_id As Integer

    ''' <summary>
    ''' Every string field starts as String.Empty rather than Nothing. The formatting properties,
    ''' GetHashCode and StreetAddress rely on that until a caller assigns Nothing through a setter.
    ''' </summary>
    Private m_name As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_policyNo As String = String.Empty
    Private m_report As String = String.Empty
    ''' <summary>
    ''' reportDate is kept as text and saved through QuoteStringSQL like the other strings; no date
    ''' parsing happens in this class.
    ''' </summary>
    Private m_reportDate As String = String.Empty
    Private m_employerSI As String = String.Empty
    Private m_employerSINo As String = String.Empty
    Private m_caseFileNo As String = String.Empty
    Private m_CRname As String = String.Empty
    Private m_CRaddress1 As String = String.Empty
    Private m_CRaddress2 As String = String.Empty
    Private m_CRcity As String = String.Empty
    Private m_CRstate As String = String.Empty
    Private m_CRstateFull As String = String.Empty
    Private m_CRzip As String = String.Empty
    Private m_CRphone As String = String.Empty
    Private m_taxID As String = String.Empty
    'Attorney
    Private m_aFullName As String = String.Empty
    ''' <summary>
    ''' Printed by AttorneyAddressBlock after the literal "BBO # " and saved to the IRABBONum
    ''' column.
    ''' </summary>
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

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' A plain flag with no notification of its own. Assigning it raises no PropertyChanged, so
    ''' setting it back to False does not mark the object changed again.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(value As Boolean)
            m_hasChanged = value
        End Set
    End Property

    ''' <summary>
    ''' The setter raises PropertyChanged, so the assignment of the newly read key in Save and
    ''' SaveAsNew notifies bound listeners and also sets hasChanged.
    ''' </summary>
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal value As Long)
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property
    ''' <summary>
    ''' Compared by Equals through reflection, although GetHashCode and the database queries ignore
    ''' it.
    ''' </summary>
    Public Property case_id() As Integer
        Get
            Return m_case_id
        End Get
        Set(ByVal value As Integer)
            m_case_id = value
            NotifyPropertyChanged("case_id")
        End Set
    End Property
    ''' <summary>
    ''' name is what ToString returns and what ConvertTo copies into the targets' name fields. It is
    ''' also the column GetAllInsurers filters on at the database side.
    ''' </summary>
    Public Property name() As String
        Get
            Return m_name
        End Get

        Set(ByVal value As String)
            m_name = value
            NotifyPropertyChanged("name")
        End Set
    End Property

    Public Property address1() As String
        Get
            Return m_address1
        End Get

        Set(ByVal value As String)
            ' Each of address1, address2, city, state and zip also announces AddressString, the
            ' derived property built from them. StreetAddress, AddressBlock and CityStateZip read
            ' the same fields but get no notification of their own.
            m_address1 = value
            NotifyPropertyChanged("address1")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property address2() As String
        Get
            Return m_address2
        End Get

        Set(ByVal value As String)
            m_address2 = value
            NotifyPropertyChanged("address2")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property city() As String
        Get
            Return m_city
        End Get

        Set(ByVal value As String)
            m_city = value
            NotifyPropertyChanged("city")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property state() As String
        Get
            Return m_state
        End Get

        Set(ByVal value As String)
            m_state = value
            NotifyPropertyChanged("state")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property stateFull() As String
        Get
            Return m_stateFull
        End Get

        Set(ByVal value As String)
            ' stateFull is used by none of the formatting properties, so unlike state its setter
            ' raises only its own name.
            m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
    End Property

    Public Property zip() As String
        Get
            Return m_zip
        End Get

        Set(ByVal value As String)
            m_zip = value
            NotifyPropertyChanged("zip")
            NotifyPropertyChanged("AddressString")
        End Set
    End Property

    Public Property phone() As String
        Get
            Return m_phone
        End Get

        Set(ByVal value As String)
            ' phone feeds none of the formatted strings, hence the single notification. ConvertTo
            ' copies it into whichever phone field the target type has.
            m_phone = value
            NotifyPropertyChanged("phone")
        End Set
    End Property


    ''' <summary>
    ''' policyNo, report and reportDate are plain text to this class; each is included in
    ''' GetHashCode and in the saved columns.
    ''' </summary>
    Public Property policyNo() As String
        Get
            Return m_policyNo
        End Get
        Set(ByVal value As String)
            m_policyNo = value
            NotifyPropertyChanged("policyNo")
        End Set
    End Property

    Public Property report() As String
        Get
            Return m_report
        End Get
        Set(ByVal value As String)
            m_report = value
            NotifyPropertyChanged("report")
        End Set
    End Property
    Public Property reportDate() As String
        Get
            Return m_reportDate
        End Get
        Set(ByVal value As String)
            m_reportDate = value
            NotifyPropertyChanged("reportDate")
        End Set
    End Property
    ''' <summary>
    ''' employerSI and employerSINo are stored and hashed like the other main fields, with no link
    ''' between the two enforced here.
    ''' </summary>
    Public Property employerSI() As String
        Get
            Return m_employerSI
        End Get
        Set(ByVal value As String)
            m_employerSI = value
            NotifyPropertyChanged("employerSI")
        End Set
    End Property

    Public Property employerSINo() As String
        Get
            Return m_employerSINo
        End Get
        Set(ByVal value As String)
            m_employerSINo = value
            NotifyPropertyChanged("employerSINo")
        End Set
    End Property
    ''' <summary>
    ''' caseFileNo is independent of case_id: it is a string column saved with the row, while
    ''' case_id is never saved.
    ''' </summary>
    Public Property caseFileNo() As String
        Get
            Return m_caseFileNo
        End Get
        Set(ByVal value As String)
            m_caseFileNo = value
            NotifyPropertyChanged("caseFileNo")
        End Set
    End Property

    Public Property CRname() As String 'Claims Rep name
        Get
            Return m_CRname
        End Get

        Set(ByVal value As String)
            ' The CR-prefixed setters notify only their own names. A view bound to
            ' CRAddressString, CRStreetAddress, CRAddressBlock or CRCityStateZip gets no change
            ' event from them.
            m_CRname = value
            NotifyPropertyChanged("CRname")
        End Set
    End Property

    Public Property CRaddress1() As String 'Claims Rep address1
        Get
            Return m_CRaddress1
        End Get

        Set(ByVal value As String)
            m_CRaddress1 = value
            NotifyPropertyChanged("CRaddress1")
        End Set
    End Property

    Public Property CRaddress2() As String 'Claims Rep address2
        Get
            Return m_CRaddress2
        End Get

        Set(ByVal value As String)
            m_CRaddress2 = value
            NotifyPropertyChanged("CRaddress2")
        End Set
    End Property

    Public Property CRcity() As String 'Claims Rep city
        Get
            Return m_CRcity
        End Get

        Set(ByVal value As String)
            m_CRcity = value
            NotifyPropertyChanged("CRcity")
        End Set
    End Property

    Public Property CRstate() As String 'Claims Rep state
        Get
            Return m_CRstate
        End Get

        Set(ByVal value As String)
            m_CRstate = value
            NotifyPropertyChanged("CRstate")
        End Set
    End Property

    ''' <summary>
    ''' Saved to CRStateFull but not used by CRAddressString or the other CR formatting properties.
    ''' </summary>
    Public Property CRstateFull() As String 'Claims Rep state, full name
        Get
            Return m_CRstateFull
        End Get

        Set(ByVal value As String)
            m_CRstateFull = value
            NotifyPropertyChanged("CRstateFull")
        End Set
    End Property

    Public Property CRzip() As String 'Claims Rep zip
        Get
            Return m_CRzip
        End Get

        Set(ByVal value As String)
            m_CRzip = value
            NotifyPropertyChanged("CRzip")
        End Set
    End Property
    ''' <summary>
    ''' CRphone is saved and loaded but appears in no formatted string.
    ''' </summary>
    Public Property CRphone() As String 'Claims Rep phone
        Get
            Return m_CRphone
        End Get

        Set(ByVal value As String)
            m_CRphone = value
            NotifyPropertyChanged("CRphone")
        End Set
    End Property
    Public Property taxID() As String
        Get
            Return m_taxID
        End Get
        Set(ByVal value As String)
            ' taxID is the last field included in GetHashCode. The CR and attorney fields are left
            ' out of the hash but are still compared by Equals.
            m_taxID = value
            NotifyPropertyChanged("taxID")
        End Set
    End Property

    ''' <summary>
    ''' Joins the non-empty parts with ", ", except that zip follows after a single space; empty
    ''' parts are skipped without doubled separators. With address1 "A", address2 empty, city "B",
    ''' state "C" and zip "D", the result is "A, B, C D". With only zip set, it is just "D".
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(address1) Then
                tempAddress.Append(address1)
            End If
            If Not String.IsNullOrEmpty(address2) Then
                ' A separator is added only when something already precedes it, so an empty
                ' address1 produces no leading ", ".
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                ' The brackets only mark the identifier; this reads the state property like the
                ' unbracketed uses.
                tempAddress.Append([state])
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' A space rather than a comma goes before the zip, so the tail reads "C D" after
                ' the state.
                If tempAddress.Length > 0 Then tempAddress.Append(" ")
                tempAddress.Append(zip)
            End If
            Return tempAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Applies the same joining rules as AddressString to the CR-prefixed fields; CRstateFull and
    ''' CRphone are not included.
    ''' </summary>
    Public ReadOnly Property CRAddressString() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(CRaddress1) Then
                tempAddress.Append(CRaddress1)
            End If
            If Not String.IsNullOrEmpty(CRaddress2) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(CRaddress2)
            End If
            If Not String.IsNullOrEmpty(CRcity) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(CRcity)
            End If
            If Not String.IsNullOrEmpty(CRstate) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(CRstate)
            End If
            If Not String.IsNullOrEmpty(CRzip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(" ")
                tempAddress.Append(CRzip)
            End If
            Return tempAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Unlike AddressString, this appends both parts without an emptiness check. With address1 "A"
    ''' and address2 "X" the result is "A, X". With address1 empty and address2 "X" it is "X", with
    ''' no separator.
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            tempAddress.Append(Me.address1)
            ' AndAlso short-circuits, so address2.Length is only read when address1 produced text;
            ' address2 must not be Nothing in that case.
            If tempAddress.Length > 0 AndAlso Me.address2.Length > 0 Then tempAddress.Append(", ")
            tempAddress.Append(Me.address2)
            Return tempAddress.ToString
        End Get
    End Property

    ''' <summary>
    ''' The CR counterpart of StreetAddress, with the same rules about CRaddress2.
    ''' </summary>
    Public ReadOnly Property CRStreetAddress() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            tempAddress.Append(Me.CRaddress1)
            If tempAddress.Length > 0 AndAlso Me.CRaddress2.Length > 0 Then tempAddress.Append(", ")
            tempAddress.Append(Me.CRaddress2)
            Return tempAddress.ToString
        End Get
    End Property

    ''' <summary>
    ''' Builds up to three lines separated by vertical tabs: address1, address2, then city, state
    ''' and zip. State joins the city line with ", " and zip joins with a space, but each starts a
    ''' new line when the parts before it on that line are empty. For "A", "", "B", "C", "D" the
    ''' result is "A", VT, "B, C D". With city empty it is "A", VT, "C D". With city and state empty
    ''' it is "A", VT, "D".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(address1) Then
                tempAddress.Append(address1)
            End If
            If Not String.IsNullOrEmpty(address2) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' The test is on city alone: an empty city makes the state begin its own line,
                ' even when address lines precede it.
                If tempAddress.Length > 0 Then tempAddress.Append(If(String.IsNullOrEmpty(city), vbVerticalTab, ", "))
                tempAddress.Append([state])
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' Zip starts a new line only when both city and state are empty; otherwise it
                ' follows on the city/state line after one space.
                If tempAddress.Length > 0 Then tempAddress.Append(If(String.IsNullOrEmpty(city) AndAlso String.IsNullOrEmpty(state), vbVerticalTab, " "))
                tempAddress.Append(zip)
            End If
            Return tempAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' The CR counterpart of AddressBlock, with identical line rules.
    ''' </summary>
    Public ReadOnly Property CRAddressBlock() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(CRaddress1) Then
                tempAddress.Append(CRaddress1)
            End If
            If Not String.IsNullOrEmpty(CRaddress2) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append(CRaddress2)
            End If
            If Not String.IsNullOrEmpty(CRcity) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append(CRcity)
            End If
            If Not String.IsNullOrEmpty(CRstate) Then
                If tempAddress.Length > 0 Then tempAddress.Append(If(String.IsNullOrEmpty(CRcity), vbVerticalTab, ", "))
                tempAddress.Append(CRstate)
            End If
            If Not String.IsNullOrEmpty(CRzip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(If(String.IsNullOrEmpty(CRcity) AndAlso String.IsNullOrEmpty(CRstate), vbVerticalTab, " "))
                tempAddress.Append(CRzip)
            End If
            Return tempAddress.ToString
        End Get
    End Property

    ''' <summary>
    ''' Produces the last line of AddressString only: city, then ", " and state, then " " and zip,
    ''' skipping empty parts. For "B", "C", "D" it gives "B, C D"; with city empty it gives "C D".
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim tempAddress = New Text.StringBuilder
            If Not String.IsNullOrEmpty(city) Then
                tempAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append([state])
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(" ")
                tempAddress.Append(zip)
            End If
            Return tempAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' The CR counterpart of CityStateZip.
    ''' </summary>
    Public ReadOnly Property CRCityStateZip() As String
        Get
            Dim tempAddress = New Text.StringBuilder
            If Not String.IsNullOrEmpty(CRcity) Then
                tempAddress.Append(CRcity)
            End If
            If Not String.IsNullOrEmpty(CRstate) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(CRstate)
            End If
            If Not String.IsNullOrEmpty(CRzip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(" ")
                tempAddress.Append(CRzip)
            End If
            Return tempAddress.ToString
        End Get
    End Property
    'Attorney functions
    Public Property aFullName() As String
        Get
            ' The attorney setters raise only their own names; none of them notifies
            ' AttorneyAddressString or the other attorney formatting properties.
            Return m_aFullName
        End Get
        Set(ByVal value As String)
            m_aFullName = value
            NotifyPropertyChanged("aFullName")
        End Set
    End Property

    Public Property aBBONum() As String
        Get
            Return m_aBBONum
        End Get
        Set(ByVal value As String)
            m_aBBONum = value
            NotifyPropertyChanged("aBBONum")
        End Set
    End Property

    ''' <summary>
    ''' aFirm and aFullName are saved and loaded but appear in no attorney formatting property and
    ''' are not copied by ConvertTo.
    ''' </summary>
    Public Property aFirm() As String
        Get
            Return m_aFirm
        End Get
        Set(ByVal value As String)
            m_aFirm = value
            NotifyPropertyChanged("aFirm")
        End Set
    End Property

    Public Property aAddress1() As String
        Get
            Return m_aAddress1
        End Get
        Set(ByVal value As String)
            ' The attorney values live in IRA-prefixed columns. MakeInsertQuery, MakeUpdateQuery
            ' and LoadData must keep those column names paired with these a-prefixed properties.
            m_aAddress1 = value
            NotifyPropertyChanged("aAddress1")
        End Set
    End Property

    Public Property aAddress2() As String
        Get
            Return m_aAddress2
        End Get
        Set(ByVal value As String)
            m_aAddress2 = value
            NotifyPropertyChanged("aAddress2")
        End Set
    End Property

    Public Property aCity() As String
        Get
            Return m_aCity
        End Get
        Set(ByVal value As String)
            m_aCity = value
            NotifyPropertyChanged("aCity")
        End Set
    End Property

    Public Property aState() As String
        Get
            Return m_aState
        End Get
        Set(ByVal value As String)
            m_aState = value
            NotifyPropertyChanged("aState")
        End Set
    End Property

    Public Property aStateFull() As String
        Get
            Return m_aStateFull
        End Get
        Set(ByVal value As String)
            m_aStateFull = value
            NotifyPropertyChanged("aStateFull")
        End Set
    End Property

    Public Property aZip() As String
        Get
            Return m_aZip
        End Get
        Set(ByVal value As String)
            m_aZip = value
            NotifyPropertyChanged("aZip")
        End Set
    End Property

    Public Property aPhone() As String
        Get
            Return m_aPhone
        End Get
        Set(ByVal value As String)
            m_aPhone = value
            NotifyPropertyChanged("aPhone")
        End Set
    End Property

    ''' <summary>
    ''' aFax is saved to IRAFax but, unlike aPhone and aEmail, is not printed by
    ''' AttorneyAddressBlock.
    ''' </summary>
    Public Property aFax() As String
        Get
            Return m_aFax
        End Get
        Set(ByVal value As String)
            m_aFax = value
            NotifyPropertyChanged("aFax")
        End Set
    End Property

    Public Property aEmail() As String
        Get
            Return m_aEmail
        End Get
        Set(ByVal value As String)
            m_aEmail = value
            NotifyPropertyChanged("aEmail")
        End Set
    End Property


    ''' <summary>
    ''' Applies the same rules as AddressString to the attorney address fields. The name, firm and
    ''' contact numbers are not part of it.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressString() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then
                tempAddress.Append(aAddress1)
            End If
            If Not String.IsNullOrEmpty(aAddress2) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(aAddress2)
            End If
            If Not String.IsNullOrEmpty(aCity) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(" ")
                tempAddress.Append(aZip)
            End If
            Return tempAddress.ToString
        End Get
    End Property

    ''' <summary>
    ''' The attorney counterpart of StreetAddress. It reads aAddress2.Length whenever aAddress1 is
    ''' non-empty, so aAddress2 must not be Nothing then.
    ''' </summary>
    Public ReadOnly Property AttorneyStreetAddress() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            tempAddress.Append(Me.aAddress1)
            If tempAddress.Length > 0 AndAlso Me.aAddress2.Length > 0 Then tempAddress.Append(", ")
            tempAddress.Append(Me.aAddress2)
            Return tempAddress.ToString
        End Get
    End Property

    ''' <summary>
    ''' Starts with the same three-line layout as AddressBlock, then adds up to three labelled lines
    ''' for the BBO number, "Phone: " and "Email: ", skipping each one that is empty. aFullName,
    ''' aFirm and aFax are never included. With only aCity "B" and aPhone "P" set, the result is
    ''' "B", VT, "Phone: P".
    ''' </summary>
    Public ReadOnly Property AttorneyAddressBlock() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then
                tempAddress.Append(aAddress1)
            End If
            If Not String.IsNullOrEmpty(aAddress2) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append(aAddress2)
            End If
            If Not String.IsNullOrEmpty(aCity) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If tempAddress.Length > 0 Then tempAddress.Append(If(String.IsNullOrEmpty(aCity), vbVerticalTab, ", "))
                tempAddress.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(If(String.IsNullOrEmpty(aCity) AndAlso String.IsNullOrEmpty(aState), vbVerticalTab, " "))
                tempAddress.Append(aZip)
            End If
            If Not String.IsNullOrEmpty(aBBONum) Then
                ' Each labelled line begins with a vertical tab only if something came before it,
                ' so a block holding only an email is just "Email: " plus the address, with no
                ' leading separator.
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append("BBO # ")
                tempAddress.Append(aBBONum)
            End If
            If Not String.IsNullOrEmpty(aPhone) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append("Phone: ")
                tempAddress.Append(aPhone)
            End If
            If Not String.IsNullOrEmpty(aEmail) Then
                If tempAddress.Length > 0 Then tempAddress.Append(vbVerticalTab)
                tempAddress.Append("Email: ")
                tempAddress.Append(aEmail)
            End If
            Return tempAddress.ToString
        End Get
    End Property

    ''' <summary>
    ''' The attorney counterpart of CityStateZip.
    ''' </summary>
    Public ReadOnly Property AttorneyCityStateZip() As String
        Get
            Dim tempAddress As New Text.StringBuilder
            If Not String.IsNullOrEmpty(aCity) Then
                tempAddress.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If tempAddress.Length > 0 Then tempAddress.Append(", ")
                tempAddress.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If tempAddress.Length > 0 Then tempAddress.Append(" ")
                tempAddress.Append(aZip)
            End If
            Return tempAddress.ToString
        End Get
    End Property

#End Region

#Region "Overrides"
    ''' <summary>
    ''' Duplicates the value. This is a MemberwiseClone (Shallow Copy) operation.
    ''' </summary>
    Public Function ShallowCopy() As Insurer
        ' MemberwiseClone copies every field, including hasChanged and the backing delegate of the
        ' PropertyChanged event, so handlers attached to the original are attached to the copy
        ' too. Strings are immutable, so assigning a property on the copy leaves the original
        ' unchanged.
        Return CType(Me.MemberwiseClone, Insurer)
    End Function

    ''' <summary>
    ''' Two objects are equal only when they have the same runtime type and the same hash code, and
    ''' every public instance property declared on that type compares equal. This includes the
    ''' read-only formatted strings and hasChanged.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType Then
            Return False
        End If
        ' The cheap rejection comes first: differing hashes mean some hashed field differs, so the
        ' reflection pass is skipped. Matching hashes still need the full comparison, because an
        ' XOR of field hashes can coincide.
        If Not GetHashCode().Equals(obj.GetHashCode()) Then
            Return False
        End If
        'It's the right type and hash code, so check the individual values
        Dim thisType As Type = Me.GetType
        Dim objType As Type = obj.GetType()
        ' DeclaredOnly limits the list to properties declared on the runtime type itself, so
        ' anything inherited from a base type is not compared.
        Dim props() As Reflection.PropertyInfo = thisType.GetProperties(Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
        ' If the runtime type declared no public instance properties, the loop would not run and
        ' this initial False would be returned.
        Dim partialResult As Boolean = False
        For Each p As Reflection.PropertyInfo In props
            ' Both objects share one type, checked above, so the lookup by name finds the matching
            ' property on the other object.
            Dim pObj As Reflection.PropertyInfo = objType.GetProperty(p.Name)
            ' GetValue runs each getter, so the comparison also builds the formatted strings such
            ' as AddressBlock for both objects; those match whenever their input fields match.
            Dim thisVal As Object = p.GetValue(Me, Nothing)
            Dim objVal As Object = pObj.GetValue(obj, Nothing)
            ' Two non-Nothing values are compared with Equals, two Nothing values count as equal,
            ' and a single Nothing counts as different.
            If Not thisVal Is Nothing And Not objVal Is Nothing Then
                partialResult = thisVal.Equals(objVal)
            ElseIf thisVal Is Nothing And objVal Is Nothing Then
                partialResult = True
            Else
                partialResult = False
            End If
            ' Stops at the first mismatch; partialResult then holds False and is returned.
            If Not partialResult Then Exit For
        Next
        Return partialResult
    End Function

    ''' <summary>
    ''' XORs the hashes of id and 15 main string fields. case_id, hasChanged, the CR fields and the
    ''' attorney fields are left out. Each string property must be non-Nothing, which the
    ''' String.Empty defaults provide until a setter assigns Nothing. The hash changes whenever a
    ''' hashed field changes, so an Insurer stored as a key in a hash-based collection must not be
    ''' edited while it is there.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return _
            id.GetHashCode Xor
            name.GetHashCode Xor
            address1.GetHashCode Xor
            address2.GetHashCode Xor
            city.GetHashCode Xor
            state.GetHashCode Xor
            stateFull.GetHashCode Xor
            zip.GetHashCode Xor
            phone.GetHashCode Xor
            policyNo.GetHashCode Xor
            report.GetHashCode Xor
            reportDate.GetHashCode Xor
            employerSI.GetHashCode Xor
            employerSINo.GetHashCode Xor
            caseFileNo.GetHashCode Xor
            taxID.GetHashCode
    End Function

    ''' <summary>
    ''' Returns the name unchanged, so an Insurer with no name shows as an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function

#End Region

#Region "Database operations"

    ''' <summary>
    ''' Removes the row whose key equals id, writing id into the WHERE clause. Unlike Save, it runs
    ''' the command without checking ConnectionState. The object's own fields are left as they were
    ''' after the row is gone.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        Dim deleteCommand As System.Data.Common.DbCommand
        TL2Database.dbConnect()
        ' Complete is reached only after ExecuteNonQuery returns; any failure is rethrown from
        ' inside the scope before that call.
        Using deleteTrans As New Transactions.TransactionScope
            deleteCommand = TL2Database.NewCommand("DELETE FROM [InsurerInfo] WHERE id=" & id)
            Using deleteCommand
                Try
                    deleteCommand.ExecuteNonQuery()
                Catch ex As Exception
                    ' Logs the original exception, then wraps it in a DataException whose message
                    ' includes the SQL text and keeps the original as InnerException.
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName _
                        & " could not delete this item. The command was:" & vbCrLf _
                        & deleteCommand.CommandText & vbCrLf & "and the error was: " _
                        & ex.Message, ex)
                End Try
            End Using
            ' Marks the scope as successful; leaving the Using block without this call would not
            ' commit the work.
            deleteTrans.Complete()
        End Using
        TL2Database.dbDisconnect()
    End Sub

    ''' <summary>
    ''' Works as an upsert by key: a SELECT on id decides between MakeInsertQuery and
    ''' MakeUpdateQuery inside one TransactionScope. If the connection is not Open after dbConnect,
    ''' nothing is written and no error is raised; the method only disconnects.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using saveTRX As New Transactions.TransactionScope
                Dim exists As Boolean
                ' A new object's id is zero, so this lookup normally comes back empty and the
                ' insert branch runs. A loaded object's id matches its row, which sends it to the
                ' update branch.
                Using existsCommand = TL2Database.NewCommand("SELECT id FROM [InsurerInfo] WHERE id=" & id)
                    Try
                        Using reader = existsCommand.ExecuteReader
                            ' Only HasRows is needed, so the reader is closed at once without
                            ' reading any values.
                            exists = reader.HasRows
                            reader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using
                ' exists stays False when the reader had no rows, which selects the insert.
                If Not exists Then
                    'No existing entry, so do an insert
                    Using saveCommand = TL2Database.NewCommand(MakeInsertQuery)
                        Try
                            saveCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName _
                                & " could not save this item. The command was:" & vbCrLf _
                                & saveCommand.CommandText & vbCrLf & "and the error was: " _
                                & ex.Message, ex)
                        End Try
                    End Using

                    'Get the current ID
                    Using getIDCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            ' After the insert, the key is read back with the query text
                            ' TL2Database supplies, inside the same transaction scope. It is
                            ' assigned through the id setter, which raises PropertyChanged("id")
                            ' and sets hasChanged.
                            id = CLng(getIDCommand.ExecuteScalar)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' The update branch rewrites every persisted column from the current property
                    ' values, whether or not hasChanged is set.
                    Using saveCommand = TL2Database.NewCommand(MakeUpdateQuery)
                        Try
                            saveCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName _
                                & " could not save this item. The command was:" & vbCrLf _
                                & saveCommand.CommandText & vbCrLf & "and the error was: " _
                                & ex.Message, ex)
                        End Try
                    End Using
                End If

                'Finish the transaction
                saveTRX.Complete()
            End Using
        End If
        ' Runs after the transaction scope is disposed, whether or not the connection opened.
        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Always inserts, even when id already names a stored row. The old row stays, and id is
    ''' replaced by the new key, so this object then refers to the new row.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using saveTRX As New Transactions.TransactionScope
                Using saveCommand = TL2Database.NewCommand(MakeInsertQuery)
                    Try
                        saveCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName _
                            & " could not save this item. The command was:" & vbCrLf _
                            & saveCommand.CommandText & vbCrLf & "and the error was: " _
                            & ex.Message, ex)
                    End Try
                End Using

                'Get the current ID
                Using getIDCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                    Try
                        ' Same key read-back as in Save; after it, later Save calls update the new
                        ' row rather than the old one.
                        id = CLng(getIDCommand.ExecuteScalar)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using

                'Finish the transaction
                saveTRX.Complete()
            End Using
        End If
        TL2Database.dbDisconnect()
    End Sub

#End Region

#Region "INotifyPropertyChanged Support"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Every setter goes through this method. The event is raised first, then hasChanged is set,
    ''' even when no handler is attached or the new value equals the old one.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' RaiseEvent does nothing when no handler is attached, which is the case for a new object
        ' that LoadData is still filling.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        Me.hasChanged = True
    End Sub
#End Region

#Region "Other Conversion Functions"

    ''' <summary>
    ''' Maps this insurer onto another party type by creating a fresh object and copying the name,
    ''' address and, for most targets, the phone. The CR-prefixed, attorney, policy and tax fields
    ''' are never carried over. For targets with split name fields, the whole name goes into both a
    ''' first-name field and a full-name field. An unsupported target type raises
    ''' InvalidCastException.
    ''' </summary>
    Public Function ConvertTo(ByVal theType As System.Type) As Object Implements ICommonParty.ConvertTo
        Dim newObject As Object
        ' Matches by exact type identity with Is, so a subclass of a listed type does not match
        ' and falls through to the exception.
        If theType Is GetType(Insurer) Then
            ' Returns this same instance, not a copy, so edits made through the result change this
            ' Insurer.
            Return Me
        ElseIf theType Is GetType(TeldaRia.Criminal.MA.Person) Then
            newObject = New TeldaRia.Criminal.MA.Person
            With CType(newObject, TeldaRia.Criminal.MA.Person)
                .firstName = Me.name
                .nameFML = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                ' This Person type receives phone in workPhone, as CommonParty does below in
                ' work_phone.
                .workPhone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.Divorce.Common.Child) Then
            ' Child receives no phone value here.
            newObject = New TeldaRia.Divorce.Common.Child
            With CType(newObject, TeldaRia.Divorce.Common.Child)
                .firstName = Me.name
                .fullName = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.Divorce.Common.Party) Then
            newObject = New TeldaRia.Divorce.Common.Party
            With CType(newObject, TeldaRia.Divorce.Common.Party)
                .firstName = Me.name
                .fullName = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.GenLit.MA.Person) Then
            newObject = New TeldaRia.GenLit.MA.Person()
            With CType(newObject, TeldaRia.GenLit.MA.Person)
                .firstName = Me.name
                .fml = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.PersonalInjury.MA.Person) Then
            newObject = New TeldaRia.PersonalInjury.MA.Person
            With CType(newObject, TeldaRia.PersonalInjury.MA.Person)
                .firstName = Me.name
                .fml = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.Probate.Common.Person) Then
            newObject = New TeldaRia.Probate.Common.Person
            With CType(newObject, TeldaRia.Probate.Common.Person)
                .firstName = Me.name
                .fml = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.RealEstate.Common.Person) Then
            newObject = New TeldaRia.RealEstate.Common.Person
            With CType(newObject, TeldaRia.RealEstate.Common.Person)
                .firstName = Me.name
                .fml = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employee) Then
            newObject = New Employee()
            With CType(newObject, Employee)
                .firstName = Me.name
                .nameFML = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject

        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.Employer) Then
            newObject = New Employer()
            With CType(newObject, Employer)
                ' Employer, ThirdParty, ThirdPartyInsurer and VocationalRehabilitation receive
                ' name as a single value rather than in first-name and full-name fields.
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.TLCommon.CommonParty) Then
            newObject = New TeldaRia.TLCommon.CommonParty
            With CType(newObject, TeldaRia.TLCommon.CommonParty)
                ' CommonParty is the only target tagged with a role string and given a
                ' SourceObject that points back at this Insurer.
                .role = "Insurer"
                .firstName = Me.name
                .nameFML = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .work_phone = Me.phone
                .SourceObject = Me
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.ThirdParty) Then
            newObject = New ThirdParty()
            With CType(newObject, ThirdParty)
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject

        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.ThirdPartyInsurer) Then
            newObject = New ThirdPartyInsurer()
            With CType(newObject, ThirdPartyInsurer)
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.WorkersComp.MA.VocationalRehabilitation) Then
            newObject = New VocationalRehabilitation()
            With CType(newObject, VocationalRehabilitation)
                .name = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
                .phone = Me.phone
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.ConsultationData) Then
            ' ConsultationData receives the name only; no address or phone is copied.
            newObject = New ConsultationData()
            With CType(newObject, ConsultationData)
                .name = Me.name
            End With
            Return newObject
        ElseIf theType Is GetType(TeldaRia.Corporate.MA.Party) Then
            ' Corporate Party takes the name in fullName and receives no phone.
            newObject = New TeldaRia.Corporate.MA.Party()
            With CType(newObject, TeldaRia.Corporate.MA.Party)
                .fullName = Me.name
                .address1 = Me.address1
                .address2 = Me.address2
                .city = Me.city
                .state = Me.state
                .stateFull = Me.stateFull
                .zip = Me.zip
            End With
            Return newObject
        Else
            ' The message names both types, for example "Object of type Insurer cannot be
            ' converted to Party."
            Throw (New InvalidCastException("Object of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & "."))
        End If
    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Builds the INSERT for all 35 persisted columns. The column list and the value list are
    ''' matched by position, so adding or moving a field means changing both lists at the same
    ''' place. id is not written; Save and SaveAsNew read the new key back afterwards.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Dim theFields As String
        Dim theValues As String

        theFields = "INSERT INTO [InsurerInfo] (" _
            & "Name, " _
            & "Address1, " _
            & "Address2, " _
            & "City, " _
            & "State, " _
            & "StateFull, " _
            & "Zip, " _
            & "Phone, " _
            & "PolicyNo, " _
            & "Report, " _
            & "ReportDate, " _
            & "EmployerSI, " _
            & "EmployerSINo, " _
            & "CaseFileNo, " _
            & "CRName, " _
            & "CRAddress1, " _
            & "CRAddress2, " _
            & "CRCity, " _
            & "CRState, " _
            & "CRStateFull, " _
            & "CRZip, " _
            & "CRPhone, " _
            & "TaxID, " _
            & "IRAFullName, " _
            & "IRABBONum, " _
            & "IRAFirm, " _
            & "IRAAddress1, " _
            & "IRAAddress2, " _
            & "IRACity, " _
            & "IRAState, " _
            & "IRAStateFull, " _
            & "IRAZip, " _
            & "IRAPhone, " _
            & "IRAFax, " _
            & "IRAemail" _
            & ")"

        ' Every value, reportDate included, goes through QuoteStringSQL and is spliced into the
        ' text. The order must follow the column list above, with the attorney values last for the
        ' IRA-prefixed columns.
        theValues = " VALUES (" _
            & TL2Database.QuoteStringSQL(name) & ", " _
            & TL2Database.QuoteStringSQL(address1) & ", " _
            & TL2Database.QuoteStringSQL(address2) & ", " _
            & TL2Database.QuoteStringSQL(city) & ", " _
            & TL2Database.QuoteStringSQL([state]) & ", " _
            & TL2Database.QuoteStringSQL(stateFull) & ", " _
            & TL2Database.QuoteStringSQL(zip) & ", " _
            & TL2Database.QuoteStringSQL(phone) & ", " _
            & TL2Database.QuoteStringSQL(policyNo) & ", " _
            & TL2Database.QuoteStringSQL(report) & ", " _
            & TL2Database.QuoteStringSQL(reportDate) & ", " _
            & TL2Database.QuoteStringSQL(employerSI) & ", " _
            & TL2Database.QuoteStringSQL(employerSINo) & ", " _
            & TL2Database.QuoteStringSQL(caseFileNo) & ", " _
            & TL2Database.QuoteStringSQL(CRname) & ", " _
            & TL2Database.QuoteStringSQL(CRaddress1) & ", " _
            & TL2Database.QuoteStringSQL(CRaddress2) & ", " _
            & TL2Database.QuoteStringSQL(CRcity) & ", " _
            & TL2Database.QuoteStringSQL(CRstate) & ", " _
            & TL2Database.QuoteStringSQL(CRstateFull) & ", " _
            & TL2Database.QuoteStringSQL(CRzip) & ", " _
            & TL2Database.QuoteStringSQL(CRphone) & ", " _
            & TL2Database.QuoteStringSQL(taxID) _
            & ", " & TL2Database.QuoteStringSQL(aFullName) _
            & ", " & TL2Database.QuoteStringSQL(aBBONum) _
            & ", " & TL2Database.QuoteStringSQL(aFirm) _
            & ", " & TL2Database.QuoteStringSQL(aAddress1) _
            & ", " & TL2Database.QuoteStringSQL(aAddress2) _
            & ", " & TL2Database.QuoteStringSQL(aCity) _
            & ", " & TL2Database.QuoteStringSQL(aState) _
            & ", " & TL2Database.QuoteStringSQL(aStateFull) _
            & ", " & TL2Database.QuoteStringSQL(aZip) _
            & ", " & TL2Database.QuoteStringSQL(aPhone) _
            & ", " & TL2Database.QuoteStringSQL(aFax) _
            & ", " & TL2Database.QuoteStringSQL(aEmail) _
            & ")"

        ' Returns one statement: the column clause followed directly by the VALUES clause.
        Return theFields & theValues
    End Function

    ''' <summary>
    ''' Writes the same 35 columns as MakeInsertQuery, each as Column=value, and limits the change
    ''' to the row whose key equals id. Save calls it only after finding that row.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [InsurerInfo] SET " _
            & "Name=" & TL2Database.QuoteStringSQL(name) & ", " _
            & "Address1=" & TL2Database.QuoteStringSQL(address1) & ", " _
            & "Address2=" & TL2Database.QuoteStringSQL(address2) & ", " _
            & "City=" & TL2Database.QuoteStringSQL(city) & ", " _
            & "State=" & TL2Database.QuoteStringSQL([state]) & ", " _
            & "StateFull=" & TL2Database.QuoteStringSQL(stateFull) & ", " _
            & "Zip=" & TL2Database.QuoteStringSQL(zip) & ", " _
            & "Phone=" & TL2Database.QuoteStringSQL(phone) & ", " _
            & "PolicyNo=" & TL2Database.QuoteStringSQL(policyNo) & ", " _
            & "Report=" & TL2Database.QuoteStringSQL(report) & ", " _
            & "ReportDate=" & TL2Database.QuoteStringSQL(reportDate) & ", " _
            & "EmployerSI=" & TL2Database.QuoteStringSQL(employerSI) & ", " _
            & "EmployerSINo=" & TL2Database.QuoteStringSQL(employerSINo) & ", " _
            & "CaseFileNo=" & TL2Database.QuoteStringSQL(caseFileNo) & ", " _
            & "CRName=" & TL2Database.QuoteStringSQL(CRname) & ", " _
            & "CRAddress1=" & TL2Database.QuoteStringSQL(CRaddress1) & ", " _
            & "CRAddress2=" & TL2Database.QuoteStringSQL(CRaddress2) & ", " _
            & "CRCity=" & TL2Database.QuoteStringSQL(CRcity) & ", " _
            & "CRState=" & TL2Database.QuoteStringSQL(CRstate) & ", " _
            & "CRStateFull=" & TL2Database.QuoteStringSQL(CRstateFull) & ", " _
            & "CRZip=" & TL2Database.QuoteStringSQL(CRzip) & ", " _
            & "CRPhone=" & TL2Database.QuoteStringSQL(CRphone) & ", " _
            & "TaxID=" & TL2Database.QuoteStringSQL(taxID) _
            & ", IRAFullName=" & TL2Database.QuoteStringSQL(aFullName) _
            & ", IRABBONum=" & TL2Database.QuoteStringSQL(aBBONum) _
            & ", IRAFirm=" & TL2Database.QuoteStringSQL(aFirm) _
            & ", IRAAddress1=" & TL2Database.QuoteStringSQL(aAddress1) _
            & ", IRAAddress2=" & TL2Database.QuoteStringSQL(aAddress2) _
            & ", IRACity=" & TL2Database.QuoteStringSQL(aCity) _
            & ", IRAState=" & TL2Database.QuoteStringSQL(aState) _
            & ", IRAStateFull=" & TL2Database.QuoteStringSQL(aStateFull) _
            & ", IRAZip=" & TL2Database.QuoteStringSQL(aZip) _
            & ", IRAPhone=" & TL2Database.QuoteStringSQL(aPhone) _
            & ", IRAFax=" & TL2Database.QuoteStringSQL(aFax) _
            & ", IRAemail=" & TL2Database.QuoteStringSQL(aEmail) _
            & " WHERE id=" & id

    End Function

    ''' <summary>
    ''' Copies one reader row into a new Insurer; the caller must already have called Read so the
    ''' reader sits on a row. A DBNull column is skipped, leaving that property at its String.Empty
    ''' default or id at zero. Every named column must be in the result, which SELECT * provides.
    ''' Values go through the setters, so the object comes back with hasChanged True whenever any
    ''' column was non-null. ByRef is never used to replace the reader.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As System.Data.Common.DbDataReader) As Insurer
        Dim newObj = New Insurer
        With newObj
            ' CLng converts whatever numeric type the provider returns for the key column.
            If Not IsDBNull(theData.Item("id")) Then .id = CLng(theData.Item("id"))
            If Not IsDBNull(theData.Item("Name")) Then .name = CStr(theData.Item("Name"))
            If Not IsDBNull(theData.Item("Address1")) Then .address1 = CStr(theData.Item("Address1"))
            If Not IsDBNull(theData.Item("Address2")) Then .address2 = CStr(theData.Item("Address2"))
            If Not IsDBNull(theData.Item("City")) Then .city = CStr(theData.Item("City"))
            If Not IsDBNull(theData.Item("State")) Then .state = CStr(theData.Item("State"))
            If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CStr(theData.Item("StateFull"))
            If Not IsDBNull(theData.Item("Zip")) Then .zip = CStr(theData.Item("Zip"))
            If Not IsDBNull(theData.Item("Phone")) Then .phone = CStr(theData.Item("Phone"))
            If Not IsDBNull(theData.Item("PolicyNo")) Then .policyNo = CStr(theData.Item("PolicyNo"))
            If Not IsDBNull(theData.Item("Report")) Then .report = CStr(theData.Item("Report"))
            If Not IsDBNull(theData.Item("ReportDate")) Then .reportDate = CStr(theData.Item("ReportDate"))
            If Not IsDBNull(theData.Item("EmployerSI")) Then .employerSI = CStr(theData.Item("EmployerSI"))
            If Not IsDBNull(theData.Item("EmployerSINo")) Then .employerSINo = CStr(theData.Item("EmployerSINo"))
            If Not IsDBNull(theData.Item("CaseFileNo")) Then .caseFileNo = CStr(theData.Item("CaseFileNo"))
            If Not IsDBNull(theData.Item("CRName")) Then .CRname = CStr(theData.Item("CRName"))
            If Not IsDBNull(theData.Item("CRAddress1")) Then .CRaddress1 = CStr(theData.Item("CRAddress1"))
            If Not IsDBNull(theData.Item("CRAddress2")) Then .CRaddress2 = CStr(theData.Item("CRAddress2"))
            If Not IsDBNull(theData.Item("CRCity")) Then .CRcity = CStr(theData.Item("CRCity"))
            If Not IsDBNull(theData.Item("CRState")) Then .CRstate = CStr(theData.Item("CRState"))
            If Not IsDBNull(theData.Item("CRStateFull")) Then .CRstateFull = CStr(theData.Item("CRStateFull"))
            If Not IsDBNull(theData.Item("CRZip")) Then .CRzip = CStr(theData.Item("CRZip"))
            If Not IsDBNull(theData.Item("CRPhone")) Then .CRphone = CStr(theData.Item("CRPhone"))
            If Not IsDBNull(theData.Item("TaxID")) Then .taxID = CStr(theData.Item("TaxID"))
            If Not IsDBNull(theData.Item("IRAFullName")) Then .aFullName = CStr(theData.Item("IRAFullName"))
            If Not IsDBNull(theData.Item("IRABBONum")) Then .aBBONum = CStr(theData.Item("IRABBONum"))
            If Not IsDBNull(theData.Item("IRAFirm")) Then .aFirm = CStr(theData.Item("IRAFirm"))
            If Not IsDBNull(theData.Item("IRAAddress1")) Then .aAddress1 = CStr(theData.Item("IRAAddress1"))
            If Not IsDBNull(theData.Item("IRAAddress2")) Then .aAddress2 = CStr(theData.Item("IRAAddress2"))
            If Not IsDBNull(theData.Item("IRACity")) Then .aCity = CStr(theData.Item("IRACity"))
            If Not IsDBNull(theData.Item("IRAState")) Then .aState = CStr(theData.Item("IRAState"))
            If Not IsDBNull(theData.Item("IRAStateFull")) Then .aStateFull = CStr(theData.Item("IRAStateFull"))
            If Not IsDBNull(theData.Item("IRAZip")) Then .aZip = CStr(theData.Item("IRAZip"))
            If Not IsDBNull(theData.Item("IRAPhone")) Then .aPhone = CStr(theData.Item("IRAPhone"))
            If Not IsDBNull(theData.Item("IRAFax")) Then .aFax = CStr(theData.Item("IRAFax"))
            If Not IsDBNull(theData.Item("IRAemail")) Then .aEmail = CStr(theData.Item("IRAemail"))
        End With
        ' The new object has no handlers attached yet, so the change events raised while filling
        ' it reached no listener.
        Return newObj
    End Function

    ''' <summary>
    ''' theID arrives as text and is appended to the query after the numeric check below. Only the
    ''' first matching row is read. With no match, a blank Insurer with id 0 is returned, and
    ''' callers can tell that case only by its id.
    ''' </summary>
    Public Shared Function GetInsurer(ByVal theID As String) As Insurer
        Dim newObj = New Insurer
        ' A non-numeric or empty value returns a blank Insurer without touching the database.
        ' IsNumeric is tested first, so a Nothing argument also ends here before Length is read.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then
            Return newObj
        End If
        Dim theCommand As System.Data.Common.DbCommand
        TL2Database.dbConnect()
        ' If the connection is not Open, no query runs and the blank Insurer is returned without
        ' an error.
        If TL2Database.ConnectionState = ConnectionState.Open Then
            theCommand = TL2Database.NewCommand("SELECT * FROM [InsurerInfo] WHERE id=" & theID)
            Using theCommand
                Try
                    Using theData = theCommand.ExecuteReader
                        If theData.HasRows Then
                            theData.Read()
                            newObj = LoadData(theData)
                        End If
                        ' The reader is closed explicitly here, and the Using block disposes it
                        ' again on exit.
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting Insurer: " & ex.Message, ex)
                End Try
            End Using
        End If
        ' Disconnects after the command is disposed; the returned object holds no reference to the
        ' reader or the connection.
        TL2Database.dbDisconnect()
        Return newObj
    End Function

    ''' <summary>
    ''' Returns an ArrayList with one Insurer per row whose Name length is above zero; rows with
    ''' empty or NULL names are left out, since LEN(NULL) is not greater than zero. The list is
    ''' empty when no row matches or the connection did not open. Items are typed Object, so callers
    ''' must cast them to Insurer.
    ''' </summary>
    Public Shared Function GetAllInsurers() As ArrayList
        Dim newArray As New ArrayList
        Dim newObj As Insurer
        Dim theCommand As System.Data.Common.DbCommand
        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            theCommand = TL2Database.NewCommand("SELECT * FROM [InsurerInfo] WHERE LEN(Name) > 0")
            Using theCommand
                Try
                    Using theData = theCommand.ExecuteReader
                        If theData.HasRows Then
                            ' Each Read advances one row, and LoadData makes a separate Insurer
                            ' for it, so the list entries share no state.
                            While theData.Read()
                                newObj = LoadData(theData)
                                newArray.Add(newObj)
                            End While
                        End If
                        theData.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    ' A failure surfaces as a DataException carrying the original message, and the
                    ' list built so far is discarded.
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If
        TL2Database.dbDisconnect()
        ' Returned even when the connection was not Open, in which case the list is empty.
        Return newArray
    End Function
#End Region


End Class
End Namespace
