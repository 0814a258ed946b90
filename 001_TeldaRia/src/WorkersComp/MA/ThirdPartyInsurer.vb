' Holds one party record with three groups of name, address and phone data and stores it as one
' row of the [TPIInfo] table: a main group, a CR-prefixed group, and an a-prefixed group that the
' Attorney* properties format. Every writable property raises PropertyChanged and marks the object
' changed. Read-only properties assemble the stored parts into one-line, multi-line or partial
' address strings. Save, SaveAsNew and Delete call dbConnect, build SQL text from the current
' values, run it inside a TransactionScope and then call dbDisconnect. LoadData maps a reader row
' onto a new instance for GetInsurer and GetAllInsurers, and ConvertTo copies the main name and
' address into other party types.
Option Explicit On

Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.ComponentModel
Imports System.Text
Imports System.Transactions


Namespace WorkersComp.MA
''' <summary>
''' Serves three contracts: ICommonDB for the persistence methods, INotifyPropertyChanged for
''' bindings, and ICommonParty for ConvertTo. A new instance has every string field set to
''' String.Empty and both ids at 0, which is also what GetInsurer returns when no row is found.
''' </summary>
Public Class ThirdPartyInsurer
    Implements ICommonDB
    Implements System.ComponentModel.INotifyPropertyChanged
	Implements TeldaRia.ICommonParty

    ''' <summary>
    ''' Dirty flag. Within this class only NotifyPropertyChanged writes it, and only ever to True,
    ''' so clearing it is done from outside through the hasChanged property.
    ''' </summary>
    Private m_hasChanged As Boolean
    ''' <summary>
    ''' Row key taken from the id column. It stays 0 until a row is loaded or an insert reads back
    ''' the generated value.
    ''' </summary>
    Private m_id As Long
    Private m_case_id As Int32
    ''' <summary>
    ''' Main group. It backs name and the address parts used by AddressString, AddressBlock,
    ''' StreetAddress and CityStateZip, and it maps to the unprefixed table columns.
    ''' </summary>
    Private m_name As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_pNum As String = String.Empty
    Private m_cfNum As String = String.Empty
    ''' <summary>
    ''' CR-prefixed group. It maps to the CR* columns and is formatted by the CR* address
    ''' properties.
    ''' </summary>
    Private m_CRname As String = String.Empty
    Private m_CRaddress1 As String = String.Empty
    Private m_CRaddress2 As String = String.Empty
    Private m_CRcity As String = String.Empty
    Private m_CRstate As String = String.Empty
    Private m_CRstateFull As String = String.Empty
    Private m_CRzip As String = String.Empty
    Private m_CRphone As String = String.Empty


    ''' <summary>
    ''' a-prefixed group. It maps to the TPIA* columns and is formatted by the Attorney* address
    ''' properties.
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


	''' <summary>
	''' Plain accessor for the dirty flag. Unlike the other writable properties, setting it raises
	''' no PropertyChanged event.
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
    ''' Writing id raises PropertyChanged and sets hasChanged, so Save and SaveAsNew notify
    ''' listeners when they store a newly generated key here.
    ''' </summary>
    Public Property id As Long
        Get
            Return m_id
        End Get
        Set(ByVal value As Long)
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property

    Public Property case_id As Int32
        Get
            Return m_case_id
        End Get
        Set(ByVal value As Int32)
            m_case_id = value
            NotifyPropertyChanged("case_id")
        End Set
    End Property

    ''' <summary>
    ''' name is also what ToString returns, and GetAllInsurers requires it to be non-empty in the
    ''' table.
    ''' </summary>
    Public Property name As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value
            NotifyPropertyChanged("name")
        End Set
	End Property

	''' <summary>
	''' The main address setters raise a second notification for AddressString because that value is
	''' computed from address1, address2, city, state and zip.
	''' </summary>
	Public Property address1 As String
		Get
			Return Me.m_address1
		End Get
		Set(ByVal value As String)
			Me.m_address1 = value
            NotifyPropertyChanged("address1")
            NotifyPropertyChanged("AddressString")
        End Set
	End Property

	Public Property address2() As String
		Get
			Return Me.m_address2
		End Get
		Set(ByVal value As String)
			Me.m_address2 = value
            NotifyPropertyChanged("address2")
            NotifyPropertyChanged("AddressString")
        End Set
	End Property

	Public Property city() As String
		Get
			Return Me.m_city
		End Get
		Set(ByVal value As String)
			Me.m_city = value
            NotifyPropertyChanged("city")
            NotifyPropertyChanged("AddressString")
        End Set
	End Property

	Public Property state() As String
		Get
			Return Me.m_state
		End Get
		Set(ByVal value As String)
			Me.m_state = value
            NotifyPropertyChanged("state")
            NotifyPropertyChanged("AddressString")
        End Set
	End Property


	''' <summary>
	''' stateFull is used by none of the address formatters. It is only stored, loaded, hashed and
	''' passed on by ConvertTo, so its setter notifies only itself.
	''' </summary>
	Public Property stateFull() As String
		Get
			Return Me.m_stateFull
		End Get
		Set(ByVal value As String)
			Me.m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
	End Property

	Public Property zip() As String
		Get
			Return Me.m_zip
		End Get
		Set(ByVal value As String)
			Me.m_zip = value
            NotifyPropertyChanged("zip")
            NotifyPropertyChanged("AddressString")
        End Set
	End Property

	''' <summary>
	''' phone feeds GetHashCode and the phone fields of ConvertTo targets (workPhone, phone or
	''' work_phone), but none of the address strings.
	''' </summary>
	Public Property phone() As String
		Get
			Return Me.m_phone
		End Get
		Set(ByVal value As String)
			Me.m_phone = value
            NotifyPropertyChanged("phone")
        End Set
    End Property

    ''' <summary>
    ''' pNum and cfNum are only stored and loaded. No formatter, hash or conversion reads them.
    ''' </summary>
    Public Property pNum As String
        Get
            Return Me.m_pNum
        End Get
        Set(ByVal value As String)
            Me.m_pNum = value
            NotifyPropertyChanged("pNum")
        End Set
    End Property

    Public Property cfNum As String
        Get
            Return Me.m_cfNum
        End Get
        Set(ByVal value As String)
            Me.m_cfNum = value
            NotifyPropertyChanged("cfNum")
        End Set
    End Property

    ''' <summary>
    ''' The CR setters notify only their own name. None of them also announces CRAddressString,
    ''' CRAddressBlock, CRStreetAddress or CRCityStateZip, so bindings to those computed values get
    ''' no notice from these setters.
    ''' </summary>
    Public Property CRname As String
        Get
            Return Me.m_CRname
        End Get
        Set(ByVal value As String)
            Me.m_CRname = value
            NotifyPropertyChanged("CRname")
        End Set
    End Property

    Public Property CRaddress1 As String
        Get
            Return Me.m_CRaddress1
        End Get
        Set(ByVal value As String)
            Me.m_CRaddress1 = value
            NotifyPropertyChanged("CRaddress1")
        End Set
    End Property

    Public Property CRaddress2 As String
        Get
            Return Me.m_CRaddress2
        End Get
        Set(ByVal value As String)
            Me.m_CRaddress2 = value
            NotifyPropertyChanged("CRaddress2")
        End Set
    End Property

    Public Property CRcity As String
        Get
            Return Me.m_CRcity
        End Get
        Set(ByVal value As String)
            Me.m_CRcity = value
            NotifyPropertyChanged("CRcity")
        End Set
    End Property

    Public Property CRstate As String
        Get
            Return Me.m_CRstate
        End Get
        Set(ByVal value As String)
            Me.m_CRstate = value
            NotifyPropertyChanged("CRstate")
        End Set
    End Property

    Public Property CRstateFull As String
        Get
            Return Me.m_CRstateFull
        End Get
        Set(ByVal value As String)
            Me.m_CRstateFull = value
            NotifyPropertyChanged("CRstateFull")
        End Set
    End Property

    Public Property CRzip As String
        Get
            Return Me.m_CRzip
        End Get
        Set(ByVal value As String)
            Me.m_CRzip = value
            NotifyPropertyChanged("CRzip")
        End Set
    End Property

    Public Property CRphone As String
        Get
            Return Me.m_CRphone
        End Get
        Set(ByVal value As String)
            Me.m_CRphone = value
            NotifyPropertyChanged("CRphone")
        End Set
    End Property


    ''' <summary>
    ''' Joins the non-empty main address parts on one line, with ", " between parts and a single
    ''' space before zip; an empty part is skipped along with its separator. For example, address1
    ''' "1 Elm St", empty address2, city "Salem", state "MA" and zip "01970" give "1 Elm St, Salem,
    ''' MA 01970", while zip alone gives "01970" with no leading space.
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then
                ss.Append(address1)
            End If
            If Not String.IsNullOrEmpty(address2) Then
                ' The separator is written only after something has been appended, so the result
                ' never starts with a comma when address1 is empty.
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If ss.Length > 0 Then
                    ss.Append(" ")
                End If
                ss.Append(zip)
            End If
            Return ss.ToString
        End Get
    End Property

    ''' <summary>
    ''' Applies the same joining rules as AddressString to the CR-prefixed parts.
    ''' </summary>
    Public ReadOnly Property CRAddressString() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(CRaddress1) Then
                ss.Append(CRaddress1)
            End If
            If Not String.IsNullOrEmpty(CRaddress2) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(CRaddress2)
            End If
            If Not String.IsNullOrEmpty(CRcity) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(CRcity)
            End If
            If Not String.IsNullOrEmpty(CRstate) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(CRstate)
            End If
            If Not String.IsNullOrEmpty(CRzip) Then
                If ss.Length > 0 Then
                    ss.Append(" ")
                End If
                ss.Append(CRzip)
            End If
            Return ss.ToString
        End Get
    End Property

    ''' <summary>
    ''' Appends both street lines without empty checks and puts ", " between them only when both
    ''' have text. "1 Elm St" with "Unit 2" gives "1 Elm St, Unit 2", and an empty address1 gives
    ''' just "Unit 2". address2 must not be Nothing here because its Length is read; the field
    ''' starts as String.Empty and LoadData skips DBNull.
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim ss As New StringBuilder
            ss.Append(address1)
            If ss.Length > 0 AndAlso address2.Length > 0 Then
                ss.Append(", ")
            End If
            ss.Append(address2)
            Return ss.ToString
        End Get
    End Property

    ''' <summary>
    ''' Works like StreetAddress for CRaddress1 and CRaddress2, with the same requirement that
    ''' CRaddress2 not be Nothing.
    ''' </summary>
    Public ReadOnly Property CRStreetAddress() As String
        Get
            Dim ss As New StringBuilder
            ss.Append(CRaddress1)
            If ss.Length > 0 AndAlso CRaddress2.Length > 0 Then
                ss.Append(", ")
            End If
            ss.Append(CRaddress2)
            Return ss.ToString
        End Get
    End Property


    ''' <summary>
    ''' Builds a multi-line block using ControlChars.VerticalTab as the line separator. Each street
    ''' line gets its own line, then city, state and zip share one line as "city, state zip". For
    ''' address1 "1 Elm St", city "Salem", state "MA" and zip "01970", the result is "1 Elm St", VT,
    ''' "Salem, MA 01970".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then
                ss.Append(address1)
            End If
            If Not String.IsNullOrEmpty(address2) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(city)
            End If
            ' state joins the city line with ", " when a city is present. Without a city, state
            ' starts a new line, or starts the block if nothing precedes it. For example, address1
            ' "1 Elm St", no city, state "MA" and zip "01970" give "1 Elm St", VT, "MA 01970".
            If Not String.IsNullOrEmpty(state) Then
                If Not String.IsNullOrEmpty(city) Then
                    ss.Append(", ")
                ElseIf ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(state)
            End If
            ' zip stays on the city/state line after a space when either city or state is present.
            ' Otherwise it gets a line of its own.
            If Not String.IsNullOrEmpty(zip) Then
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
                    ss.Append(" ")
                ElseIf ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(zip)
            End If
            Return ss.ToString
        End Get
    End Property


    ''' <summary>
    ''' Uses the same layout as AddressBlock for the CR-prefixed parts.
    ''' </summary>
    Public ReadOnly Property CRAddressBlock() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(CRaddress1) Then
                ss.Append(CRaddress1)
            End If
            If Not String.IsNullOrEmpty(CRaddress2) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(CRaddress2)
            End If
            If Not String.IsNullOrEmpty(CRcity) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(CRcity)
            End If
            If Not String.IsNullOrEmpty(CRstate) Then
                If Not String.IsNullOrEmpty(CRcity) Then
                    ss.Append(", ")
                ElseIf ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(CRstate)
            End If
            If Not String.IsNullOrEmpty(CRzip) Then
                If Not String.IsNullOrEmpty(CRcity) Or Not String.IsNullOrEmpty(CRstate) Then
                    ss.Append(" ")
                ElseIf ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(CRzip)
            End If
            Return ss.ToString
        End Get
    End Property


    ''' <summary>
    ''' Produces only the last address line, "city, state zip", skipping empty parts with their
    ''' separators. For example, state "MA" and zip "01970" without a city give "MA 01970".
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(city) Then
                ss.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If ss.Length > 0 Then
                    ss.Append(" ")
                End If
                ss.Append(zip)
            End If
            Return ss.ToString
        End Get
    End Property

    ''' <summary>
    ''' CR-prefixed counterpart of CityStateZip.
    ''' </summary>
    Public ReadOnly Property CRCityStateZip() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(CRcity) Then
                ss.Append(CRcity)
            End If
            If Not String.IsNullOrEmpty(CRstate) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(CRstate)
            End If
            If Not String.IsNullOrEmpty(CRzip) Then
                If ss.Length > 0 Then
                    ss.Append(" ")
                End If
                ss.Append(CRzip)
            End If
            Return ss.ToString
        End Get
    End Property


    ''' <summary>
    ''' The a-prefixed setters notify only their own name. The Attorney* computed properties get no
    ''' separate notification.
    ''' </summary>
    Public Property aFullName As String
        Get
            Return Me.m_aFullName
        End Get
        Set(ByVal value As String)
            Me.m_aFullName = value
            NotifyPropertyChanged("aFullName")
        End Set
    End Property

    Public Property aBBONum As String
        Get
            Return Me.m_aBBONum
        End Get
        Set(ByVal value As String)
            Me.m_aBBONum = value
            NotifyPropertyChanged("aBBONum")
        End Set
    End Property

    Public Property aFirm As String
        Get
            Return Me.m_aFirm
        End Get
        Set(ByVal value As String)
            Me.m_aFirm = value
            NotifyPropertyChanged("aFirm")
        End Set
    End Property

    Public Property aAddress1 As String
        Get
            Return Me.m_aAddress1
        End Get
        Set(ByVal value As String)
            Me.m_aAddress1 = value
            NotifyPropertyChanged("aAddress1")
        End Set
    End Property

    Public Property aAddress2 As String
        Get
            Return Me.m_aAddress2
        End Get
        Set(ByVal value As String)
            Me.m_aAddress2 = value
            NotifyPropertyChanged("aAddress2")
        End Set
    End Property

    Public Property aCity As String
        Get
            Return Me.m_aCity
        End Get
        Set(ByVal value As String)
            Me.m_aCity = value
            NotifyPropertyChanged("aCity")
        End Set
    End Property

    Public Property aState As String
        Get
            Return Me.m_aState
        End Get
        Set(ByVal value As String)
            Me.m_aState = value
            NotifyPropertyChanged("aState")
        End Set
    End Property

    Public Property aStateFull As String
        Get
            Return Me.m_aStateFull
        End Get
        Set(ByVal value As String)
            Me.m_aStateFull = value
            NotifyPropertyChanged("aStateFull")
        End Set
    End Property


    Public Property aZip As String
        Get
            Return Me.m_aZip
        End Get
        Set(ByVal value As String)
            Me.m_aZip = value
            NotifyPropertyChanged("aZip")
        End Set
    End Property

    Public Property aPhone As String
        Get
            Return Me.m_aPhone
        End Get
        Set(ByVal value As String)
            Me.m_aPhone = value
            NotifyPropertyChanged("aPhone")
        End Set
    End Property

    Public Property aFax As String
        Get
            Return Me.m_aFax
        End Get
        Set(ByVal value As String)
            Me.m_aFax = value
            NotifyPropertyChanged("aFax")
        End Set
    End Property

    Public Property aEmail As String
        Get
            Return Me.m_aEmail
        End Get
        Set(ByVal value As String)
            Me.m_aEmail = value
            NotifyPropertyChanged("aEmail")
        End Set
    End Property


    ''' <summary>
    ''' Applies the single-line rules of AddressString to aAddress1, aAddress2, aCity, aState and
    ''' aZip. Name, firm, BBO number, phone, fax and email are left out.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressString() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then
                ss.Append(aAddress1)
            End If
            If Not String.IsNullOrEmpty(aAddress2) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(aAddress2)
            End If
            If Not String.IsNullOrEmpty(aCity) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If ss.Length > 0 Then
                    ss.Append(" ")
                End If
                ss.Append(aZip)
            End If
            Return ss.ToString
        End Get
    End Property

    ''' <summary>
    ''' Joins the two street lines like StreetAddress does. aAddress2 must not be Nothing because
    ''' its Length is read.
    ''' </summary>
    Public ReadOnly Property AttorneyStreetAddress() As String
        Get
            Dim ss As New StringBuilder
            ss.Append(aAddress1)
            If ss.Length > 0 AndAlso aAddress2.Length > 0 Then
                ss.Append(", ")
            End If
            ss.Append(aAddress2)
            Return ss.ToString
        End Get
    End Property


    ''' <summary>
    ''' Begins with the same address layout as AddressBlock for the a-prefixed parts, then adds
    ''' labeled lines. aFullName, aFirm and aFax never appear in the block.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressBlock() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(aAddress1) Then
                ss.Append(aAddress1)
            End If
            If Not String.IsNullOrEmpty(aAddress2) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(aAddress2)
            End If
            If Not String.IsNullOrEmpty(aCity) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If Not String.IsNullOrEmpty(aCity) Then
                    ss.Append(", ")
                ElseIf ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If Not String.IsNullOrEmpty(aCity) Or Not String.IsNullOrEmpty(aState) Then
                    ss.Append(" ")
                ElseIf ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append(aZip)
            End If
            ' Each labeled line ("BBO # ", "Phone: ", "Email: ") is added only when its value is
            ' non-empty, and gets a separator only if the block already has text. With no address
            ' and only aPhone "555-0100", the result is "Phone: 555-0100".
            If Not String.IsNullOrEmpty(aBBONum) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append("BBO # ")
                ss.Append(aBBONum)
            End If
            If Not String.IsNullOrEmpty(aPhone) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append("Phone: ")
                ss.Append(aPhone)
            End If
            If Not String.IsNullOrEmpty(aEmail) Then
                If ss.Length > 0 Then
                    ss.Append(ControlChars.VerticalTab)
                End If
                ss.Append("Email: ")
                ss.Append(aEmail)
            End If
            Return ss.ToString
        End Get
    End Property

    ''' <summary>
    ''' a-prefixed counterpart of CityStateZip.
    ''' </summary>
    Public ReadOnly Property AttorneyCityStateZip() As String
        Get
            Dim ss As New StringBuilder
            If Not String.IsNullOrEmpty(aCity) Then
                ss.Append(aCity)
            End If
            If Not String.IsNullOrEmpty(aState) Then
                If ss.Length > 0 Then
                    ss.Append(", ")
                End If
                ss.Append(aState)
            End If
            If Not String.IsNullOrEmpty(aZip) Then
                If ss.Length > 0 Then
                    ss.Append(" ")
                End If
                ss.Append(aZip)
            End If
            Return ss.ToString
        End Get
    End Property


    ''' <summary>
    ''' MemberwiseClone copies every field, including id and hasChanged, so calling Save on the copy
    ''' updates the same row as the original. The event's hidden delegate field is copied too, so
    ''' handlers attached to the original also receive the copy's notifications.
    ''' </summary>
    Public Function ShallowCopy() As ThirdPartyInsurer
        Return DirectCast(Me.MemberwiseClone(), ThirdPartyInsurer)
    End Function

    ''' <summary>
    ''' Decides equality in three stages: the same runtime type, the same GetHashCode, and then
    ''' every public instance property declared on this class compared by value through reflection.
    ''' </summary>
    Overrides Function Equals(obj As Object) As Boolean
        ' If parameter is null or of another type return false.
        If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then
            Return False
        End If

        ' The hash check is a quick reject. Objects whose id, name or main address fields differ
        ' normally fail here before any reflection runs.
        Dim i As Integer = GetHashCode()
        If Not (i.Equals(obj.GetHashCode)) Then Return False

        Dim thisType As Type = Me.GetType
        Dim objType As Type = obj.GetType

        ' DeclaredOnly with Public and Instance returns the writable properties, the computed
        ' address strings and hasChanged. Two objects with identical data but different hasChanged
        ' values therefore compare unequal.
        Dim csprops() As Reflection.PropertyInfo = thisType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.DeclaredOnly)
        Dim eq As Boolean = False
        For Each cs As Reflection.PropertyInfo In csprops
            Dim cs2 As Reflection.PropertyInfo = objType.GetProperty(cs.Name)
            Dim v1 As Object = cs.GetValue(Me, Nothing)
            Dim v2 As Object = cs2.GetValue(obj, Nothing)
            ' When both values are present, they are compared with Equals, and the loop stops at
            ' the first mismatch.
            If v1 IsNot Nothing And v2 IsNot Nothing Then
                eq = v1.Equals(v2)
                If Not eq Then Exit For
                Continue For
            End If
            ' Both values being Nothing counts as a match for that property.
            If v1 Is Nothing And v2 Is Nothing Then
                eq = True
                Continue For
            End If
            ' Exactly one value is Nothing, so the objects differ. Because every mismatch exits
            ' with False, finishing the loop means all properties matched and eq is True.
            eq = False
            Exit For
        Next
        Return eq
    End Function

    ''' <summary>
    ''' XORs the hashes of id and the main name and address fields. case_id, pNum, cfNum and the CR
    ''' and a-prefixed groups do not affect the hash; objects differing only there share a hash and
    ''' are told apart by the reflection pass in Equals.
    ''' </summary>
    Overrides Function GetHashCode() As Integer
        Return Me.id.GetHashCode Xor Me.name.GetHashCode Xor Me.address1.GetHashCode Xor Me.address2.GetHashCode Xor Me.city.GetHashCode Xor Me.state.GetHashCode Xor Me.stateFull.GetHashCode Xor Me.zip.GetHashCode Xor Me.phone.GetHashCode
    End Function


    ''' <summary>
    ''' Returns name alone, so lists and controls that show items through ToString display only the
    ''' name.
    ''' </summary>
    Overrides Function ToString() As String
        Return name
    End Function


    ''' <summary>
    ''' Deletes the row whose id matches this instance. The instance keeps its id and values
    ''' afterwards, so a later Save finds no row and inserts it again as a new record.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        'Delete this object from the database.
        'Throw an exception if anything goes wrong.
        dbConnect()
        ' If ExecuteNonQuery throws, ts.Complete is skipped and disposing the scope rolls the
        ' delete back. The failure is logged and rethrown as a DataException carrying the SQL text
        ' and the original message.
        Using ts As New TransactionScope
            Using CMD As DbCommand = NewCommand("DELETE FROM [TPIInfo] WHERE id=" & id)
                Try
                    CMD.ExecuteNonQuery()
                    Exit Try
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & CMD.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                Finally
                End Try
            End Using
            ts.Complete()
        End Using
        dbDisconnect()
    End Sub

	''' <summary>
	''' Chooses between update and insert by first looking up the current id in [TPIInfo]. The
	''' lookup and the write share one TransactionScope, so they commit together or not at all.
	''' </summary>
	Public Sub Save() Implements ICommonDB.Save
		'Insert this object into the database if it doesn't exist, 
		'or update it if it does.
		'Throw an exception if anythign goes wrong
		dbConnect()
		' When the connection did not open, the method writes nothing and returns normally after
		' dbDisconnect.
		If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                Dim found As Boolean
                ' Only HasRows is read, so any matching row counts as found. The reader is closed
                ' before the next command runs on the connection.
                Using cmd1 As DbCommand = NewCommand("SELECT id FROM [TPIInfo] WHERE id=" & id)
                    Try
                        Using dr As DbDataReader = cmd1.ExecuteReader
                            found = dr.HasRows
                            dr.Close()
                        End Using
                        Exit Try
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    Finally
                    End Try
                End Using

                ' When the row exists, every data column, including case_id, is overwritten from
                ' this instance, keyed by id.
                If found Then
                    Using cmd As DbCommand = NewCommand(MakeUpdateQuery)
                        Try
                            cmd.ExecuteNonQuery()
                            Exit Try
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        Finally
                        End Try
                    End Using
                Else
                    ' When no row exists, the insert runs first and the generated key is read
                    ' right after it, inside the same scope.
                    Using cmd As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            cmd.ExecuteNonQuery()
                            Exit Try
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        Finally
                        End Try

                    End Using
                    ' ExecuteScalar returns Object, and assigning it to the Long id relies on
                    ' implicit conversion. Storing it raises PropertyChanged("id") and marks the
                    ' object changed.
                    Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            id = cmd.ExecuteScalar
                            Exit Try
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        Finally
                        End Try
                    End Using
                End If
                ' Complete is reached only if no command threw. Otherwise disposing the scope
                ' rolls back the whole save.
                ts.Complete()
            End Using
		End If
		dbDisconnect()
	End Sub

	''' <summary>
	''' Always inserts, whatever id holds, then replaces id with the new key. Afterwards this
	''' instance refers to the new row, and the row it was loaded from is left unchanged.
	''' </summary>
	Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
		'Used when loading one object and then saving it as a new one.
		'Insert this object into the database and update its ID from
		'the last insert record id.
		'Throw an exception if anythign goes wrong
		dbConnect()
		If ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope
                Using cmd As DbCommand = NewCommand(MakeInsertQuery)
                    Try
                        cmd.ExecuteNonQuery()
                        Exit Try
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    Finally
                    End Try
                End Using
                ' Reads back the key exactly as the insert branch of Save does, so later Save
                ' calls update the new row.
                Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
                    Try
                        id = cmd.ExecuteScalar
                        Exit Try
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    Finally
                    End Try
                End Using
                ' Marks the insert and key read as done. Without this call, disposing the scope
                ' rolls the insert back.
                ts.Complete()
            End Using
		End If
		dbDisconnect()
	End Sub


	''' <summary>
	''' Raised by NotifyPropertyChanged with the property name. Setters for the main address parts
	''' raise it twice, the second time for AddressString.
	''' </summary>
	Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Single path for change notification. It raises the event before setting hasChanged, so
	''' handlers running during the event still see the previous flag value.
	''' </summary>
	Private Sub NotifyPropertyChanged(ByVal propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		hasChanged = True
	End Sub


    ''' <summary>
    ''' Builds a new object of the requested type filled from the main group only; pNum, cfNum and
    ''' the CR and a-prefixed groups are never carried over. name goes into the target's first-name
    ''' field and its full-name field (nameFML, fullName or fml), or into name for targets that have
    ''' one.
    ''' </summary>
    Public Function ConvertTo(ByVal theType As Type) As Object Implements ICommonParty.ConvertTo
        Select Case theType
            ' Asking for this class returns the same instance, not a copy, so changes to the
            ' result change this object.
            Case Is = GetType(ThirdPartyInsurer)
                Return Me
            ' Targets differ in what they receive. Criminal.MA.Person gets phone as workPhone,
            ' Child and Corporate.MA.Party get no phone, and Corporate.MA.Party gets the name only
            ' as fullName.
            Case Is = GetType(TeldaRia.Criminal.MA.Person)
                Return New TeldaRia.Criminal.MA.Person With {.firstName = Me.name, .nameFML = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .workPhone = Me.phone}
            Case Is = GetType(TeldaRia.Divorce.Common.Child)
                Return New TeldaRia.Divorce.Common.Child With {.firstName = Me.name, .fullName = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip}
            Case Is = GetType(TeldaRia.Divorce.Common.Party)
                Return New TeldaRia.Divorce.Common.Party With {.firstName = Me.name, .fullName = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.GenLit.MA.Person)
                Return New TeldaRia.GenLit.MA.Person With {.firstName = Me.name, .fml = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.PersonalInjury.MA.Person)
                Return New TeldaRia.PersonalInjury.MA.Person With {.firstName = Me.name, .fml = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.Probate.Common.Person)
                Return New TeldaRia.Probate.Common.Person With {.firstName = Me.name, .fml = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.RealEstate.Common.Person)
                Return New TeldaRia.RealEstate.Common.Person With {.firstName = Me.name, .fml = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.WorkersComp.MA.Employee)
                Return New TeldaRia.WorkersComp.MA.Employee With {.firstName = Me.name, .nameFML = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.WorkersComp.MA.Employer)
                Return New TeldaRia.WorkersComp.MA.Employer With {.name = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.WorkersComp.MA.Insurer)
                Return New TeldaRia.WorkersComp.MA.Insurer With {.name = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            Case Is = GetType(TeldaRia.WorkersComp.MA.ThirdParty)
                Return New TeldaRia.WorkersComp.MA.ThirdParty With {.name = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            ' CommonParty is the only target that also receives case_id, the fixed role text and
            ' SourceObject set to this instance. Its phone goes to work_phone.
            Case Is = GetType(TeldaRia.TLCommon.CommonParty)
                Return New TeldaRia.TLCommon.CommonParty With {.case_id = Me.case_id, .role = "Third Party Insurer", .firstName = Me.name, .nameFML = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .work_phone = Me.phone, .SourceObject = Me}
            Case Is = GetType(TeldaRia.WorkersComp.MA.VocationalRehabilitation)
                Return New TeldaRia.WorkersComp.MA.VocationalRehabilitation With {.name = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone}
            ' ConsultationData receives the name only.
            Case Is = GetType(TeldaRia.ConsultationData)
                Return New TeldaRia.ConsultationData With {.name = Me.name}
            Case Is = GetType(TeldaRia.Corporate.MA.Party)
                Return New TeldaRia.Corporate.MA.Party With {.fullName = Me.name, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip}
            ' Any other requested type raises InvalidCastException naming both types.
            Case Else
                Throw New System.InvalidCastException("Object of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
        End Select
    End Function

    ''' <summary>
    ''' The column list and the VALUES list must stay in the same order and count, 31 each. id is
    ''' left out so the table supplies it, and Save or SaveAsNew reads it back. case_id is written
    ''' as a bare number, and every string goes through QuoteStringSQL before being spliced in.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Dim strSQL As String
        strSQL = "INSERT INTO [TPIInfo] (case_id, Name, Address1, Address2, City, State, StateFull, Zip, Phone, PNum, CFNum, CRName, CRAddress1, CRAddress2, CRCity, CRState, CRStateFull, CRZip, CRPhone, " & _
            "TPIAFullName, TPIABBONum, TPIAFirm, TPIAAddress1, TPIAAddress2, TPIACity, TPIAState, TPIAStateFull, TPIAZip, TPIAPhone, TPIAFax, TPIAemail" & _
            ") VALUES (" & _
            case_id & ", " & QuoteStringSQL(Me.name) & ", " & QuoteStringSQL(Me.address1) & ", " & QuoteStringSQL(Me.address2) & ", " & QuoteStringSQL(Me.city) & ", " & _
            QuoteStringSQL(Me.state) & ", " & QuoteStringSQL(Me.stateFull) & ", " & QuoteStringSQL(Me.zip) & ", " & QuoteStringSQL(Me.phone) & ", " & QuoteStringSQL(Me.pNum) & ", " & QuoteStringSQL(Me.cfNum) & ", " & _
            QuoteStringSQL(Me.CRname) & ", " & QuoteStringSQL(Me.CRaddress1) & ", " & QuoteStringSQL(Me.CRaddress2) & ", " & QuoteStringSQL(Me.CRcity) & ", " & _
            QuoteStringSQL(Me.CRstate) & ", " & QuoteStringSQL(Me.CRstateFull) & ", " & QuoteStringSQL(Me.CRzip) & ", " & QuoteStringSQL(Me.CRphone) & ", " & _
            QuoteStringSQL(Me.aFullName) & ", " & QuoteStringSQL(Me.aBBONum) & ", " & QuoteStringSQL(Me.aFirm) & ", " & _
            QuoteStringSQL(Me.aAddress1) & ", " & QuoteStringSQL(Me.aAddress2) & ", " & QuoteStringSQL(Me.aCity) & ", " & _
            QuoteStringSQL(Me.aState) & ", " & QuoteStringSQL(Me.aStateFull) & ", " & QuoteStringSQL(Me.aZip) & ", " & QuoteStringSQL(Me.aPhone) & ", " & _
            QuoteStringSQL(Me.aFax) & ", " & QuoteStringSQL(Me.aEmail) & _
            ")"
        Return strSQL
    End Function

    ''' <summary>
    ''' Sets all 31 data columns from the current values and targets the row by id; the update never
    ''' changes id itself. A new table column has to be added here, in MakeInsertQuery and in
    ''' LoadData under the same name.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Dim strSQL As String
        strSQL = "UPDATE [TPIInfo] SET case_id=" & Me.case_id & ", Name=" & QuoteStringSQL(Me.name) & ", Address1=" & QuoteStringSQL(Me.address1) & ", Address2=" & QuoteStringSQL(Me.address2) & _
            ", City=" & QuoteStringSQL(Me.city) & ", State=" & QuoteStringSQL(Me.state) & ", StateFull=" & QuoteStringSQL(Me.stateFull) & _
            ", Zip=" & QuoteStringSQL(Me.zip) & ", Phone=" & QuoteStringSQL(Me.phone) & _
            ", PNum=" & QuoteStringSQL(Me.pNum) & _
            ", CFNum=" & QuoteStringSQL(Me.cfNum) & _
            ", CRName=" & QuoteStringSQL(Me.CRname) & ", CRAddress1=" & QuoteStringSQL(Me.CRaddress1) & _
            ", CRAddress2=" & QuoteStringSQL(Me.CRaddress2) & ", CRCity=" & QuoteStringSQL(Me.CRcity) & _
            ", CRState=" & QuoteStringSQL(Me.CRstate) & ", CRStateFull=" & QuoteStringSQL(Me.CRstateFull) & _
            ", CRZip=" & QuoteStringSQL(Me.CRzip) & ", CRPhone=" & QuoteStringSQL(Me.CRphone) & _
            ", TPIAFullName=" & QuoteStringSQL(Me.aFullName) & _
            ", TPIABBONum=" & QuoteStringSQL(Me.aBBONum) & ", TPIAFirm=" & QuoteStringSQL(Me.aFirm) & _
            ", TPIAAddress1=" & QuoteStringSQL(Me.aAddress1) & ", TPIAAddress2=" & QuoteStringSQL(Me.aAddress2) & _
            ", TPIACity=" & QuoteStringSQL(Me.aCity) & ", TPIAState=" & QuoteStringSQL(Me.aState) & ", TPIAStateFull=" & QuoteStringSQL(Me.aStateFull) & _
            ", TPIAZip=" & QuoteStringSQL(Me.aZip) & ", TPIAPhone=" & QuoteStringSQL(Me.aPhone) & _
            ", TPIAFax=" & QuoteStringSQL(Me.aFax) & ", TPIAemail=" & QuoteStringSQL(Me.aEmail) & _
            " WHERE id=" & Me.id
        Return strSQL
    End Function

    ''' <summary>
    ''' Reads the reader's current row, so the caller must call Read first. Each column is looked up
    ''' by name, and DBNull leaves the field at its default (String.Empty or 0). Values are assigned
    ''' through the properties, so every non-null column raises PropertyChanged and the loaded
    ''' object returns with hasChanged True.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As ThirdPartyInsurer
        Dim x As New ThirdPartyInsurer
        With x
            ' The key is taken as stored. A NULL id leaves it at 0, the same value a blank
            ' instance has.
            If Not IsDBNull(theData("id")) Then .id = theData("id")
            ' case_id is set only when the value is both non-null and numeric, and anything else
            ' leaves it at 0. CInt turns the text "7" into 7 and rounds a fractional value to a
            ' whole number.
            If Not IsDBNull(theData("case_id")) Then
                If IsNumeric(theData("case_id")) Then
                    .case_id = CInt(theData("case_id"))
                End If
            End If
            ' These assignments take the column value as Object and rely on implicit conversion to
            ' String, which requires Option Strict to be off.
            If Not IsDBNull(theData("Name")) Then .name = theData("Name")
            If Not IsDBNull(theData("Address1")) Then .address1 = theData("Address1")
            If Not IsDBNull(theData("Address2")) Then .address2 = theData("Address2")
            If Not IsDBNull(theData("City")) Then .city = theData("City")
            If Not IsDBNull(theData("State")) Then .state = theData("State")
            If Not IsDBNull(theData("StateFull")) Then .stateFull = theData("StateFull")
            If Not IsDBNull(theData("Zip")) Then .zip = theData("Zip")
            If Not IsDBNull(theData("Phone")) Then .phone = theData("Phone")
            If Not IsDBNull(theData("PNum")) Then .pNum = theData("PNum")
            If Not IsDBNull(theData("CFNum")) Then .cfNum = theData("CFNum")


            ' The CR* columns fill the CR-prefixed properties one to one.
            If Not IsDBNull(theData("CRName")) Then .CRname = theData("CRName")
            If Not IsDBNull(theData("CRAddress1")) Then .CRaddress1 = theData("CRAddress1")
            If Not IsDBNull(theData("CRAddress2")) Then .CRaddress2 = theData("CRAddress2")
            If Not IsDBNull(theData("CRCity")) Then .CRcity = theData("CRCity")
            If Not IsDBNull(theData("CRState")) Then .CRstate = theData("CRState")
            If Not IsDBNull(theData("CRStateFull")) Then .CRstateFull = theData("CRStateFull")
            If Not IsDBNull(theData("CRZip")) Then .CRzip = theData("CRZip")
            If Not IsDBNull(theData("CRPhone")) Then .CRphone = theData("CRPhone")


            ' The TPIA* columns fill the a-prefixed properties; apart from case, the names differ
            ' only in that prefix. A rename on either side must be matched here and in both query
            ' builders.
            If Not IsDBNull(theData("TPIAFullName")) Then .aFullName = theData("TPIAFullName")
            If Not IsDBNull(theData("TPIABBONum")) Then .aBBONum = theData("TPIABBONum")
            If Not IsDBNull(theData("TPIAFirm")) Then .aFirm = theData("TPIAFirm")
            If Not IsDBNull(theData("TPIAAddress1")) Then .aAddress1 = theData("TPIAAddress1")
            If Not IsDBNull(theData("TPIAAddress2")) Then .aAddress2 = theData("TPIAAddress2")
            If Not IsDBNull(theData("TPIACity")) Then .aCity = theData("TPIACity")
            If Not IsDBNull(theData("TPIAState")) Then .aState = theData("TPIAState")
            If Not IsDBNull(theData("TPIAStateFull")) Then .aStateFull = theData("TPIAStateFull")
            If Not IsDBNull(theData("TPIAZip")) Then .aZip = theData("TPIAZip")
            If Not IsDBNull(theData("TPIAPhone")) Then .aPhone = theData("TPIAPhone")
            If Not IsDBNull(theData("TPIAFax")) Then .aFax = theData("TPIAFax")
            If Not IsDBNull(theData("TPIAemail")) Then .aEmail = theData("TPIAemail")
        End With
        Return x
    End Function

    ''' <summary>
    ''' Takes the key as a string. Anything IsNumeric rejects, including Nothing and "", returns a
    ''' blank instance with id 0 without touching the database, and OrElse keeps theID.Length from
    ''' being read in that case.
    ''' </summary>
    Public Shared Function GetInsurer(ByVal theID As String) As ThirdPartyInsurer
        Dim x As New ThirdPartyInsurer
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return x

        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            ' The IsNumeric check above limits theID to numeric text before it is concatenated
            ' into the WHERE clause.
            Using cmd As DbCommand = NewCommand("SELECT * FROM [TPIInfo] WHERE id=" & theID)
                Try
                    Using dr As DbDataReader = cmd.ExecuteReader
                        ' Only the first row is read. When no row matches or the connection did
                        ' not open, the blank instance from the start is returned, so callers can
                        ' recognize "not found" by id = 0.
                        If dr.HasRows Then
                            dr.Read()
                            x = LoadData(dr)
                        End If
                        dr.Close()
                    End Using
                    Exit Try
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting Third Party Insurer: " & ex.Message, ex)
                Finally
                End Try
            End Using
        End If
        dbDisconnect()
        Return x
    End Function

    ''' <summary>
    ''' Returns an untyped ArrayList whose items are ThirdPartyInsurer instances. It is empty when
    ''' the connection does not open or no row qualifies, and with no ORDER BY the items come in
    ''' whatever order the database returns.
    ''' </summary>
    Public Shared Function GetAllInsurers() As ArrayList
        Dim x As New ArrayList
        Dim y As ThirdPartyInsurer

        dbConnect()
        If ConnectionState = ConnectionState.Open Then
            ' LEN(Name) > 0 leaves out rows whose Name is empty or NULL, since LEN of NULL is NULL
            ' and the comparison is not true.
            Using cmd As DbCommand = NewCommand("SELECT * FROM [TPIInfo] WHERE LEN(Name) > 0")
                Try
                    Using dr As DbDataReader = cmd.ExecuteReader
                        If dr.HasRows Then
                            ' Each row becomes a fresh instance through LoadData, so the items
                            ' also come back marked as changed.
                            While dr.Read
                                y = LoadData(dr)
                                x.Add(y)
                            End While
                        End If
                        dr.Close()
                    End Using
                    Exit Try
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                Finally
                End Try
            End Using
        End If
        dbDisconnect()
        Return x
    End Function

End Class
End Namespace
