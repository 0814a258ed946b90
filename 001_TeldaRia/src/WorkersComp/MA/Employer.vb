' Holds one employer in a case, with the employer's own address and phone, business identifiers, a
' self-insured flag, and the employer's attorney. Every property setter stores its field and then
' calls NotifyPropertyChanged, which raises PropertyChanged and sets hasChanged. Read-only
' properties build address text on demand from the stored parts. Save, SaveAsNew and Delete wrap
' dbConnect/dbDisconnect around SQL that is built as a string and run inside a TransactionScope.
' The shared GetPerson and GetAllPeople read [EmployerInfo] rows back through LoadData, and
' ConvertTo copies the name and address into party types used elsewhere in the program.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports System.ComponentModel

Namespace WorkersComp.MA
    ''' <summary>
    ''' Implements ICommonDB for persistence, INotifyPropertyChanged for data binding and
    ''' ICommonParty for ConvertTo. All state lives in the private fields below, and every public
    ''' property reads or writes one of them or derives text from them.
    ''' </summary>
    Public Class Employer
        Implements ICommonDB, INotifyPropertyChanged, ICommonParty


#Region "Declarations"
        ''' <summary>
        ''' Dirty flag. Every notifying setter sets it to True through NotifyPropertyChanged. Its
        ''' own setter writes the field directly, so assigning it raises no event and does not set
        ''' itself again.
        ''' </summary>
        Private m_hasChanged As Boolean
        ''' <summary>
        ''' Primary key of the [EmployerInfo] row. It stays 0 on a new object until Save or
        ''' SaveAsNew reads back the generated id. Save, Delete and MakeUpdateQuery all select the
        ''' row by this value.
        ''' </summary>
        Private m_id As Long

        ''' <summary>
        ''' Saved to the case_id column and copied into CommonParty by ConvertTo. It is not part of
        ''' GetHashCode.
        ''' </summary>
        Private m_case_id As Integer

        ''' <summary>
        ''' Used as the display text by ToString and as every name field that ConvertTo fills.
        ''' GetAllPeople skips rows where this column is empty.
        ''' </summary>
        Private m_name As String = String.Empty

        ' Party address
        Private m_address1 As String = String.Empty
        ''' <summary>
        ''' Each string field starts as String.Empty, not Nothing. This lets the address builders
        ''' call .Length, and GetHashCode call .GetHashCode, on the field without a null check.
        ''' </summary>
        Private m_address2 As String = String.Empty
        Private m_city As String = String.Empty
        Private m_state As String = String.Empty
        ''' <summary>
        ''' Saved and copied by ConvertTo, but no derived address property reads it, so its setter
        ''' does not announce AddressString.
        ''' </summary>
        Private m_stateFull As String = String.Empty
        Private m_zip As String = String.Empty

        ' Party contact data
        Private m_phone As String = String.Empty

        ''' <summary>
        ''' The three business fields below are only stored, saved and hashed. No derived property
        ''' or ConvertTo target reads them.
        ''' </summary>
        Private m_businessType As String = String.Empty
        Private m_taxID As String = String.Empty
        Private m_industryCode As String = String.Empty

        ' Is the employer self-insured?
        Private m_selfInsured As Boolean

        ' Self Insured Number
        Private m_siNum As String = String.Empty

        ' Employer's attorney
        Private m_aFullName As String = String.Empty
        ''' <summary>
        ''' Stored as the ERABBONum column. AttorneyAddressBlock prints it after the literal "BBO #
        ''' ".
        ''' </summary>
        Private m_aBBONum As String = String.Empty

        ''' <summary>
        ''' Saved and loaded, but none of the attorney address properties include it.
        ''' </summary>
        Private m_aFirm As String = String.Empty

        ' Attorney's Address
        Private m_aAddress1 As String = String.Empty
        ''' <summary>
        ''' The attorney address fields feed AttorneyAddressString, AttorneyStreetAddress,
        ''' AttorneyAddressBlock and AttorneyCityStateZip. Their setters announce only their own
        ''' name.
        ''' </summary>
        Private m_aAddress2 As String = String.Empty
        Private m_aCity As String = String.Empty
        Private m_aState As String = String.Empty
        Private m_aStateFull As String = String.Empty
        Private m_aZip As String = String.Empty

        ' Attorney's Contact Data
        Private m_aPhone As String = String.Empty
        ''' <summary>
        ''' Saved and loaded only. AttorneyAddressBlock adds the phone and email lines but not the
        ''' fax.
        ''' </summary>
        Private m_aFax As String = String.Empty
        Private m_aEmail As String = String.Empty


        ''' <summary>
        ''' Does no work of its own. Every field already holds its default from the declarations, so
        ''' a new Employer has id 0, case_id 0, selfInsured False and empty strings.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Shows whether any notifying property has been assigned since the flag was last cleared.
        ''' Setting it does not raise PropertyChanged.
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
        ''' Save and SaveAsNew assign the generated key through this setter. So saving an object
        ''' also raises a "id" change and leaves hasChanged True.
        ''' </summary>
        Public Property id() As Long
            Get
                Return m_id
            End Get
            Set(value As Long)
                m_id = value
                NotifyPropertyChanged("id")
            End Set
        End Property

        Public Property case_id() As Integer
            Get
                Return m_case_id
            End Get
            Set(value As Integer)
                m_case_id = value
                NotifyPropertyChanged("case_id")
            End Set
        End Property

        Public Property name() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
                NotifyPropertyChanged("name")
            End Set
        End Property

        ''' <summary>
        ''' Each of the five address parts that AddressString reads also raises a change for
        ''' AddressString. A control bound to the combined text then refreshes when any part is
        ''' edited.
        ''' </summary>
        Public Property address1() As String
            Get
                Return m_address1
            End Get
            Set(ByVal value As String)
                m_address1 = value
                NotifyPropertyChanged("address1")
                ' Only AddressString is announced here. StreetAddress, AddressBlock and
                ' CityStateZip get no change notification, so bindings to them refresh only when
                ' something else triggers it.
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
                m_phone = value
                NotifyPropertyChanged("phone")
            End Set
        End Property

        Public Property businessType() As String
            Get
                Return m_businessType
            End Get
            Set(ByVal value As String)
                m_businessType = value
                NotifyPropertyChanged("businessType")
            End Set
        End Property

        Public Property taxID() As String
            Get
                Return m_taxID
            End Get
            Set(ByVal value As String)
                m_taxID = value
                NotifyPropertyChanged("taxID")
            End Set
        End Property

        Public Property industryCode() As String
            Get
                Return m_industryCode
            End Get
            Set(ByVal value As String)
                m_industryCode = value
                NotifyPropertyChanged("industryCode")
            End Set
        End Property

        ''' <summary>
        ''' Written into SQL as the text "True" or "False", and read back with CBool in LoadData.
        ''' </summary>
        Public Property selfInsured() As Boolean
            Get
                Return m_selfInsured
            End Get
            Set(ByVal value As Boolean)
                m_selfInsured = value
                NotifyPropertyChanged("selfInsured")
            End Set
        End Property

        Public Property siNum() As String
            Get
                Return m_siNum
            End Get
            Set(ByVal value As String)
                m_siNum = value
                NotifyPropertyChanged("siNum")
            End Set
        End Property

        ''' <summary>
        ''' Joins the non-empty parts on one line. Parts up to the state are separated by ", ", and
        ''' zip is separated by a single space. Empty parts are skipped along with their separator.
        ''' Example: address1 "A", address2 "", city "C", state "S", zip "Z" gives "A, C, S Z".
        ''' Example: only zip "Z" set gives "Z" with no leading space.
        ''' </summary>
        Public ReadOnly Property AddressString As String
            Get
                Dim sb As New StringBuilder
                If Not String.IsNullOrEmpty(Me.address1) Then
                    sb.Append(Me.address1)
                End If
                If Not String.IsNullOrEmpty(Me.address2) Then
                    ' The separator is added only when something is already in the builder. This
                    ' keeps the text from starting with ", " when earlier parts are empty.
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.address2)
                End If
                If Not String.IsNullOrEmpty(Me.city) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.city)
                End If
                If Not String.IsNullOrEmpty(Me.state) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.state)
                End If
                ' A space instead of a comma puts the zip next to the state in the usual mailing
                ' form.
                If Not String.IsNullOrEmpty(Me.zip) Then
                    If sb.Length > 0 Then
                        sb.Append(" ")
                    End If
                    sb.Append(Me.zip)
                End If
                Return sb.ToString
            End Get
        End Property

        ''' <summary>
        ''' Gives the street lines only. address1 is appended as-is, and ", " goes in only when both
        ''' lines are non-empty. Example: "A" and "B" give "A, B". Example: "" and "B" give "B".
        ''' </summary>
        Public ReadOnly Property StreetAddress As String
            Get
                Dim sb As New StringBuilder
                sb.Append(Me.address1)
                ' Checking sb.Length stands in for checking address1, because address1 is the only
                ' thing in the builder at this point.
                If sb.Length > 0 AndAlso Me.address2.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(Me.address2)
                Return sb.ToString
            End Get
        End Property

        ''' <summary>
        ''' Builds a multi-line block with vbVerticalTab (character 11) between lines, so each
        ''' street line and the city/state/zip line stand alone. Example: address1 "A", address2
        ''' "B", city "C", state "S", zip "Z" gives "A", VT, "B", VT, "C, S Z".
        ''' </summary>
        Public ReadOnly Property AddressBlock As String
            Get
                Dim sb As New StringBuilder
                If Not String.IsNullOrEmpty(Me.address1) Then
                    sb.Append(Me.address1)
                End If
                If Not String.IsNullOrEmpty(Me.address2) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.address2)
                End If
                If Not String.IsNullOrEmpty(Me.city) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.city)
                End If
                ' When a city is present, the state joins the city's line after ", ". Only without
                ' a city does the state start its own line, and then only if something came before
                ' it.
                If Not String.IsNullOrEmpty(Me.state) Then
                    If Not String.IsNullOrEmpty(Me.city) Then
                        sb.Append(", ")
                    ElseIf sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.state)
                End If
                ' The zip goes on the same line, after a space, when a city or a state is present.
                ' Otherwise it starts a new line. Example: address1 "A", zip "Z", nothing else
                ' gives "A", VT, "Z".
                If Not String.IsNullOrEmpty(Me.zip) Then
                    If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
                        sb.Append(" ")
                    ElseIf sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.zip)
                End If
                Return sb.ToString
            End Get
        End Property

        ''' <summary>
        ''' Gives the last address line alone, with the same separators as AddressString. Example:
        ''' city "", state "S", zip "Z" gives "S Z". Example: city "C", state "", zip "" gives "C".
        ''' </summary>
        Public ReadOnly Property CityStateZip As String
            Get
                Dim sb As New StringBuilder
                If Not String.IsNullOrEmpty(Me.city) Then
                    sb.Append(Me.city)
                End If
                If Not String.IsNullOrEmpty(Me.state) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.state)
                End If
                If Not String.IsNullOrEmpty(Me.zip) Then
                    If sb.Length > 0 Then
                        sb.Append(" ")
                    End If
                    sb.Append(Me.zip)
                End If
                Return sb.ToString
            End Get
        End Property

        ' Attorney

        Public Property aFullName() As String
            Get
                ' The attorney properties mirror the employer address properties. Unlike them,
                ' none of these setters announce a derived property, so the Attorney* strings
                ' below are never raised as changed.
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
        ''' Same one-line joining rules as AddressString, applied to the attorney fields. Example:
        ''' aAddress1 "A", aCity "C", aZip "Z" gives "A, C Z".
        ''' </summary>
        Public ReadOnly Property AttorneyAddressString As String
            Get
                Dim sb As New StringBuilder
                If Not String.IsNullOrEmpty(Me.aAddress1) Then
                    sb.Append(Me.aAddress1)
                End If
                If Not String.IsNullOrEmpty(Me.aAddress2) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.aAddress2)
                End If
                If Not String.IsNullOrEmpty(Me.aCity) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.aCity)
                End If
                If Not String.IsNullOrEmpty(Me.aState) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.aState)
                End If
                If Not String.IsNullOrEmpty(Me.aZip) Then
                    If sb.Length > 0 Then
                        sb.Append(" ")
                    End If
                    sb.Append(Me.aZip)
                End If
                Return sb.ToString
            End Get
        End Property

        ''' <summary>
        ''' Same rule as StreetAddress: aAddress1 as-is, then ", " only when both attorney street
        ''' lines are non-empty.
        ''' </summary>
        Public ReadOnly Property AttorneyStreetAddress As String
            Get
                Dim sb As New StringBuilder
                sb.Append(Me.aAddress1)
                If sb.Length > 0 AndAlso Me.aAddress2.Length > 0 Then
                    sb.Append(", ")
                End If
                sb.Append(Me.aAddress2)
                Return sb.ToString
            End Get
        End Property

        ''' <summary>
        ''' Builds the attorney's address block with the same vertical-tab line rules as
        ''' AddressBlock. It then adds up to three labeled lines for the BBO number, phone and
        ''' email. A label line is added only when its field is non-empty. Name, firm and fax are
        ''' not part of the block.
        ''' </summary>
        Public ReadOnly Property AttorneyAddressBlock As String
            Get
                Dim sb As New StringBuilder
                If Not String.IsNullOrEmpty(Me.aAddress1) Then
                    sb.Append(Me.aAddress1)
                End If
                If Not String.IsNullOrEmpty(Me.aAddress2) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.aAddress2)
                End If
                If Not String.IsNullOrEmpty(Me.aCity) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.aCity)
                End If
                If Not String.IsNullOrEmpty(Me.aState) Then
                    If Not String.IsNullOrEmpty(Me.aCity) Then
                        sb.Append(", ")
                    ElseIf sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.aState)
                End If
                If Not String.IsNullOrEmpty(Me.aZip) Then
                    ' The zip stays on the city/state line when either of those is set. It starts
                    ' its own line only if both are empty.
                    If Not String.IsNullOrEmpty(Me.aCity) Or Not String.IsNullOrEmpty(Me.aState) Then
                        sb.Append(" ")
                    ElseIf sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append(Me.aZip)
                End If
                ' Each labeled line gets a leading vertical tab only if the builder is already
                ' non-empty. Example: only aEmail "E" set gives "Email: E" with no leading tab.
                If Not String.IsNullOrEmpty(Me.aBBONum) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append("BBO # ")
                    sb.Append(Me.aBBONum)
                End If
                If Not String.IsNullOrEmpty(Me.aPhone) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append("Phone: ")
                    sb.Append(Me.aPhone)
                End If
                If Not String.IsNullOrEmpty(Me.aEmail) Then
                    If sb.Length > 0 Then
                        sb.Append(vbVerticalTab)
                    End If
                    sb.Append("Email: ")
                    sb.Append(Me.aEmail)
                End If
                Return sb.ToString
            End Get
        End Property

        ''' <summary>
        ''' Attorney counterpart of CityStateZip. Example: aCity "C", aState "S" gives "C, S".
        ''' </summary>
        Public ReadOnly Property AttorneyCityStateZip As String
            Get
                Dim sb As New StringBuilder
                If Not String.IsNullOrEmpty(Me.aCity) Then
                    sb.Append(Me.aCity)
                End If
                If Not String.IsNullOrEmpty(Me.aState) Then
                    If sb.Length > 0 Then
                        sb.Append(", ")
                    End If
                    sb.Append(Me.aState)
                End If
                If Not String.IsNullOrEmpty(Me.aZip) Then
                    If sb.Length > 0 Then
                        sb.Append(" ")
                    End If
                    sb.Append(Me.aZip)
                End If
                Return sb.ToString
            End Get
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' MemberwiseClone copies every field, including the compiler-generated PropertyChanged
        ''' delegate. Handlers subscribed to the original therefore also receive change events
        ''' raised by the copy.
        ''' </summary>
        Public Function ShallowCopy() As Employer
            Return CType(Me.MemberwiseClone, Employer)
        End Function

        ''' <summary>
        ''' Two Employers are equal when they have the same runtime type and the same hash code, and
        ''' every public instance property declared on Employer gives equal values. This includes
        ''' hasChanged and the read-only address strings. The hash check returns False early for
        ''' most differing pairs before reflection runs.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            ' Comparing GetType() rather than using TypeOf means an instance of a derived type
            ' never equals an Employer.
            If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
                Return False
            End If

            ' GetHashCode covers only id and the employer fields. Differences in case_id or the
            ' attorney fields pass this check and are caught by the property loop below.
            If Not Me.GetHashCode().Equals(obj.GetHashCode) Then
                Return False
            End If

            Dim srcType As Type = Me.GetType()
            Dim objType As Type = obj.GetType()
            ' DeclaredOnly restricts the list to properties defined on Employer itself. Inherited
            ' properties are not compared.
            Dim myProperties() As System.Reflection.PropertyInfo = srcType.GetProperties( _
                    Reflection.BindingFlags.DeclaredOnly Or _
                    Reflection.BindingFlags.Public Or _
                    Reflection.BindingFlags.Instance)
            Dim isEqual As Boolean = True
            For Each myProp As Reflection.PropertyInfo In myProperties
                ' Because the types already matched, looking the property up by name on obj always
                ' finds the same property.
                Dim objProp As Reflection.PropertyInfo = objType.GetProperty(myProp.Name)
                Dim firstValue As Object = myProp.GetValue(Me, Nothing)
                Dim secondValue As Object = objProp.GetValue(obj, Nothing)

                Dim theFirst As Boolean = False
                ' Two Nothing values count as equal, and one Nothing against a value counts as
                ' unequal. Otherwise the value's own Equals decides. For strings that is an
                ' ordinal, case-sensitive comparison.
                If firstValue IsNot Nothing And secondValue IsNot Nothing Then
                    theFirst = firstValue.Equals(secondValue)
                ElseIf firstValue Is Nothing And secondValue Is Nothing Then
                    theFirst = True
                Else
                    theFirst = False
                End If
                ' The loop does not stop at the first mismatch. It keeps reading every property,
                ' but once isEqual turns False it stays False.
                isEqual = isEqual AndAlso theFirst
            Next
            Return isEqual
        End Function

        ''' <summary>
        ''' XORs the hashes of id, the employer's name, address, phone, business fields, selfInsured
        ''' and siNum. Attorney fields and case_id are left out. Because XOR cancels equal values,
        ''' two fields holding the same string contribute nothing. Example: address1 and address2
        ''' both "X" give the same hash as both empty.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.id.GetHashCode Xor _
                Me.name.GetHashCode Xor _
                Me.address1.GetHashCode Xor _
                Me.address2.GetHashCode Xor _
                Me.city.GetHashCode Xor _
                Me.state.GetHashCode Xor _
                Me.stateFull.GetHashCode Xor _
                Me.zip.GetHashCode Xor _
                Me.phone.GetHashCode Xor _
                Me.businessType.GetHashCode Xor _
                Me.taxID.GetHashCode Xor _
                Me.industryCode.GetHashCode Xor _
                Me.selfInsured.GetHashCode Xor _
                Me.siNum.GetHashCode
        End Function

        ''' <summary>
        ''' Returns only the name, so list controls that show objects through ToString show the
        ''' employer's name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.name
        End Function

        ''' <summary>
        ''' Removes the row whose id matches this object. dbConnect must come first, because
        ''' NewCommand depends on it. The object's fields, including id, are left unchanged.
        ''' </summary>
        Public Sub Delete() Implements ICommonDB.Delete
            dbConnect()
            ' Start Database transaction
            Using trans As New Transactions.TransactionScope
                ' The id is appended as a number. On a never-saved object it is 0.
                Using comm As Common.DbCommand = NewCommand("DELETE FROM [EmployerInfo] WHERE id=" & Me.id)
                    Try
                        comm.ExecuteNonQuery()
                    Catch ex As Exception
                        ' The error is logged, then rethrown as a DataException carrying the full
                        ' SQL text and the original exception. The throw leaves the Using block
                        ' before trans.Complete, so the scope is disposed without completing.
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & comm.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                    End Try
                End Using

                ' Commit the transaction
                trans.Complete()
            End Using
            ' Reached only when the delete succeeded. An exception above exits before this call.
            dbDisconnect()
        End Sub

        ''' <summary>
        ''' Upserts this object. It looks up the id first, then runs either the update built by
        ''' MakeUpdateQuery or the insert built by MakeInsertQuery. After an insert it reads the new
        ''' key back into id. If the connection is not open after dbConnect, nothing is saved and no
        ''' error is raised.
        ''' </summary>
        Public Sub Save() Implements ICommonDB.Save
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                ' Start Database transaction
                Using trans As New Transactions.TransactionScope
                    ' Check to see if an entry with this ID is already in the database
                    Dim entryInDatabase As Boolean
                    ' A new object has id 0, so this lookup finds a row only if one is stored
                    ' under 0. In the usual case the insert branch runs.
                    Using comm As Common.DbCommand = NewCommand("SELECT id FROM [EmployerInfo] WHERE id=" & Me.id)
                        Try
                            Using findData As Common.DbDataReader = comm.ExecuteReader
                                ' Only the presence of a row matters, so HasRows is read without
                                ' calling Read.
                                entryInDatabase = findData.HasRows
                                findData.Close()
                            End Using
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                        End Try
                    End Using

                    ' The update keeps the existing id. The insert lets the database assign one,
                    ' which the query below then fetches.
                    If entryInDatabase Then
                        ' Entry already in database, so update that entry
                        Using comm As Common.DbCommand = NewCommand(MakeUpdateQuery)
                            Try
                                comm.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & comm.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                    Else
                        ' Entry not already in database, so add a new one
                        Using comm As Common.DbCommand = NewCommand(MakeInsertQuery)
                            Try
                                comm.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & comm.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                        ' Get the newly generated ID
                        Using idComm As Common.DbCommand = NewCommand(GetLastRowIDQueryText)
                            ' GetLastRowIDQueryText must run right after the insert, inside the
                            ' same transaction. Otherwise another insert could change which id is
                            ' returned.
                            Try
                                ' CLng converts the scalar to Long. A Nothing or DBNull result
                                ' would fail here and come back as the DataException below.
                                Me.id = CLng(idComm.ExecuteScalar)
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                            End Try
                        End Using
                    End If

                    ' Commit the transaction
                    trans.Complete()
                End Using
            End If
            dbDisconnect()
        End Sub

        ''' <summary>
        ''' Always inserts a fresh row, whatever the current id is, then moves id to the new key.
        ''' The object afterwards refers to the copy, and the earlier row stays in the table.
        ''' </summary>
        Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
            dbConnect()
            ' Same connection guard as Save: if the connection is not open, the call does nothing
            ' and raises no error.
            If ConnectionState = ConnectionState.Open Then
                ' Start Database transaction
                Using trans As New Transactions.TransactionScope
                    Using comm As Common.DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            comm.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & comm.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' Get the newly generated ID
                    Using idComm As Common.DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' Assigning through the id property raises PropertyChanged for "id"
                            ' and sets hasChanged.
                            Me.id = CLng(idComm.ExecuteScalar)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using

                    ' Commit the transaction
                    trans.Complete()
                End Using
            End If
            dbDisconnect()
        End Sub


        ''' <summary>
        ''' Raised by NotifyPropertyChanged with the property's name. For the employer address parts
        ''' it is raised a second time for "AddressString".
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Shared by every notifying setter. The event is raised before hasChanged is set, so a
        ''' handler that reads hasChanged during the event may still see its old value.
        ''' </summary>
        Private Sub NotifyPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            Me.hasChanged = True
        End Sub

        ''' <summary>
        ''' Builds an object of the requested type from this employer. It matches by exact Type
        ''' identity, so a subclass of a listed type falls through to InvalidCastException. The
        ''' employer name goes into each target's name fields. Address and phone are copied where
        ''' the target has them. Attorney, business and self-insured data are never carried over.
        ''' </summary>
        Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
            If theType Is GetType(Employer) Then
                ' Returns this same instance, not a copy, so changes to the result change this
                ' employer.
                Return Me
            ElseIf theType Is GetType(Criminal.MA.Person) Then
                ' The whole employer name goes into both firstName and nameFML, because an
                ' employer has no separate name parts. The phone is copied as the work phone.
                Dim returnValue As New Criminal.MA.Person
                returnValue.firstName = Me.name
                returnValue.nameFML = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.workPhone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(Divorce.Common.Child) Then
                ' Child gets the name and address but no phone.
                Dim returnValue As New Divorce.Common.Child
                returnValue.firstName = Me.name
                returnValue.fullName = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                Return returnValue
            ElseIf theType Is GetType(Divorce.Common.Party) Then
                Dim returnValue As New Divorce.Common.Party
                returnValue.firstName = Me.name
                returnValue.fullName = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(GenLit.MA.Person) Then
                Dim returnValue As New GenLit.MA.Person
                returnValue.firstName = Me.name
                returnValue.fml = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
                Dim returnValue As New PersonalInjury.MA.Person
                returnValue.firstName = Me.name
                returnValue.fml = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(Probate.Common.Person) Then
                Dim returnValue As New Probate.Common.Person
                returnValue.firstName = Me.name
                returnValue.fml = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(RealEstate.Common.Person) Then
                Dim returnValue As New RealEstate.Common.Person
                returnValue.firstName = Me.name
                returnValue.fml = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(Employee) Then
                Dim returnValue As New Employee
                returnValue.firstName = Me.name
                returnValue.nameFML = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(TLCommon.CommonParty) Then
                ' CommonParty is the only target that gets case_id, a fixed role of "Employer",
                ' and a SourceObject pointing back at this instance.
                Dim returnValue As New TLCommon.CommonParty
                returnValue.case_id = Me.case_id
                returnValue.role = "Employer"
                returnValue.firstName = Me.name
                returnValue.nameFML = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.work_phone = Me.phone
                ' The reference is kept, not copied. Code holding the CommonParty can reach and
                ' change this Employer.
                returnValue.SourceObject = Me
                Return returnValue
            ElseIf theType Is GetType(Insurer) Then
                ' WorkersComp.MA.Employer -> WorkersComp.MA.Insurer
                Dim returnValue As New Insurer
                returnValue.name = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(ThirdParty) Then
                ' WorkersComp.MA.Employer -> WorkersComp.MA.ThirdParty
                Dim returnValue As New ThirdParty
                returnValue.name = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(ThirdPartyInsurer) Then
                ' WorkersComp.MA.Employer -> WorkersComp.MA.ThirdPartyInsurer
                Dim returnValue As New ThirdPartyInsurer
                returnValue.name = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(VocationalRehabilitation) Then
                ' WorkersComp.MA.Employer -> WorkersComp.MA.VocationalRehabilitation
                Dim returnValue As New VocationalRehabilitation
                returnValue.name = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                returnValue.phone = Me.phone
                Return returnValue
            ElseIf theType Is GetType(ConsultationData) Then
                ' WorkersComp.MA.Employer -> WorkersComp.MA.ConsultationData
                Dim returnValue As New ConsultationData
                ' ConsultationData receives only the name.
                returnValue.name = Me.name
                Return returnValue
            ElseIf theType Is GetType(Corporate.MA.Party) Then
                ' Corporate party gets the name as fullName plus the address, with no firstName
                ' and no phone.
                Dim returnValue As New Corporate.MA.Party
                returnValue.fullName = Me.name
                returnValue.address1 = Me.address1
                returnValue.address2 = Me.address2
                returnValue.city = Me.city
                returnValue.state = Me.state
                returnValue.stateFull = Me.stateFull
                returnValue.zip = Me.zip
                Return returnValue

            Else
                ' Any type not listed above ends here. The message names both types, for example
                ' "Object of type Employer cannot be converted to X."
                Throw New InvalidCastException("Object of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
            End If
        End Function

        ''' <summary>
        ''' Builds the INSERT for all 26 data columns. The id column is left out, so the database
        ''' assigns it. The column list and the VALUES list are matched by position. A field added
        ''' to one must go in the same position in the other, and also into MakeUpdateQuery and
        ''' LoadData.
        ''' </summary>
        Private Function MakeInsertQuery() As String
            ' String values go through QuoteStringSQL. case_id is written as a bare number, and
            ' selfInsured as the bare text "True" or "False", so the database must accept those as
            ' literals.
            Return "INSERT INTO [EmployerInfo] (" & _
                "case_id, " & _
                "Name, " & _
                "Address1, " & _
                "Address2, " & _
                "City, " & _
                "State, " & _
                "StateFull, " & _
                "Zip, " & _
                "Phone, " & _
                "BusinessType, " & _
                "TaxID, " & _
                "IndustryCode, " & _
                "selfInsured, " & _
                "SINum, " & _
                "ERAFullName, " & _
                "ERABBONum, " & _
                "ERAFirm, " & _
                "ERAAddress1, " & _
                "ERAAddress2, " & _
                "ERACity, " & _
                "ERAState, " & _
                "ERAStateFull, " & _
                "ERAZip, " & _
                "ERAPhone, " & _
                "ERAFax, " & _
                "ERAemail" & _
                ") " & _
                    "VALUES (" & _
                        Me.case_id & ", " & _
                        QuoteStringSQL(Me.name) & ", " & _
                        QuoteStringSQL(Me.address1) & ", " & _
                        QuoteStringSQL(Me.address2) & ", " & _
                        QuoteStringSQL(Me.city) & ", " & _
                        QuoteStringSQL(Me.state) & ", " & _
                        QuoteStringSQL(Me.stateFull) & ", " & _
                        QuoteStringSQL(Me.zip) & ", " & _
                        QuoteStringSQL(Me.phone) & ", " & _
                        QuoteStringSQL(Me.businessType) & ", " & _
                        QuoteStringSQL(Me.taxID) & ", " & _
                        QuoteStringSQL(Me.industryCode) & ", " & _
                        Me.selfInsured.ToString & ", " & _
                        QuoteStringSQL(Me.siNum) & ", " & _
                        QuoteStringSQL(Me.aFullName) & ", " & _
                        QuoteStringSQL(Me.aBBONum) & ", " & _
                        QuoteStringSQL(Me.aFirm) & ", " & _
                        QuoteStringSQL(Me.aAddress1) & ", " & _
                        QuoteStringSQL(Me.aAddress2) & ", " & _
                        QuoteStringSQL(Me.aCity) & ", " & _
                        QuoteStringSQL(Me.aState) & ", " & _
                        QuoteStringSQL(Me.aStateFull) & ", " & _
                        QuoteStringSQL(Me.aZip) & ", " & _
                        QuoteStringSQL(Me.aPhone) & ", " & _
                        QuoteStringSQL(Me.aFax) & ", " & _
                        QuoteStringSQL(Me.aEmail) & _
                    ")"
        End Function

        ''' <summary>
        ''' Writes every column except id back to the row with this object's id. The column-to-field
        ''' mapping must match MakeInsertQuery and LoadData, or a value saved under one column would
        ''' be read back from another.
        ''' </summary>
        Private Function MakeUpdateQuery() As String
            ' The WHERE clause is appended last. If the row with this id was deleted in the
            ' meantime, the statement updates nothing.
            Return "UPDATE [EmployerInfo] SET " & _
                "case_id=" & Me.case_id & ", " & _
                "Name=" & QuoteStringSQL(Me.name) & ", " & _
                "Address1=" & QuoteStringSQL(Me.address1) & ", " & _
                "Address2=" & QuoteStringSQL(Me.address2) & ", " & _
                "City=" & QuoteStringSQL(Me.city) & ", " & _
                "State=" & QuoteStringSQL(Me.state) & ", " & _
                "StateFull=" & QuoteStringSQL(Me.stateFull) & ", " & _
                "Zip=" & QuoteStringSQL(Me.zip) & ", " & _
                "Phone=" & QuoteStringSQL(Me.phone) & ", " & _
                "BusinessType=" & QuoteStringSQL(Me.businessType) & ", " & _
                "TaxID=" & QuoteStringSQL(Me.taxID) & ", " & _
                "IndustryCode=" & QuoteStringSQL(Me.industryCode) & ", " & _
                "selfInsured=" & Me.selfInsured.ToString & ", " & _
                "SINum=" & QuoteStringSQL(Me.siNum) & ", " & _
                "ERAFullName=" & QuoteStringSQL(Me.aFullName) & ", " & _
                "ERABBONum=" & QuoteStringSQL(Me.aBBONum) & ", " & _
                "ERAFirm=" & QuoteStringSQL(Me.aFirm) & ", " & _
                "ERAAddress1=" & QuoteStringSQL(Me.aAddress1) & ", " & _
                "ERAAddress2=" & QuoteStringSQL(Me.aAddress2) & ", " & _
                "ERACity=" & QuoteStringSQL(Me.aCity) & ", " & _
                "ERAState=" & QuoteStringSQL(Me.aState) & ", " & _
                "ERAStateFull=" & QuoteStringSQL(Me.aStateFull) & ", " & _
                "ERAZip=" & QuoteStringSQL(Me.aZip) & ", " & _
                "ERAPhone=" & QuoteStringSQL(Me.aPhone) & ", " & _
                "ERAFax=" & QuoteStringSQL(Me.aFax) & ", " & _
                "ERAemail=" & QuoteStringSQL(Me.aEmail) & _
                " WHERE id=" & Me.id()
        End Function

        ''' <summary>
        ''' Turns the reader's current row into a new Employer. The caller must already have called
        ''' Read. Every column named here must exist in the result set, or the reader throws. Each
        ''' value is assigned through its property setter, so PropertyChanged fires and the returned
        ''' object has hasChanged True.
        ''' </summary>
        Private Shared Function LoadData(ByRef theData As Common.DbDataReader) As Employer
            ' The new object starts with its declared defaults, so a DBNull column simply keeps
            ' that default.
            Dim person As New Employer
            With person
                ' The IsDBNull guard comes first because CLng, CStr and CBool cannot convert
                ' DBNull.
                If Not IsDBNull(theData.Item("id")) Then .id = CLng(theData.Item("id"))
                ' case_id must also pass IsNumeric. A non-numeric value leaves case_id at 0
                ' instead of failing CInt.
                If Not IsDBNull(theData.Item("case_id")) AndAlso IsNumeric(theData.Item("case_id")) Then .case_id = CInt(theData.Item("case_id"))

                If Not IsDBNull(theData.Item("Name")) Then .name = CStr(theData.Item("Name"))
                If Not IsDBNull(theData.Item("Address1")) Then .address1 = CStr(theData.Item("Address1"))
                If Not IsDBNull(theData.Item("Address2")) Then .address2 = CStr(theData.Item("Address2"))
                If Not IsDBNull(theData.Item("City")) Then .city = CStr(theData.Item("City"))
                If Not IsDBNull(theData.Item("State")) Then .state = CStr(theData.Item("State"))
                If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CStr(theData.Item("StateFull"))
                If Not IsDBNull(theData.Item("Zip")) Then .zip = CStr(theData.Item("Zip"))
                If Not IsDBNull(theData.Item("Phone")) Then .phone = CStr(theData.Item("Phone"))
                If Not IsDBNull(theData.Item("BusinessType")) Then .businessType = CStr(theData.Item("BusinessType"))
                If Not IsDBNull(theData.Item("TaxID")) Then .taxID = CStr(theData.Item("TaxID"))
                If Not IsDBNull(theData.Item("IndustryCode")) Then .industryCode = CStr(theData.Item("IndustryCode"))
                ' CBool accepts the stored Boolean, or a number where 0 means False.
                If Not IsDBNull(theData.Item("selfInsured")) Then .selfInsured = CBool(theData.Item("selfInsured"))
                If Not IsDBNull(theData.Item("SINum")) Then .siNum = CStr(theData.Item("SINum"))
                If Not IsDBNull(theData.Item("ERAFullName")) Then .aFullName = CStr(theData.Item("ERAFullName"))
                If Not IsDBNull(theData.Item("ERABBONum")) Then .aBBONum = CStr(theData.Item("ERABBONum"))
                If Not IsDBNull(theData.Item("ERAFirm")) Then .aFirm = CStr(theData.Item("ERAFirm"))
                If Not IsDBNull(theData.Item("ERAAddress1")) Then .aAddress1 = CStr(theData.Item("ERAAddress1"))
                If Not IsDBNull(theData.Item("ERAAddress2")) Then .aAddress2 = CStr(theData.Item("ERAAddress2"))
                If Not IsDBNull(theData.Item("ERACity")) Then .aCity = CStr(theData.Item("ERACity"))
                If Not IsDBNull(theData.Item("ERAState")) Then .aState = CStr(theData.Item("ERAState"))
                If Not IsDBNull(theData.Item("ERAStateFull")) Then .aStateFull = CStr(theData.Item("ERAStateFull"))
                If Not IsDBNull(theData.Item("ERAZip")) Then .aZip = CStr(theData.Item("ERAZip"))
                If Not IsDBNull(theData.Item("ERAPhone")) Then .aPhone = CStr(theData.Item("ERAPhone"))
                If Not IsDBNull(theData.Item("ERAFax")) Then .aFax = CStr(theData.Item("ERAFax"))
                If Not IsDBNull(theData.Item("ERAemail")) Then .aEmail = CStr(theData.Item("ERAemail"))
            End With
            Return person
        End Function

        ''' <summary>
        ''' Loads one employer by id. The id arrives as a string and is spliced into the SQL. If the
        ''' id is not numeric, if no row matches, or if the connection is not open, the result is a
        ''' blank Employer with id 0 rather than Nothing. Callers should check id to tell whether
        ''' anything was found.
        ''' </summary>
        Public Shared Function GetPerson(ByVal theID As String) As Employer
            Dim returnPartyInfo As New Employer

            ' IsNumeric already returns False for an empty string, so the length test adds nothing
            ' for "" but is harmless. Either way, a blank object comes back before any database
            ' call.
            If Not IsNumeric(theID) OrElse theID.Length = 0 Then
                Return returnPartyInfo
            End If

            dbConnect()
            ' Same connection guard as Save. When the connection is not open, the blank Employer
            ' is returned.
            If ConnectionState = ConnectionState.Open Then
                Using comm As Common.DbCommand = NewCommand("SELECT * FROM [EmployerInfo] WHERE id=" & theID)
                    Try
                        Using data As Common.DbDataReader = comm.ExecuteReader
                            ' HasRows guards the single Read. If several rows shared the id, only
                            ' the first would be loaded.
                            If data.HasRows Then
                                data.Read()
                                returnPartyInfo = LoadData(data)
                            End If
                            data.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting Employer: " & ex.Message, ex)
                    End Try
                End Using
            End If
            dbDisconnect()

            Return returnPartyInfo
        End Function

        ''' <summary>
        ''' Returns every stored employer with a non-empty Name as an ArrayList of Employer, in the
        ''' order the reader returns the rows. The list is empty when nothing matches or the
        ''' connection is not open.
        ''' </summary>
        Public Shared Function GetAllPeople() As ArrayList
            Dim returnArray As New ArrayList
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                ' LEN(Name) > 0 drops rows with an empty name. Rows whose Name is NULL also drop
                ' out, because the comparison is not true for NULL.
                Using comm As Common.DbCommand = NewCommand("SELECT * FROM [EmployerInfo] WHERE LEN(Name) > 0")
                    Try
                        Using data As Common.DbDataReader = comm.ExecuteReader
                            ' Each row is turned into a new Employer by LoadData. The reader is
                            ' advanced only by Read here, because LoadData reads the current row
                            ' without moving.
                            If data.HasRows Then
                                Do While data.Read
                                    Dim m As Employer = LoadData(data)
                                    returnArray.Add(m)
                                Loop
                            End If
                            data.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting party: " & ex.Message, ex)
                    End Try
                End Using
            End If
            dbDisconnect()

            ' Callers get untyped entries and must cast each one back to Employer.
            Return returnArray
        End Function
#End Region
    End Class
End Namespace
