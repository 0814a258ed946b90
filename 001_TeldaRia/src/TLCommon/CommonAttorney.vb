Imports System.ComponentModel
Imports TeldaRia.TLCommon

Namespace TLCommon
    ''' <summary>
    ''' Generic object to store attorney data based on CPCS compatible data.
    ''' </summary>
    ''' <remarks>
    ''' This class currently assumes CPCS attorney fields, with some differences.
    ''' </remarks>
    Public Class CommonAttorney
        Implements ICommonAttorney
        Implements INotifyPropertyChanged
        Implements ICloneable
#Region "Class Variables"

        ' Tracking Variable will be set to true if any data is touched.
        Private m_hasChanged As Boolean
        ' This property will store the originating object instance.
        Private m_sourceObject As Object
        ' Attorney Table Fields
        Private m_case_id As Integer
        Private m_client_id As Integer
        ''' <summary>
        ''' String fields start as String.Empty so that nameFML, GetHashCode and AddressString can
        ''' read them before any assignment. Only the nameFML getter turns a later Nothing back into
        ''' an empty string, and only for the three name parts.
        ''' </summary>
        Private m_bbo As String = String.Empty
        Private m_nameFML As String = String.Empty
        Private m_firstName As String = String.Empty
        Private m_middleName As String = String.Empty
        Private m_lastName As String = String.Empty
        Private m_firmName As String = String.Empty
        Private m_address1 As String = String.Empty
        Private m_address2 As String = String.Empty
        Private m_city As String = String.Empty
        Private m_state As String = String.Empty
        Private m_stateFull As String = String.Empty
        Private m_zip As String = String.Empty
        Private m_phone As String = String.Empty
        Private m_fax As String = String.Empty
        Private m_email As String = String.Empty
#End Region

#Region "Class Properties"
        ''' <summary>
        ''' Property that returns the status of the hasChanged tracking variable.
        ''' </summary>
        ''' <value>Boolean value, true or false.</value>
        ''' <returns>Boolean value, true or false.</returns>
        ''' <remarks>The hasChange property is set to true if any data in the object has been touched.</remarks>
        Public Property hasChanged As Boolean
            Get
                ' No setter in this class sets this flag. It holds only what callers assign.
                Return m_hasChanged
            End Get
            Set(value As Boolean)
                m_hasChanged = value
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the source object instance, in the actual class.
        ''' </summary>
        ''' <value>Complex object datatype.</value>
        ''' <returns>Complex object datatype.</returns>
        ''' <remarks>The source object is the instance of the base class object (e.g., person) and this property takes that specific object type no matter what type it is.</remarks>
        Property SourceObject As Object
            Get
                ' UpdateSource writes into this object and GetClientName reads from it. ConvertTo
                ' does not fill it on the objects it creates.
                Return m_sourceObject
            End Get
            Set(value As Object)
                m_sourceObject = value
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney case id.
        ''' </summary>
        ''' <value>Numeric value</value>
        ''' <returns>Numeric value</returns>
        ''' <remarks>Not used in any business logic related to this class.</remarks>
        Property case_id As Integer
            Get
                Return m_case_id
            End Get
            Set(value As Integer)
                m_case_id = value
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney client id.
        ''' </summary>
        ''' <value>Numeric value</value>
        ''' <returns>Numeric value</returns>
        ''' <remarks>Not used in any business logic related to this class.</remarks>
        Property client_id As Integer
            Get
                ' GetClientName does not use this value; it reads client_id from SourceObject
                ' instead.
                Return m_client_id
            End Get
            Set(value As Integer)
                m_client_id = value
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney BBO number or sentencing ID number.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property bbo As String
            Get
                Return m_bbo
            End Get
            Set(value As String)
                m_bbo = value
                NotifyPropertyChanged("bbo")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney full name as a composite of the first, middle, and last names.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property nameFML As String
            Get
                ' Reading this property can change state. When firstName, middleName and lastName
                ' are all empty, the last value assigned to nameFML is returned. Otherwise the
                ' stored full name is replaced by the non-empty parts joined with single spaces.
                ' Example: first "Ann", middle "", last "Lee" gives "Ann Lee".
                Dim composite As String = String.Empty
                ' These assignments go through the property setters. A read of nameFML can
                ' therefore raise PropertyChanged for firstName, middleName or lastName whenever
                ' one of them was Nothing.
                If Me.firstName Is Nothing Then Me.firstName = String.Empty
                If Me.middleName Is Nothing Then Me.middleName = String.Empty
                If Me.lastName Is Nothing Then Me.lastName = String.Empty
                ' All three parts are non-Nothing at this point, so Length can be read on each
                ' directly.
                If Me.firstName.Length = 0 And Me.middleName.Length = 0 And Me.lastName.Length = 0 Then
                    If Not String.IsNullOrEmpty(m_nameFML) Then
                        composite = Me.m_nameFML
                    Else
                        composite = String.Empty
                    End If
                Else
                    composite = String.Empty
                    ' Each part is added only when non-empty, so there are no leading or doubled
                    ' spaces. Example: first "", middle "B", last "C" gives "B C".
                    If Me.firstName.Length > 0 Then composite = Me.firstName
                    If Me.middleName.Length > 0 Then
                        If composite.Length > 0 Then
                            composite = composite & " " & Me.middleName
                        Else
                            composite = Me.middleName
                        End If
                    End If
                    If Me.lastName.Length > 0 Then
                        If composite.Length > 0 Then
                            composite = composite & " " & Me.lastName
                        Else
                            composite = Me.lastName
                        End If
                    End If
                End If
                ' The composite is stored without raising PropertyChanged for nameFML, so
                ' listeners are not told when a read rewrites the full name.
                If composite <> m_nameFML Then m_nameFML = composite
                Return m_nameFML
            End Get
            Set(value As String)
                ' Just in case the attorney is changed after this change is NOT compatible.
                m_nameFML = value
                ' The value just stored lasts only while all three name parts are empty. If any
                ' part is non-empty, the next read overwrites it with the composite.
                NotifyPropertyChanged("nameFML")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney name first name value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property firstName As String
            Get
                Return m_firstName
            End Get
            Set(value As String)
                m_firstName = value
                NotifyPropertyChanged("firstName")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney name middle name value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property middleName As String
            Get
                Return m_middleName
            End Get
            Set(value As String)
                m_middleName = value
                NotifyPropertyChanged("middleName")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney name last name value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property lastName As String
            Get
                Return m_lastName
            End Get
            Set(value As String)
                m_lastName = value
                NotifyPropertyChanged("lastName")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney firm name value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive. CPCS attorney firm maps to CPCS appointment of courtcode, which in turn maps to the TeldaRia court (more about that when someone asks).</remarks>
        Property firmName As String
            Get
                Return m_firmName
            End Get
            Set(value As String)
                m_firmName = value
                NotifyPropertyChanged("firmName")
            End Set
        End Property

        ''' <summary>
        ''' Property that stored the attorney address line 1 value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property address1 As String
            Get
                Return m_address1
            End Get
            Set(value As String)
                m_address1 = value
                NotifyPropertyChanged("address1")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney address line 2 value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property address2 As String
            Get
                Return m_address2
            End Get
            Set(value As String)
                m_address2 = value
                NotifyPropertyChanged("address2")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney address city value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property city As String
            Get
                Return m_city
            End Get
            Set(value As String)
                m_city = value
                NotifyPropertyChanged("city")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney address state code value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property state As String
            Get
                Return m_state
            End Get
            Set(value As String)
                m_state = value
                NotifyPropertyChanged("state")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney address state full name value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property stateFull As String
            Get
                Return m_stateFull
            End Get
            Set(value As String)
                m_stateFull = value
                NotifyPropertyChanged("stateFull")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the zip code value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property zip As String
            Get
                Return m_zip
            End Get
            Set(value As String)
                m_zip = value
                NotifyPropertyChanged("zip")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney phone number value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property phone As String
            Get
                Return m_phone
            End Get
            Set(value As String)
                m_phone = value
                NotifyPropertyChanged("phone")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney fax number value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property fax As String
            Get
                Return m_fax
            End Get
            Set(value As String)
                m_fax = value
                NotifyPropertyChanged("fax")
            End Set
        End Property

        ''' <summary>
        ''' Property that stores the attorney email address value.
        ''' </summary>
        ''' <value>String value</value>
        ''' <returns>String value</returns>
        ''' <remarks>Data is not validated, and not truncated if excessive.</remarks>
        Property email As String
            Get
                Return m_email
            End Get
            Set(value As String)
                m_email = value
                NotifyPropertyChanged("email")
            End Set
        End Property

        ''' <summary>
        ''' Property that returns a composite of the address components as a single string value.
        ''' </summary>
        ''' <value>None - Read Only</value>
        ''' <returns>String value.</returns>
        ReadOnly Property AddressString As String
            Get
                ' address1, address2, city and state are joined with ", ", and the zip follows
                ' after a single space. Empty or Nothing parts are skipped without leaving a
                ' separator. Example: address1 "A", address2 "", city "C", state "ST", zip "Z"
                ' gives "A, C, ST Z".
                Dim sb As New System.Text.StringBuilder()

                If Not String.IsNullOrEmpty(Me.address1) Then sb.Append(Me.address1)
                If Not String.IsNullOrEmpty(Me.address2) Then
                    If sb.Length > 0 Then sb.Append(", ")
                    sb.Append(Me.address2)
                End If
                If Not String.IsNullOrEmpty(Me.city) Then
                    If sb.Length > 0 Then sb.Append(", ")
                    sb.Append(Me.city)
                End If
                If Not String.IsNullOrEmpty(Me.state) Then
                    If sb.Length > 0 Then sb.Append(", ")
                    sb.Append(Me.state)
                End If
                If Not String.IsNullOrEmpty(Me.zip) Then
                    ' If every earlier part is empty, the zip stands alone with no leading space.
                    If sb.Length > 0 Then sb.Append(" ")
                    sb.Append(Me.zip)
                End If

                Return sb.ToString()
            End Get
        End Property
#End Region

#Region "Class Methods"
        ''' <summary>
        ''' Method provides class equality comparison.
        ''' </summary>
        ''' <param name="obj">Object to which the current class instance is being compared.</param>
        ''' <returns>Boolean value, true when equal, false when not equal.</returns>
        Overrides Function Equals(ByVal obj As Object) As Boolean
            ' GetType equality is exact, so an instance of a derived type is never equal to a
            ' CommonAttorney, and the reverse holds too.
            If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then Return False

            ' Test just hash as shortcut. Quicker to just test hash only (if hashes don't match, there is no way the objects can be equal).
            If (Me.GetHashCode() <> obj.GetHashCode()) Then Return False

            '' For some reason you can't override the base object = operator
            '' Source: http://msdn.microsoft.com/en-us/library/aa290277(v=vs.71).aspx

            Dim objectAType As Type = Me.GetType()
            Dim objectBType As Type = obj.GetType()
            ' Public instance properties declared here include hasChanged, SourceObject, case_id,
            ' client_id and AddressString as well as the attorney fields.
            Dim objectAProps As System.Reflection.PropertyInfo() = objectAType.GetProperties(System.Reflection.BindingFlags.Instance _
               Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.DeclaredOnly)
            Dim same As Boolean = False
            For Each info As System.Reflection.PropertyInfo In objectAProps
                ' Both objects were checked above to have the same runtime type, so this lookup
                ' finds a property for every name.
                Dim propB As System.Reflection.PropertyInfo = objectBType.GetProperty(info.Name)
                Dim value As Object = info.GetValue(Me, Nothing)
                Dim value2 As Object = propB.GetValue(obj, Nothing)

                If (Not value Is Nothing And Not value2 Is Nothing) Then
                    same = value.Equals(value2)
                ElseIf (value Is Nothing And value2 Is Nothing) Then
                    same = True
                Else
                    same = False
                End If
                If Not same Then Exit For
            Next

            Return same
        End Function

        ''' <summary>
        ''' Method provides class hash code value for quick comparisons.
        ''' </summary>
        ''' <returns>Numeric value.</returns>
        Overrides Function GetHashCode() As Integer
            ' A string field that is Nothing is hashed as an empty string. firstName, middleName
            ' and lastName are hashed before the nameFML getter could turn a Nothing part into an
            ' empty string.
            Return If(Me.address1, String.Empty).GetHashCode() Xor
                If(Me.address2, String.Empty).GetHashCode() Xor
                If(Me.bbo, String.Empty).GetHashCode() Xor
                If(Me.city, String.Empty).GetHashCode() Xor
                If(Me.email, String.Empty).GetHashCode() Xor
                If(Me.fax, String.Empty).GetHashCode() Xor
                If(Me.firmName, String.Empty).GetHashCode() Xor
                If(Me.firstName, String.Empty).GetHashCode() Xor
                If(Me.middleName, String.Empty).GetHashCode() Xor
                If(Me.lastName, String.Empty).GetHashCode() Xor
                If(Me.nameFML, String.Empty).GetHashCode() Xor
                If(Me.phone, String.Empty).GetHashCode() Xor
                If(Me.state, String.Empty).GetHashCode() Xor
                If(Me.stateFull, String.Empty).GetHashCode() Xor
                If(Me.zip, String.Empty).GetHashCode()
        End Function

        ''' <summary>
        ''' Method returns a string representation of the class instance.
        ''' </summary>
        ''' <returns>String value.</returns>
        Overrides Function ToString() As String
            ' This goes through the nameFML getter. It can rewrite the stored full name and raise
            ' PropertyChanged for name parts that were Nothing.
            Return Me.nameFML
        End Function

#Region "Interface Implementation: INotifyPropertyChanged"
        ''' <summary>
        '''      Event that is fired whenever a property is changed.
        ''' </summary>
        ''' <param name="obj">Implicit parameter containing the event arguments.</param>
        Public Event PropertyChanged(obj As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        '''     Method that fires a PropertyChanged event when called.
        ''' </summary>
        ''' <param name="propertyName">Hardcoded string provided by calling module of the property name that has changed.</param>
        Private Sub NotifyPropertyChanged(propertyName As String)
            ' This is raised on every assignment, even when the new value equals the old one.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

        ''' <summary>
        '''     Method converts the common attorney to a specific module attorney instance.
        ''' </summary>
        ''' <param name="theType">Type of the module attorney class instance.</param>
        ''' <returns>Module specific attorney class instance.</returns>
        Public Function ConvertTo(theType As Type) As Object Implements ICommonAttorney.ConvertTo
            ' Check for a match for converting the common attorney to a module specific attorney.
            If theType Is GetType(CommonAttorney) Then
                ' This returns this same instance, not a copy. Changes to the result change this
                ' object; use Clone for a separate one.
                Return Me
            ElseIf theType Is GetType(Criminal.MA.Attorney) Then
                ' Criminal attorneys are the only target that receives all three name parts as
                ' well as the composite name. No target receives case_id or client_id.
                Return New Criminal.MA.Attorney With {.bbo = Me.bbo,
                                                      .firstName = Me.firstName,
                                                      .middleName = Me.middleName,
                                                      .lastName = Me.lastName,
                                                      .nameFML = Me.nameFML,
                                                      .firmName = Me.firmName,
                                                      .address1 = Me.address1,
                                                      .address2 = Me.address2,
                                                      .city = Me.city,
                                                      .state = Me.state,
                                                      .stateFull = Me.stateFull,
                                                      .zip = Me.zip,
                                                      .phone = Me.phone,
                                                      .fax = Me.fax,
                                                      .email = Me.email}
            ElseIf theType Is GetType(Divorce.Common.OpposingCounsel) Then
                ' Divorce counsel keeps only the composite name, so the separate name parts are
                ' lost. The firm goes to a property named firm rather than firmName.
                Return New Divorce.Common.OpposingCounsel With {.bboNum = Me.bbo,
                                                                .fullName = Me.nameFML,
                                                                .firm = Me.firmName,
                                                                .address1 = Me.address1,
                                                                .address2 = Me.address2,
                                                                .city = Me.city,
                                                                .state = Me.state,
                                                                .stateFull = Me.stateFull,
                                                                .zip = Me.zip,
                                                                .phone = Me.phone,
                                                                .fax = Me.fax,
                                                                .email = Me.email}
                ' FALL THROUGH AS DIVORCE DOES NOT HAVE AN ENTITY FOR ATTORNEY
            ElseIf theType Is GetType(GenLit.MA.Attorney) Then
                ' Only the composite name is copied for general litigation, as for probate and
                ' real estate. The separate name parts are lost for these targets.
                Return New GenLit.MA.Attorney With {.bboNum = Me.bbo,
                                                    .fullName = Me.nameFML,
                                                    .firmName = Me.firmName,
                                                    .address1 = Me.address1,
                                                    .address2 = Me.address2,
                                                    .city = Me.city,
                                                    .state = Me.state,
                                                    .stateFull = Me.stateFull,
                                                    .zip = Me.zip,
                                                    .phone = Me.phone,
                                                    .fax = Me.fax,
                                                    .email = Me.email}
            ElseIf theType Is GetType(PersonalInjury.MA.Attorney) Then
                ' Personal injury takes the first name, last name and composite name but no middle
                ' name. The middle name survives only inside fullName.
                Return New PersonalInjury.MA.Attorney With {.bboNum = Me.bbo,
                                                            .firstName = Me.firstName,
                                                            .lastName = Me.lastName,
                                                            .fullName = Me.nameFML,
                                                            .firmName = Me.firmName,
                                                            .address1 = Me.address1,
                                                            .address2 = Me.address2,
                                                            .city = Me.city,
                                                            .state = Me.state,
                                                            .stateFull = Me.stateFull,
                                                            .zip = Me.zip,
                                                            .phone = Me.phone,
                                                            .fax = Me.fax,
                                                            .email = Me.email}
            ElseIf theType Is GetType(Probate.Common.Attorney) Then
                Return New Probate.Common.Attorney With {.bboNum = Me.bbo,
                                                         .fullName = Me.nameFML,
                                                         .firmName = Me.firmName,
                                                         .address1 = Me.address1,
                                                         .address2 = Me.address2,
                                                         .city = Me.city,
                                                         .state = Me.state,
                                                         .stateFull = Me.stateFull,
                                                         .zip = Me.zip,
                                                         .phone = Me.phone,
                                                         .fax = Me.fax,
                                                         .email = Me.email
                                                         }
            ElseIf theType Is GetType(RealEstate.Common.Attorney) Then
                Return New RealEstate.Common.Attorney With {.bboNum = Me.bbo,
                                                            .fullName = Me.nameFML,
                                                            .firmName = Me.firmName,
                                                            .address1 = Me.address1,
                                                            .address2 = Me.address2,
                                                            .city = Me.city,
                                                            .state = Me.state,
                                                            .stateFull = Me.stateFull,
                                                            .zip = Me.zip,
                                                            .phone = Me.phone,
                                                            .fax = Me.fax,
                                                            .email = Me.email}
                ' FALL THROUGH AS WORKERS_COMP DOES NOT HAVE AN ENTITY FOR ATTORNEY
            Else
                ' Any type not listed ends here. This includes the workers' comp party types,
                ' which UpdateSource can write to but this method cannot create.
                Throw New InvalidCastException("Attorney of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
            End If
        End Function

        ''' <summary>
        '''     Method updates specialized module attorney instance values back to the source object instance's attorney values.
        ''' </summary>
        ''' <remarks>Used after some pre-processing is done to ensure that attorneys have been properly initialized for the module.</remarks>
        Public Sub UpdateSource()
            ' First do a NULL check on the SourceObject property value.
            If Me.SourceObject IsNot Nothing Then
                ' The type comparison is exact. An instance of a subclass of a listed type falls
                ' to Case Else and throws.
                Select Case SourceObject.GetType()
                    Case GetType(Criminal.MA.Attorney)
                        With DirectCast(SourceObject, Criminal.MA.Attorney)
                            .bbo = Me.bbo
                            .firstName = Me.firstName
                            .middleName = Me.middleName
                            .lastName = Me.lastName
                            .nameFML = Me.nameFML
                            .firmName = Me.firmName
                            .address1 = Me.address1
                            .address2 = Me.address2
                            .city = Me.city
                            .state = Me.state
                            .stateFull = Me.stateFull
                            .zip = Me.zip
                            .phone = Me.phone
                            .fax = Me.fax
                            .email = Me.email
                        End With
                    Case GetType(Divorce.Common.OpposingCounsel)
                        With DirectCast(SourceObject, Divorce.Common.OpposingCounsel)
                            .bboNum = Me.bbo
                            .fullName = Me.nameFML
                            .firm = Me.firmName
                            .address1 = Me.address1
                            .address2 = Me.address2
                            .city = Me.city
                            .state = Me.state
                            .stateFull = Me.stateFull
                            .zip = Me.zip
                            .phone = Me.phone
                            .fax = Me.fax
                            .email = Me.email
                        End With
                        ' FALL THROUGH AS DIVORCE DOES NOT HAVE AN ENTITY FOR ATTORNEY
                    Case GetType(GenLit.MA.Attorney)
                        With DirectCast(SourceObject, GenLit.MA.Attorney)
                            .bboNum = Me.bbo
                            .fullName = Me.nameFML
                            .firmName = Me.firmName
                            .address1 = Me.address1
                            .address2 = Me.address2
                            .city = Me.city
                            .state = Me.state
                            .stateFull = Me.stateFull
                            .zip = Me.zip
                            .phone = Me.phone
                            .fax = Me.fax
                            .email = Me.email
                        End With
                    Case GetType(PersonalInjury.MA.Attorney)
                        ' middleName is not written back for personal injury. It reaches that
                        ' record only inside fullName.
                        With DirectCast(SourceObject, PersonalInjury.MA.Attorney)
                            .bboNum = Me.bbo
                            .firstName = Me.firstName
                            .lastName = Me.lastName
                            .fullName = Me.nameFML
                            .firmName = Me.firmName
                            .address1 = Me.address1
                            .address2 = Me.address2
                            .city = Me.city
                            .state = Me.state
                            .stateFull = Me.stateFull
                            .zip = Me.zip
                            .phone = Me.phone
                            .fax = Me.fax
                            .email = Me.email
                        End With
                    Case GetType(Probate.Common.Attorney)
                        With DirectCast(SourceObject, Probate.Common.Attorney)
                            .bboNum = Me.bbo
                            .fullName = Me.nameFML
                            .firmName = Me.firmName
                            .address1 = Me.address1
                            .address2 = Me.address2
                            .city = Me.city
                            .state = Me.state
                            .stateFull = Me.stateFull
                            .zip = Me.zip
                            .phone = Me.phone
                            .fax = Me.fax
                            .email = Me.email
                        End With
                    Case GetType(RealEstate.Common.Attorney)
                        With DirectCast(SourceObject, RealEstate.Common.Attorney)
                            .bboNum = Me.bbo
                            .fullName = Me.nameFML
                            .firmName = Me.firmName
                            .address1 = Me.address1
                            .address2 = Me.address2
                            .city = Me.city
                            .state = Me.state
                            .stateFull = Me.stateFull
                            .zip = Me.zip
                            .phone = Me.phone
                            .fax = Me.fax
                            .email = Me.email
                        End With
                    ' For workers' comp parties the attorney lives in a-prefixed fields of the
                    ' party record itself. For all five of these types, email and the separate
                    ' name parts are not written back; only the composite name is.
                    Case GetType(WorkersComp.MA.Employee)
                        With DirectCast(SourceObject, WorkersComp.MA.Employee)
                            .aFullName = Me.nameFML
                            .aFirm = Me.firmName
                            .aAddress1 = Me.address1
                            .aAddress2 = Me.address2
                            .aCity = Me.city
                            .aState = Me.state
                            .aStateFull = Me.stateFull
                            .aZip = Me.zip
                            .aPhone = Me.phone
                            .aFax = Me.fax
                            .aBBONum = Me.bbo
                        End With
                    Case GetType(WorkersComp.MA.Employer)
                        With DirectCast(SourceObject, WorkersComp.MA.Employer)
                            .aFullName = Me.nameFML
                            .aFirm = Me.firmName
                            .aAddress1 = Me.address1
                            .aAddress2 = Me.address2
                            .aCity = Me.city
                            .aState = Me.state
                            .aStateFull = Me.stateFull
                            .aZip = Me.zip
                            .aPhone = Me.phone
                            .aFax = Me.fax
                            .aBBONum = Me.bbo
                        End With
                    Case GetType(WorkersComp.MA.Insurer)
                        With DirectCast(SourceObject, WorkersComp.MA.Insurer)
                            .aFullName = Me.nameFML
                            .aFirm = Me.firmName
                            .aAddress1 = Me.address1
                            .aAddress2 = Me.address2
                            .aCity = Me.city
                            .aState = Me.state
                            .aStateFull = Me.stateFull
                            .aZip = Me.zip
                            .aPhone = Me.phone
                            .aFax = Me.fax
                            .aBBONum = Me.bbo
                        End With
                    Case GetType(WorkersComp.MA.ThirdParty)
                        With DirectCast(SourceObject, WorkersComp.MA.ThirdParty)
                            .aFullName = Me.nameFML
                            .aFirm = Me.firmName
                            .aAddress1 = Me.address1
                            .aAddress2 = Me.address2
                            .aCity = Me.city
                            .aState = Me.state
                            .aStateFull = Me.stateFull
                            .aZip = Me.zip
                            .aPhone = Me.phone
                            .aFax = Me.fax
                            .aBBONum = Me.bbo
                        End With
                    Case GetType(WorkersComp.MA.ThirdPartyInsurer)
                        With DirectCast(SourceObject, WorkersComp.MA.ThirdPartyInsurer)
                            .aFullName = Me.nameFML
                            .aFirm = Me.firmName
                            .aAddress1 = Me.address1
                            .aAddress2 = Me.address2
                            .aCity = Me.city
                            .aState = Me.state
                            .aStateFull = Me.stateFull
                            .aZip = Me.zip
                            .aPhone = Me.phone
                            .aFax = Me.fax
                            .aBBONum = Me.bbo
                        End With
                    Case Else
                        ' An unlisted type is an error here, whereas GetClientName returns an
                        ' empty string for it.
                        Throw New InvalidCastException("Unable to update source object type '" & SourceObject.GetType().Name & "'.")
                End Select
            End If
        End Sub

        Function GetClientName() As String
            Dim retVal As String
            ' SourceObject must be set before this is called. There is no Nothing check here, so
            ' GetType on Nothing throws NullReferenceException.
            Select Case SourceObject.GetType()
                Case GetType(Criminal.MA.Attorney)
                    With DirectCast(SourceObject, Criminal.MA.Attorney)
                        ' client_id is read late-bound from the Object-typed SourceObject, so the
                        ' runtime source type must expose a client_id member. If the lookup
                        ' returns Nothing, reading nameLFM throws. Criminal and divorce read
                        ' nameLFM, while the other modules read lfm.
                        retVal = Criminal.MA.Person.GetPerson(SourceObject.client_id).nameLFM
                    End With
                Case GetType(Divorce.Common.OpposingCounsel)
                    With DirectCast(SourceObject, Divorce.Common.OpposingCounsel)
                        retVal = Divorce.Common.Party.GetParty(SourceObject.client_id).nameLFM
                    End With
                Case GetType(GenLit.MA.Attorney)
                    With DirectCast(SourceObject, GenLit.MA.Attorney)
                        retVal = GenLit.MA.Person.GetPerson(SourceObject.client_id).lfm
                    End With
                Case GetType(PersonalInjury.MA.Attorney)
                    With DirectCast(SourceObject, PersonalInjury.MA.Attorney)
                        retVal = PersonalInjury.MA.Person.GetPerson(SourceObject.client_id).lfm
                    End With
                Case GetType(Probate.Common.Attorney)
                    With DirectCast(SourceObject, Probate.Common.Attorney)
                        retVal = Probate.Common.Person.GetPerson(SourceObject.client_id).lfm
                    End With
                Case GetType(RealEstate.Common.Attorney)
                    With DirectCast(SourceObject, RealEstate.Common.Attorney)
                        retVal = RealEstate.Common.Person.GetPerson(SourceObject.client_id).lfm
                    End With
                Case GetType(WorkersComp.MA.Employee)
                    With DirectCast(SourceObject, WorkersComp.MA.Employee)
                        ' Workers' comp parties carry their own name, so no lookup by client_id is
                        ' made. The employee gives nameLFM and the other party types give name.
                        retVal = .nameLFM
                    End With
                Case GetType(WorkersComp.MA.Employer)
                    With DirectCast(SourceObject, WorkersComp.MA.Employer)
                        retVal = .name
                    End With
                Case GetType(WorkersComp.MA.Insurer)
                    With DirectCast(SourceObject, WorkersComp.MA.Insurer)
                        retVal = .name
                    End With
                Case GetType(WorkersComp.MA.ThirdParty)
                    With DirectCast(SourceObject, WorkersComp.MA.ThirdParty)
                        retVal = .name
                    End With
                Case GetType(WorkersComp.MA.ThirdPartyInsurer)
                    With DirectCast(SourceObject, WorkersComp.MA.ThirdPartyInsurer)
                        retVal = .name
                    End With
                Case Else
                    ' An unlisted source type yields an empty string here, while UpdateSource
                    ' throws for the same case.
                    retVal = String.Empty
            End Select
            Return retVal
        End Function

        ''' <summary>
        '''     Method that clones the object.
        ''' </summary>
        ''' <returns>Generic object type.</returns>
        Function Clone() As Object Implements ICloneable.Clone
            ' This is a shallow copy, so the clone shares the same SourceObject instance and
            ' UpdateSource on either one writes into the same module record. The clone starts
            ' with no PropertyChanged subscribers.
            Dim copy As CommonAttorney = DirectCast(Me.MemberwiseClone(), CommonAttorney)
            copy.PropertyChangedEvent = Nothing
            Return copy
        End Function
#End Region
    End Class
End Namespace
