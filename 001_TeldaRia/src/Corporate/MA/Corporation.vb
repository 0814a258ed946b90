Imports System.Text
Imports System.Data.Common
Imports System.Transactions

Namespace Corporate.MA
    ''' <summary>
    ''' One row of the CorporateInfo table. Each data setter raises PropertyChanged and sets
    ''' hasChanged. The read-only properties below rebuild their address text from the fields on
    ''' every call. Each database operation opens through dbConnect and closes through dbDisconnect.
    ''' </summary>
    Public Class Corporation
        Implements ICommonDB, System.ComponentModel.INotifyPropertyChanged
        ''' <summary>
        ''' hasChanged is set by every data setter and by loading. This class never clears it, not
        ''' even after Save or SaveAsNew; a caller tracking edits has to reset it.
        ''' </summary>
        Private m_hasChanged As Boolean
        ''' <summary>
        ''' Reading or writing this property raises no PropertyChanged event. Only the data setters
        ''' raise one, through NotifyPropertyChanged, and that helper also writes this flag.
        ''' </summary>
        Public Property hasChanged() As Boolean
            Get
                Return m_hasChanged
            End Get
            Set(ByVal value As Boolean)
                ' Stores whatever it is given. Setting False here is the only way the flag is
                ' cleared, and the next data assignment turns it back on.
                m_hasChanged = value
            End Set
        End Property

#Region " Data Properties "
        ''' <summary>
        ''' Stays 0 on a new instance until LoadData reads a row or an insert reads back the new
        ''' row's id. Save, Delete and MakeUpdateQuery all put this value into their WHERE clauses
        ''' as plain digits.
        ''' </summary>
        Private m_id As Long
        ''' <summary>
        ''' String fields start as String.Empty rather than Nothing, so the address properties and
        ''' GetHashCode can call members on them. LoadData leaves them that way for DBNull columns.
        ''' </summary>
        Private m_corporateName As String = String.Empty
        ''' <summary>
        ''' jurisdiction is saved, loaded and compared by Equals, but no address property reads it.
        ''' </summary>
        Private m_jurisdiction As String = String.Empty
        Private m_address1 As String = String.Empty
        Private m_address2 As String = String.Empty
        Private m_city As String = String.Empty
        Private m_state As String = String.Empty
        ''' <summary>
        ''' stateFull is stored, saved and hashed, but AddressBlock, AddressString and CityStateZip
        ''' all print the short state field instead.
        ''' </summary>
        Private m_stateFull As String = String.Empty
        Private m_zip As String = String.Empty
        ''' <summary>
        ''' Of the derived texts, only AddressString shows county, and it adds the word County after
        ''' it.
        ''' </summary>
        Private m_county As String = String.Empty
        Private m_federalID As String = String.Empty
        Private m_description As String = String.Empty
        ''' <summary>
        ''' Written into the SQL unquoted as True or False, and read back with CBool in LoadData.
        ''' </summary>
        Private m_publiclyTraded As Boolean = False
        ''' <summary>
        ''' The four stock counts are held as text. Nothing in this class parses or checks them as
        ''' numbers, and they pass through QuoteStringSQL like every other string when saved.
        ''' </summary>
        Private m_commonStockAuthorized As String = String.Empty
        Private m_preferredStockAuthorized As String = String.Empty
        Private m_commonStockIssued As String = String.Empty
        Private m_preferredStockIssued As String = String.Empty
        ''' <summary>
        ''' The contact fields mirror the company address fields one for one, and each company
        ''' address property has a contact twin built the same way.
        ''' </summary>
        Private m_contactName As String = String.Empty
        Private m_contactAddress1 As String = String.Empty
        Private m_contactAddress2 As String = String.Empty
        Private m_contactCity As String = String.Empty
        Private m_contactState As String = String.Empty
        ''' <summary>
        ''' Like stateFull, contactStateFull is stored but never printed by the contact address
        ''' properties.
        ''' </summary>
        Private m_contactStateFull As String = String.Empty
        Private m_contactZip As String = String.Empty
        Private m_contactCounty As String = String.Empty
        Private m_contactPhone As String = String.Empty
        Private m_contactEmail As String = String.Empty
        ''' <summary>
        ''' After a successful insert, Save and SaveAsNew assign this property, so listeners get a
        ''' PropertyChanged for id carrying the new row's value.
        ''' </summary>
        Public Property id() As Long
            Get
                Return m_id
            End Get
            Set(ByVal value As Long)
                If m_id <> value Then
                    hasChanged = True
                End If
                m_id = value
                NotifyPropertyChanged("id")
            End Set
        End Property
        Public Property corporateName() As String
            Get
                Return m_corporateName
            End Get
            Set(ByVal value As String)
                ' VB string comparison treats Nothing and String.Empty as equal. Assigning Nothing
                ' over an empty field therefore does not pass this test, yet the field still takes
                ' Nothing.
                If m_corporateName <> value Then
                    hasChanged = True
                End If
                m_corporateName = value
                ' Each setter passes its own property name as a literal. Renaming a property means
                ' changing this string too, or bound listeners will watch the wrong name.
                NotifyPropertyChanged("corporateName")
            End Set
        End Property
        Public Property jurisdiction() As String
            Get
                Return m_jurisdiction
            End Get
            Set(ByVal value As String)
                If m_jurisdiction <> value Then
                    hasChanged = True
                End If
                m_jurisdiction = value
                NotifyPropertyChanged("jurisdiction")
            End Set
        End Property
        Public Property address1() As String
            Get
                Return m_address1
            End Get
            Set(ByVal value As String)
                ' address1 feeds StreetAddress, AddressBlock and AddressString. Those are rebuilt
                ' on every read, so nothing else has to be updated when it changes.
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
                ' city decides where state and zip land in AddressBlock: when city has text, both
                ' share its line.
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
                ' state is the short form that every address property prints. Nothing here keeps
                ' it in step with stateFull.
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
                ' zip is plain text, so leading zeros such as in 02101 are kept, and it passes
                ' through QuoteStringSQL when saved.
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
                ' An empty county is simply left out of AddressString, together with its County
                ' suffix.
                If m_county <> value Then
                    hasChanged = True
                End If
                m_county = value
                NotifyPropertyChanged("county")
            End Set
        End Property
        Public Property federalID() As String
            Get
                Return m_federalID
            End Get
            Set(ByVal value As String)
                If m_federalID <> value Then
                    hasChanged = True
                End If
                m_federalID = value
                NotifyPropertyChanged("federalID")
            End Set
        End Property
        Public Property description() As String
            Get
                Return m_description
            End Get
            Set(ByVal value As String)
                ' Free text with no length or format check, passed through QuoteStringSQL like the
                ' other strings when saved.
                If m_description <> value Then
                    hasChanged = True
                End If
                m_description = value
                NotifyPropertyChanged("description")
            End Set
        End Property
        Public Property publiclyTraded() As Boolean
            Get
                Return m_publiclyTraded
            End Get
            Set(ByVal value As Boolean)
                ' Like id, this field is a value type and cannot hold Nothing, so it needs no null
                ' handling in GetHashCode or Equals.
                If m_publiclyTraded <> value Then
                    hasChanged = True
                End If
                m_publiclyTraded = value
                NotifyPropertyChanged("publiclyTraded")
            End Set
        End Property
        Public Property commonStockAuthorized() As String
            Get
                Return m_commonStockAuthorized
            End Get
            Set(ByVal value As String)
                If m_commonStockAuthorized <> value Then
                    hasChanged = True
                End If
                m_commonStockAuthorized = value
                NotifyPropertyChanged("commonStockAuthorized")
            End Set
        End Property
        Public Property preferredStockAuthorized() As String
            Get
                Return m_preferredStockAuthorized
            End Get
            Set(ByVal value As String)
                If m_preferredStockAuthorized <> value Then
                    hasChanged = True
                End If
                m_preferredStockAuthorized = value
                NotifyPropertyChanged("preferredStockAuthorized")
            End Set
        End Property
        Public Property commonStockIssued() As String
            Get
                Return m_commonStockIssued
            End Get
            Set(ByVal value As String)
                If m_commonStockIssued <> value Then
                    hasChanged = True
                End If
                m_commonStockIssued = value
                NotifyPropertyChanged("commonStockIssued")
            End Set
        End Property
        Public Property preferredStockIssued() As String
            Get
                Return m_preferredStockIssued
            End Get
            Set(ByVal value As String)
                If m_preferredStockIssued <> value Then
                    hasChanged = True
                End If
                m_preferredStockIssued = value
                NotifyPropertyChanged("preferredStockIssued")
            End Set
        End Property
        Public Property contactName() As String
            Get
                Return m_contactName
            End Get
            Set(ByVal value As String)
                ' contactName appears in no derived address string. It is only stored, saved,
                ' hashed and compared.
                If m_contactName <> value Then
                    hasChanged = True
                End If
                m_contactName = value
                NotifyPropertyChanged("contactName")
            End Set
        End Property
        Public Property contactAddress1() As String
            Get
                Return m_contactAddress1
            End Get
            Set(ByVal value As String)
                If m_contactAddress1 <> value Then
                    hasChanged = True
                End If
                m_contactAddress1 = value
                NotifyPropertyChanged("contactAddress1")
            End Set
        End Property
        Public Property contactAddress2() As String
            Get
                Return m_contactAddress2
            End Get
            Set(ByVal value As String)
                If m_contactAddress2 <> value Then
                    hasChanged = True
                End If
                m_contactAddress2 = value
                NotifyPropertyChanged("contactAddress2")
            End Set
        End Property
        Public Property contactCity() As String
            Get
                Return m_contactCity
            End Get
            Set(ByVal value As String)
                If m_contactCity <> value Then
                    hasChanged = True
                End If
                m_contactCity = value
                NotifyPropertyChanged("contactCity")
            End Set
        End Property
        Public Property contactState() As String
            Get
                Return m_contactState
            End Get
            Set(ByVal value As String)
                If m_contactState <> value Then
                    hasChanged = True
                End If
                m_contactState = value
                NotifyPropertyChanged("contactState")
            End Set
        End Property
        Public Property contactStateFull() As String
            Get
                Return m_contactStateFull
            End Get
            Set(ByVal value As String)
                If m_contactStateFull <> value Then
                    hasChanged = True
                End If
                m_contactStateFull = value
                NotifyPropertyChanged("contactStateFull")
            End Set
        End Property
        Public Property contactZip() As String
            Get
                Return m_contactZip
            End Get
            Set(ByVal value As String)
                If m_contactZip <> value Then
                    hasChanged = True
                End If
                m_contactZip = value
                NotifyPropertyChanged("contactZip")
            End Set
        End Property
        Public Property contactCounty() As String
            Get
                Return m_contactCounty
            End Get
            Set(ByVal value As String)
                If m_contactCounty <> value Then
                    hasChanged = True
                End If
                m_contactCounty = value
                NotifyPropertyChanged("contactCounty")
            End Set
        End Property
        Public Property contactPhone() As String
            Get
                Return m_contactPhone
            End Get
            Set(ByVal value As String)
                ' contactPhone is plain text with no format check.
                If m_contactPhone <> value Then
                    hasChanged = True
                End If
                m_contactPhone = value
                NotifyPropertyChanged("contactPhone")
            End Set
        End Property
        Public Property contactEmail() As String
            Get
                Return m_contactEmail
            End Get
            Set(ByVal value As String)
                ' No format check is made on the email text.
                If m_contactEmail <> value Then
                    hasChanged = True
                End If
                m_contactEmail = value
                NotifyPropertyChanged("contactEmail")
            End Set
        End Property
#End Region

#Region " Extra properties "
        ''' <summary>
        ''' Only the two street lines are joined here; city, state and zip are left to CityStateZip.
        ''' </summary>
        Public ReadOnly Property StreetAddress() As String
            Get
                Dim s = New StringBuilder
                ' After this append, s.Length is nonzero exactly when address1 had text, which is
                ' what the test below relies on.
                s.Append(address1)
                ' The separator goes in only when both parts are present. Example: "12 Main St"
                ' and "Suite 4" give "12 Main St, Suite 4". With address1 empty the result is just
                ' "Suite 4".
                If s.Length > 0 AndAlso address2.Length > 0 Then
                    s.Append(", ")
                End If
                ' Appended even when empty; an empty address2 adds nothing to the result.
                s.Append(address2)
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Same joining rule as StreetAddress, using the contact fields.
        ''' </summary>
        Public ReadOnly Property ContactStreetAddress() As String
            Get
                Dim s = New StringBuilder
                s.Append(contactAddress1)
                ' Example: contactAddress1 "9 Elm Rd" with an empty contactAddress2 gives "9 Elm
                ' Rd" with no trailing comma.
                If s.Length > 0 AndAlso contactAddress2.Length > 0 Then
                    s.Append(", ")
                End If
                s.Append(contactAddress2)
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Lines are joined with Chr(11), the vertical-tab character, not a CR/LF pair. Example:
        ''' "12 Main St", "Suite 4", "Boston", "MA", "02101" give "12 Main St" &amp; Chr(11) &amp;
        ''' "Suite 4" &amp; Chr(11) &amp; "Boston, MA 02101".
        ''' </summary>
        Public ReadOnly Property AddressBlock() As String
            Get
                ' Each part is added only when it has text, and a separator goes in only after
                ' something already written. The result therefore never starts with Chr(11), a
                ' comma or a space, and never ends with one.
                Dim s = New StringBuilder
                If Not String.IsNullOrEmpty(address1) Then
                    s.Append(address1)
                End If
                If Not String.IsNullOrEmpty(address2) Then
                    ' address2 starts its own line. If address1 was empty, address2 becomes the
                    ' first line, with no leading Chr(11).
                    If s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(address2)
                End If
                If Not String.IsNullOrEmpty(city) Then
                    ' city always opens a new line after any street text.
                    If s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(city)
                End If
                If Not String.IsNullOrEmpty(state) Then
                    ' state stays on the city's line after ", ". With no city, it starts a new
                    ' line if street text came before it, or else begins the block. Example:
                    ' address1 "12 Main St", empty city and state "MA" give "12 Main St" & Chr(11)
                    ' & "MA".
                    If Not String.IsNullOrEmpty(city) Then
                        s.Append(", ")
                    ElseIf s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(state)
                End If
                If Not String.IsNullOrEmpty(zip) Then
                    ' zip follows city or state on the same line after a space; it goes on its own
                    ' line only when both are empty. Example: an empty city, state "MA" and zip
                    ' "02101" end the block with "MA 02101".
                    If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
                        s.Append(" ")
                    ElseIf s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(zip)
                End If
                ' A record whose address fields are all empty returns String.Empty.
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Same layout as AddressBlock, using the contact fields.
        ''' </summary>
        Public ReadOnly Property ContactAddressBlock() As String
            Get
                ' Example: only contactCity "Salem" and contactZip "01970" give "Salem 01970" with
                ' no comma, since the comma goes only before a state.
                Dim s = New StringBuilder
                If Not String.IsNullOrEmpty(contactAddress1) Then
                    s.Append(contactAddress1)
                End If
                If Not String.IsNullOrEmpty(contactAddress2) Then
                    If s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(contactAddress2)
                End If
                If Not String.IsNullOrEmpty(contactCity) Then
                    If s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(contactCity)
                End If
                If Not String.IsNullOrEmpty(contactState) Then
                    If Not String.IsNullOrEmpty(contactCity) Then
                        s.Append(", ")
                    ElseIf s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(contactState)
                End If
                If Not String.IsNullOrEmpty(contactZip) Then
                    If Not String.IsNullOrEmpty(contactCity) Or Not String.IsNullOrEmpty(contactState) Then
                        s.Append(" ")
                    ElseIf s.Length > 0 Then
                        s.Append(Chr(11))
                    End If
                    s.Append(contactZip)
                End If
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Single-line form that includes the county. Example: "12 Main St", "Boston", county
        ''' "Suffolk", "MA", "02101" give "12 Main St, Boston, Suffolk County, MA 02101"; an empty
        ''' address2 adds nothing.
        ''' </summary>
        Public ReadOnly Property AddressString() As String
            Get
                ' Unlike AddressBlock, every part here, the street lines included, sits on one
                ' line separated by ", ". The only exception is zip, which follows after a space.
                Dim s = New StringBuilder
                If Not String.IsNullOrEmpty(address1) Then
                    s.Append(address1)
                End If
                If Not String.IsNullOrEmpty(address2) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(address2)
                End If
                If Not String.IsNullOrEmpty(city) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(city)
                End If
                ' county is the only part given a fixed suffix: "Suffolk" becomes "Suffolk
                ' County".
                If Not String.IsNullOrEmpty(county) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(county)
                    s.Append(" County")
                End If
                ' state is separated from the county or city before it by ", ". Example: only
                ' state "MA" and zip "02101" give "MA 02101".
                If Not String.IsNullOrEmpty(state) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(state)
                End If
                ' The separator before zip is a space even when the part before it is the county.
                ' Example: with state empty the text ends "Suffolk County 02101".
                If Not String.IsNullOrEmpty(zip) Then
                    If s.Length > 0 Then
                        s.Append(" ")
                    End If
                    s.Append(zip)
                End If
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Same layout as AddressString, using the contact fields.
        ''' </summary>
        Public ReadOnly Property ContactAddressString() As String
            Get
                ' Example: contactAddress1 "9 Elm Rd", contactCounty "Essex" and contactState "MA"
                ' give "9 Elm Rd, Essex County, MA".
                Dim s = New StringBuilder
                If Not String.IsNullOrEmpty(contactAddress1) Then
                    s.Append(contactAddress1)
                End If
                If Not String.IsNullOrEmpty(contactAddress2) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(contactAddress2)
                End If
                If Not String.IsNullOrEmpty(contactCity) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(contactCity)
                End If
                If Not String.IsNullOrEmpty(contactCounty) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(contactCounty)
                    s.Append(" County")
                End If
                If Not String.IsNullOrEmpty(contactState) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(contactState)
                End If
                If Not String.IsNullOrEmpty(contactZip) Then
                    If s.Length > 0 Then
                        s.Append(" ")
                    End If
                    s.Append(contactZip)
                End If
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Example: "Boston", "MA", "02101" give "Boston, MA 02101". With only state and zip the
        ''' result is "MA 02101".
        ''' </summary>
        Public ReadOnly Property CityStateZip() As String
            Get
                ' Only city, state and zip take part; the street lines and the county are left
                ' out.
                Dim s = New StringBuilder
                If Not String.IsNullOrEmpty(city) Then
                    s.Append(city)
                End If
                If Not String.IsNullOrEmpty(state) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(state)
                End If
                ' zip after a lone city gets a space, not a comma: "Boston" and "02101" give
                ' "Boston 02101".
                If Not String.IsNullOrEmpty(zip) Then
                    If s.Length > 0 Then
                        s.Append(" ")
                    End If
                    s.Append(zip)
                End If
                Return s.ToString
            End Get
        End Property
        ''' <summary>
        ''' Same layout as CityStateZip, using the contact fields.
        ''' </summary>
        Public ReadOnly Property ContactCityStateZip() As String
            Get
                ' Example: contactState "MA" alone gives "MA", and three empty fields give
                ' String.Empty.
                Dim s = New StringBuilder
                If Not String.IsNullOrEmpty(contactCity) Then
                    s.Append(contactCity)
                End If
                If Not String.IsNullOrEmpty(contactState) Then
                    If s.Length > 0 Then
                        s.Append(", ")
                    End If
                    s.Append(contactState)
                End If
                If Not String.IsNullOrEmpty(contactZip) Then
                    If s.Length > 0 Then
                        s.Append(" ")
                    End If
                    s.Append(contactZip)
                End If
                Return s.ToString
            End Get
        End Property
#End Region

        ''' <summary>
        ''' The copy holds its own fields, so later assignments through the copy's setters never
        ''' change the original's values.
        ''' </summary>
        Public Function ShallowCopy() As Corporation
            ' MemberwiseClone copies every field, including hasChanged and the PropertyChanged
            ' delegate. Handlers attached to the original therefore also receive the copy's change
            ' events. Strings are shared references.
            Return DirectCast(MemberwiseClone(), Corporation)
        End Function

        ''' <summary>
        ''' Two records are equal only when every public property declared on the exact type
        ''' matches, after a hash check that can end the test early.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            ' The type comparison is exact, so an instance of a subclass never equals a
            ' Corporation, even with the same data.
            If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then
                ' A Nothing argument returns False here, before GetType is called on it.
                Return False
            Else
                ' Unequal hash codes end the comparison early. Equal ones still go through the
                ' full property-by-property check below.
                If Not Me.GetHashCode.Equals(obj.GetHashCode) Then
                    Return False
                End If
                ' Both Type objects are the same at this point, since the test above rejected any
                ' other type.
                Dim CurrentType As Type = Me.GetType
                Dim OtherType As Type = obj.GetType

                Dim props() As System.Reflection.PropertyInfo
                ' DeclaredOnly public instance properties include hasChanged and the read-only
                ' address properties. Two records with identical data but different hasChanged
                ' values compare unequal. The derived strings add nothing beyond the fields they
                ' are built from.
                props = CurrentType.GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.DeclaredOnly)
                Dim absEqual As Boolean = False
                For Each prop As System.Reflection.PropertyInfo In props
                    ' Looked up by name on the other object's type. With the types already equal,
                    ' this finds the same property that is being compared.
                    Dim otherProp As System.Reflection.PropertyInfo = OtherType.GetProperty(prop.Name)
                    ' Reflection calls the getters, so the derived address strings are rebuilt for
                    ' both objects on every comparison that gets this far.
                    Dim thisValue As Object = prop.GetValue(Me, Nothing)
                    Dim otherValue As Object = otherProp.GetValue(obj, Nothing)

                    ' Values arrive boxed: Long and Boolean compare by value, and strings by
                    ' String.Equals, which is ordinal and case-sensitive.
                    If thisValue IsNot Nothing And otherValue IsNot Nothing Then
                        absEqual = thisValue.Equals(otherValue)
                    ElseIf thisValue Is Nothing And otherValue Is Nothing Then
                        absEqual = True
                    Else
                        absEqual = False
                    End If
                    If Not absEqual Then
                        ' Stops at the first differing property, with absEqual False.
                        Exit For
                    End If
                Next
                ' The class declares many public properties, so the loop runs at least once and
                ' this holds the result of the last comparison made.
                Return absEqual
            End If
        End Function
        ''' <summary>
        ''' The terms are combined with Xor, so their order does not change the result. Equal
        ''' records give equal hashes, because every field hashed here is also compared by Equals.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            ' jurisdiction and federalID are not part of this hash. Records differing only there
            ' share a hash, and only the reflection loop in Equals tells them apart. Every hashed
            ' string must be non-null. They start as String.Empty and LoadData skips DBNull, but
            ' assigning Nothing to one makes this method, and so Equals, throw
            ' NullReferenceException.
            Return m_id.GetHashCode Xor _
                corporateName.GetHashCode Xor _
                address1.GetHashCode Xor _
                address2.GetHashCode Xor _
                city.GetHashCode Xor _
                state.GetHashCode Xor _
                stateFull.GetHashCode Xor _
                county.GetHashCode Xor _
                zip.GetHashCode Xor _
                description.GetHashCode Xor _
                publiclyTraded.GetHashCode Xor _
                commonStockAuthorized.GetHashCode Xor _
                commonStockIssued.GetHashCode Xor _
                preferredStockAuthorized.GetHashCode Xor _
                preferredStockIssued.GetHashCode Xor _
                contactName.GetHashCode Xor _
                contactAddress1.GetHashCode Xor _
                contactAddress2.GetHashCode Xor _
                contactCity.GetHashCode Xor _
                contactState.GetHashCode Xor _
                contactStateFull.GetHashCode Xor _
                contactZip.GetHashCode Xor _
                contactCounty.GetHashCode Xor _
                contactPhone.GetHashCode Xor _
                contactPhone.GetHashCode Xor _
                contactEmail.GetHashCode
        End Function

        ''' <summary>
        ''' The other fields play no part, so two records with the same name print the same.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Returns corporateName alone, so an unnamed record shows as an empty string.
            Return corporateName
        End Function

        ''' <summary>
        ''' Removes the row whose id matches this record; id goes into the SQL as digits, so id 7
        ''' gives "DELETE FROM [CorporateInfo] WHERE id=7".
        ''' </summary>
        Public Sub Delete() Implements ICommonDB.Delete
            ' The connection is opened before the scope is created. dbDisconnect below runs after
            ' the scope has ended.
            dbConnect()

            Using transaction As New TransactionScope
                ' Deleting an id with no matching row affects nothing and raises no error. The
                ' object keeps its data and id after its row is gone.
                Using dbCommand As DbCommand = NewCommand("DELETE FROM [CorporateInfo] WHERE id=" & id)
                    Try
                        dbCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        ' Logged before being wrapped, so the original exception is recorded even
                        ' if a caller catches the DataException.
                        My.Application.Log.WriteException(ex)
                        ' The message carries the full command text; the original exception
                        ' travels as InnerException.
                        Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & dbCommand.CommandText & vbCrLf _
                                                & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                ' Reached only after ExecuteNonQuery returned. A failure leaves by the Throw above
                ' without completing the scope.
                transaction.Complete()
            End Using
            dbDisconnect()
        End Sub

        ''' <summary>
        ''' Looks the id up first to choose between update and insert, so the same call both creates
        ''' new records and rewrites existing ones.
        ''' </summary>
        Public Sub Save() Implements ICommonDB.Save
            dbConnect()

            ' If dbConnect leaves the connection closed, Save writes nothing and raises no error;
            ' only dbDisconnect runs.
            If ConnectionState = ConnectionState.Open Then
                ' The existence check and the write that follows it share this one scope.
                Using transaction As New TransactionScope()

                    'check for existence
                    Dim exists As Boolean
                    ' A record never saved still carries id 0. It is updated only if a row with
                    ' its id exists; otherwise a new row is inserted and id is replaced with the
                    ' new row's id.
                    Using dbCommand As DbCommand = NewCommand("SELECT id FROM [CorporateInfo] WHERE id=" & id)
                        ' A failed lookup is wrapped without the command text, unlike the write
                        ' errors below.
                        Try
                            ' Only HasRows is consulted; no column value is read.
                            Using dbReader As DbDataReader = dbCommand.ExecuteReader
                                exists = dbReader.HasRows
                                dbReader.Close()
                            End Using
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                        End Try
                    End Using

                    'item already exists, so do an update
                    If exists Then
                        ' MakeUpdateQuery runs at this point, so the SQL reflects the field values
                        ' held when Save was called.
                        Using dbCommand As DbCommand = NewCommand(MakeUpdateQuery)
                            Try
                                dbCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & dbCommand.CommandText & vbCrLf _
                                                        & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                    Else
                        'item might not exist or we don't know. do an insert
                        Using dbCommand As DbCommand = NewCommand(MakeInsertQuery)
                            Try
                                dbCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & dbCommand.CommandText & vbCrLf _
                                                    & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                        'get new id
                        Using dbCommand As DbCommand = NewCommand(GetLastRowIDQueryText)
                            ' The new id is read only after the insert succeeded. If the insert
                            ' throws, id keeps its old value.
                            Try
                                ' ExecuteScalar returns Object; the assignment converts it to
                                ' Long. It goes through the id setter, so PropertyChanged fires
                                ' for id.
                                id = dbCommand.ExecuteScalar()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                            End Try
                        End Using
                    End If
                    ' Complete is reached only when every command above succeeded. A thrown
                    ' DataException leaves the scope without it.
                    transaction.Complete()
                End Using
            End If
            ' On both the open and the closed path, this runs after the scope has ended.
            dbDisconnect()
        End Sub

        ''' <summary>
        ''' Always inserts, whatever id holds. Afterwards id names the new row, and the row the
        ''' record was loaded from is left as it was, so this duplicates a record.
        ''' </summary>
        Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
            ' Shares Save's connection and transaction handling but skips the existence check.
            dbConnect()

            If ConnectionState = ConnectionState.Open Then
                Using transaction As New TransactionScope
                    ' The INSERT built here leaves out the id column, so whatever id the record
                    ' held plays no part in the new row.
                    Using dbCommand As DbCommand = NewCommand(MakeInsertQuery)
                        Try
                            dbCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & dbCommand.CommandText & vbCrLf _
                                                & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    'get new id
                    Using dbCommand As DbCommand = NewCommand(GetLastRowIDQueryText)
                        Try
                            ' If the query yields DBNull or text that is not a number, the
                            ' conversion to Long throws and the Catch turns it into a
                            ' DataException. id then keeps its previous value.
                            id = dbCommand.ExecuteScalar()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                    transaction.Complete()
                End Using
            End If
            dbDisconnect()
        End Sub


#Region " INotifyPropertyChanged implementation "
        ''' <summary>
        ''' Raised with the name of the data property that was set. The read-only address properties
        ''' never raise it, even when the fields they are built from change.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            ' The event fires before hasChanged is set, so a handler that reads hasChanged during
            ' the first edit of a fresh record still sees False.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            ' Every data setter ends here, so any assignment leaves hasChanged True, even one that
            ' stores the value already held.
            hasChanged = True
        End Sub
#End Region

#Region " Private helper functions "
        ''' <summary>
        ''' The statement has 26 columns and 26 values. A new field must go into both lists at the
        ''' same position, and into MakeUpdateQuery and LoadData as well.
        ''' </summary>
        Private Function MakeInsertQuery() As String
            ' The id column is left out so the database assigns it; Save and SaveAsNew read it
            ' back afterwards. Values must stay in the column list's order, which puts County
            ' before Zip and ContactCounty before ContactZip, unlike the property order.
            ' publiclyTraded goes in unquoted as its ToString text, True or False.
            Return "INSERT INTO [CorporateInfo] " & _
                "(CorporateName, Jurisdiction, Address1, Address2, City, State, StateFull, County, Zip, FederalID, Description, PubliclyTraded, CommonStockAuthorized, PreferredStockAuthorized, CommonStockissued, PreferredStockIssued, ContactName, ContactAddress1, ContactAddress2, ContactCity, ContactState, ContactStateFull, ContactCounty, ContactZip, ContactPhone, ContactEmail) " & _
                "VALUES (" & _
                QuoteStringSQL(corporateName) & ", " & _
                QuoteStringSQL(jurisdiction) & ", " & _
                QuoteStringSQL(address1) & ", " & _
                QuoteStringSQL(address2) & ", " & _
                QuoteStringSQL(city) & ", " & _
                QuoteStringSQL(state) & ", " & _
                QuoteStringSQL(stateFull) & ", " & _
                QuoteStringSQL(county) & ", " & _
                QuoteStringSQL(zip) & ", " & _
                QuoteStringSQL(federalID) & ", " & _
                QuoteStringSQL(description) & ", " & _
                publiclyTraded.ToString & ", " & _
                QuoteStringSQL(commonStockAuthorized) & ", " & _
                QuoteStringSQL(preferredStockAuthorized) & ", " & _
                QuoteStringSQL(commonStockIssued) & ", " & _
                QuoteStringSQL(preferredStockIssued) & ", " & _
                QuoteStringSQL(contactName) & ", " & _
                QuoteStringSQL(contactAddress1) & ", " & _
                QuoteStringSQL(contactAddress2) & ", " & _
                QuoteStringSQL(contactCity) & ", " & _
                QuoteStringSQL(contactState) & ", " & _
                QuoteStringSQL(contactStateFull) & ", " & _
                QuoteStringSQL(contactCounty) & ", " & _
                QuoteStringSQL(contactZip) & ", " & _
                QuoteStringSQL(contactPhone) & ", " & _
                QuoteStringSQL(contactEmail) & ")"
        End Function

        ''' <summary>
        ''' Example: id 42 ends the statement with "WHERE id=42". The column names here must match
        ''' those read in LoadData and written in MakeInsertQuery.
        ''' </summary>
        Private Function MakeUpdateQuery() As String
            ' Every column is written, whichever ones changed. id appears only in the WHERE
            ' clause, so a record whose id has no row updates nothing, without error.
            Return "UPDATE [CorporateInfo] SET " & _
                            "CorporateName=" & QuoteStringSQL(corporateName) & ", " & _
                            "Jurisdiction=" & QuoteStringSQL(jurisdiction) & ", " & _
                            "Address1=" & QuoteStringSQL(address1) & ", " & _
                            "Address2=" & QuoteStringSQL(address2) & ", " & _
                            "City=" & QuoteStringSQL(city) & ", " & _
                            "State=" & QuoteStringSQL(state) & ", " & _
                            "StateFull=" & QuoteStringSQL(stateFull) & ", " & _
                            "County=" & QuoteStringSQL(county) & ", " & _
                            "Zip=" & QuoteStringSQL(zip) & ", " & _
                            "FederalID=" & QuoteStringSQL(federalID) & ", " & _
                            "Description=" & QuoteStringSQL(description) & ", " & _
                            "PubliclyTraded=" & publiclyTraded.ToString & ", " & _
                            "CommonStockAuthorized=" & QuoteStringSQL(commonStockAuthorized) & ", " & _
                            "PreferredStockAuthorized=" & QuoteStringSQL(preferredStockAuthorized) & ", " & _
                            "CommonStockIssued=" & QuoteStringSQL(commonStockIssued) & ", " & _
                            "PreferredStockIssued=" & QuoteStringSQL(preferredStockIssued) & ", " & _
                            "ContactName=" & QuoteStringSQL(contactName) & ", " & _
                            "ContactAddress1=" & QuoteStringSQL(contactAddress1) & ", " & _
                            "ContactAddress2=" & QuoteStringSQL(contactAddress2) & ", " & _
                            "ContactCity=" & QuoteStringSQL(contactCity) & ", " & _
                            "ContactState=" & QuoteStringSQL(contactState) & ", " & _
                            "ContactStateFull=" & QuoteStringSQL(contactStateFull) & ", " & _
                            "ContactCounty=" & QuoteStringSQL(contactCounty) & ", " & _
                            "ContactZip=" & QuoteStringSQL(contactZip) & ", " & _
                            "ContactPhone=" & QuoteStringSQL(contactPhone) & ", " & _
                            "ContactEmail=" & QuoteStringSQL(contactEmail) & " " & _
                            "WHERE id=" & id
        End Function

        ''' <summary>
        ''' Reads the reader's current row, so the caller must already have called Read. Columns
        ''' holding DBNull keep the defaults: String.Empty, False and id 0. Every named column must
        ''' be in the result, since Item throws for an unknown name.
        ''' </summary>
        Private Shared Function LoadData(ByRef theData As DbDataReader) As Corporation
            ' Builds a fresh instance and fills it through the public setters. That is why the
            ' function can be Shared, and why each loaded field raises PropertyChanged on an
            ' object that has no listeners yet.
            Dim newItem As New Corporation

            With newItem
                ' CLng converts whatever numeric type the provider returns for id, such as Integer
                ' or Long.
                If Not IsDBNull(theData.Item("id")) Then
                    .id = CLng(theData.Item("id"))
                End If
                If Not IsDBNull(theData.Item("CorporateName")) Then
                    ' Item returns Object; this and the string assignments below rely on implicit
                    ' conversion to String.
                    .corporateName = theData.Item("CorporateName")
                End If
                If Not IsDBNull(theData.Item("Jurisdiction")) Then
                    .jurisdiction = theData.Item("Jurisdiction")
                End If
                If Not IsDBNull(theData.Item("Address1")) Then
                    .address1 = theData.Item("Address1")
                End If
                If Not IsDBNull(theData.Item("Address2")) Then
                    .address2 = theData.Item("Address2")
                End If
                If Not IsDBNull(theData.Item("City")) Then
                    .city = theData.Item("City")
                End If
                If Not IsDBNull(theData.Item("State")) Then
                    .state = theData.Item("State")
                End If
                If Not IsDBNull(theData.Item("StateFull")) Then
                    .stateFull = theData.Item("StateFull")
                End If
                If Not IsDBNull(theData.Item("County")) Then
                    .county = theData.Item("County")
                End If
                If Not IsDBNull(theData.Item("Zip")) Then
                    .zip = theData.Item("Zip")
                End If
                If Not IsDBNull(theData.Item("FederalID")) Then
                    .federalID = theData.Item("FederalID")
                End If
                If Not IsDBNull(theData.Item("Description")) Then
                    .description = theData.Item("Description")
                End If
                ' CBool accepts a Boolean column or a numeric one; for a number, any nonzero value
                ' gives True.
                If Not IsDBNull(theData.Item("PubliclyTraded")) Then
                    .publiclyTraded = CBool(theData.Item("PubliclyTraded"))
                End If
                If Not IsDBNull(theData.Item("CommonStockAuthorized")) Then
                    .commonStockAuthorized = theData.Item("CommonStockAuthorized")
                End If
                If Not IsDBNull(theData.Item("PreferredStockAuthorized")) Then
                    .preferredStockAuthorized = theData.Item("PreferredStockAuthorized")
                End If
                If Not IsDBNull(theData.Item("CommonStockIssued")) Then
                    .commonStockIssued = theData.Item("CommonStockIssued")
                End If
                If Not IsDBNull(theData.Item("PreferredStockIssued")) Then
                    .preferredStockIssued = theData.Item("PreferredStockIssued")
                End If
                If Not IsDBNull(theData.Item("ContactName")) Then
                    .contactName = theData.Item("ContactName")
                End If
                If Not IsDBNull(theData.Item("ContactAddress1")) Then
                    .contactAddress1 = theData.Item("ContactAddress1")
                End If
                If Not IsDBNull(theData.Item("ContactAddress2")) Then
                    .contactAddress2 = theData.Item("ContactAddress2")
                End If
                If Not IsDBNull(theData.Item("ContactCity")) Then
                    .contactCity = theData.Item("ContactCity")
                End If
                If Not IsDBNull(theData.Item("ContactState")) Then
                    .contactState = theData.Item("ContactState")
                End If
                If Not IsDBNull(theData.Item("ContactStateFull")) Then
                    .contactStateFull = theData.Item("ContactStateFull")
                End If
                If Not IsDBNull(theData.Item("ContactCounty")) Then
                    .contactCounty = theData.Item("ContactCounty")
                End If
                If Not IsDBNull(theData.Item("ContactZip")) Then
                    .contactZip = theData.Item("ContactZip")
                End If
                If Not IsDBNull(theData.Item("ContactPhone")) Then
                    .contactPhone = theData.Item("ContactPhone")
                End If
                If Not IsDBNull(theData.Item("ContactEmail")) Then
                    .contactEmail = theData.Item("ContactEmail")
                End If
            End With
            ' The reader is left on the same row; LoadData neither advances it nor closes it.
            Return newItem
        End Function
#End Region

#Region " Shared Get()-type functions "
        Public Shared Function GetCorporation(ByVal theID As String) As Corporation
            ' A Nothing theID fails IsNumeric first, so the OrElse below never reaches
            ' theID.Length.
            Dim theItem As New Corporation
            ' Empty or non-numeric input returns a blank Corporation, never Nothing. The same
            ' blank item comes back when the connection is closed or no row matches; its id stays
            ' 0.
            If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return theItem
            dbConnect()
            If ConnectionState = ConnectionState.Open Then
                ' theID is inserted as typed. IsNumeric also accepts text such as "1.5" or " 42 ",
                ' which goes into the WHERE clause unchanged.
                Using theCommand As DbCommand = NewCommand("SELECT * FROM [CorporateInfo] WHERE id=" & theID)
                    Try
                        Using theData As DbDataReader = theCommand.ExecuteReader
                            If theData.HasRows Then
                                ' Only the first matching row is loaded.
                                theData.Read()
                                ' LoadData fills the item through the setters, so the record
                                ' returned here already has hasChanged True.
                                theItem = LoadData(theData)
                            End If
                            theData.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        ' Unlike the Save and Delete write errors, this message does not include
                        ' the command text.
                        Throw New DataException("Error getting single corporation: " & ex.Message, ex)
                    End Try
                End Using
            End If
            dbDisconnect()
            Return theItem
        End Function
#End Region
    End Class
End Namespace
