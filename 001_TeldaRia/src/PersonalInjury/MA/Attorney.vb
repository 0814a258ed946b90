' Holds one personal-injury attorney record, formats its name and address into display strings,
' and reads and writes it in the PIAttorneyInfo table. Every property setter goes through
' NotifyPropertyChanged, which raises PropertyChanged and sets hasChanged. Save and SaveAsNew
' build SQL text from the properties, so the derived name and address strings are stored alongside
' the raw fields. The shared GetAttorney and GetAttorneys run a SELECT and pass each row to
' LoadData. ConvertTo copies the contact fields into the attorney types of the other practice
' areas.
Imports System.ComponentModel
Imports System.Transactions
Imports System.Text
Imports System.Data.Common

Namespace PersonalInjury.MA
	Public Class Attorney
		Implements ICommonDB
		Implements INotifyPropertyChanged
		Implements ICommonAttorney

		''' <summary>
		''' Set True by NotifyPropertyChanged on every property assignment. Nothing in this class
		''' sets it back to False, including the save methods and LoadData.
		''' </summary>
		Private m_hasChanged As Boolean
		Private m_id As Long
		Private m_case_id As Integer
		Private m_client_id As Integer
		''' <summary>
		''' The string fields start as String.Empty rather than Nothing, so the formatting getters
		''' can call Length and IsNullOrEmpty on them before anything is assigned.
		''' </summary>
		Private m_bboNum As String = String.Empty
		Private m_fullName As String = String.Empty
		Private m_lfm As String = String.Empty
		Private m_firstName As String = String.Empty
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

		Public Property hasChanged() As Boolean
			Get
				Return m_hasChanged
			End Get
			Set(ByVal value As Boolean)
				m_hasChanged = value
			End Set
		End Property

		Public Property id() As Long
			Get
				Return m_id
			End Get
			Set(ByVal value As Long)
				m_id = value
				NotifyPropertyChanged("id")
			End Set
		End Property
		Public Property case_id() As Integer
			Get
				Return m_case_id
			End Get
			Set(ByVal value As Integer)
				m_case_id = value
				NotifyPropertyChanged("case_id")
			End Set
		End Property
		Public Property client_id() As Integer
			Get
				Return m_client_id
			End Get
			Set(ByVal value As Integer)
				m_client_id = value
				NotifyPropertyChanged("client_id")
			End Set
		End Property

		Public Property bboNum() As String
			Get
				Return m_bboNum
			End Get
			Set(ByVal value As String)
				m_bboNum = value
				NotifyPropertyChanged("bboNum")
			End Set
		End Property
		''' <summary>
		''' The attorney's full name, made up of first name plus last name.
		''' </summary>
		''' <returns>A string.</returns>
		Public Property fullName() As String
			Get
				' The name is built only while m_fullName is empty. Once a value is cached or
				' loaded, it is returned unchanged even if firstName or lastName change later.
				If m_fullName.Length = 0 Then
					Dim formattedName As String = String.Empty
					' These assignments go through the property setters, so reading fullName while
					' a name part is Nothing raises PropertyChanged and sets hasChanged.
					If firstName Is Nothing Then firstName = String.Empty
					If lastName Is Nothing Then lastName = String.Empty
					' Joins the non-empty parts with one space. For example, first "Ann" and last
					' "Lee" give "Ann Lee", last "Lee" alone gives "Lee", and two empty parts
					' leave the result empty.
					If firstName.Length = 0 And lastName.Length = 0 Then
						formattedName = String.Empty
					Else
						formattedName = String.Empty

						If firstName.Length > 0 Then
							formattedName = firstName
						End If
						If lastName.Length > 0 Then
							If formattedName.Length > 0 Then
								formattedName &= " " & lastName
							Else
								formattedName = lastName
							End If
						End If
					End If

					If Not (formattedName.Length = 0 And m_fullName.Length > 0) Then
						If Not formattedName = m_fullName Then
							m_fullName = formattedName
						End If
					End If
				End If
				Return m_fullName
			End Get
			Set(ByVal value As String)
				m_fullName = value
				NotifyPropertyChanged("fullName")
			End Set
		End Property
		''' <summary>
		''' The attorney's full name, made up of last name, first name.
		''' </summary>
		''' <returns>A string.</returns>
		Public Property lfm() As String
			Get
				' Rebuilt from lastName and firstName on every read, so a value given to the
				' setter, or loaded from the LFM column, is replaced by the computed form. First
				' "Ann" and last "Lee" give "Lee, Ann", and a lone first name gives "Ann".
				Dim formattedName As String = String.Empty
				If firstName.Length = 0 And lastName.Length = 0 Then
					formattedName = String.Empty
				Else
					If lastName.Length > 0 Then
						If formattedName.Length > 0 Then
							formattedName &= " " & lastName
						Else
							formattedName = lastName
						End If
					End If
					If firstName.Length > 0 Then
						If formattedName.Length > 0 Then
							formattedName &= ", " & firstName
						Else
							formattedName = firstName
						End If
					End If
				End If

				' The cache is updated only when the computed form differs, so reading this
				' property never raises PropertyChanged.
				If formattedName <> m_lfm Then
					m_lfm = formattedName
				End If
				Return m_lfm
			End Get
			Set(ByVal value As String)
				m_lfm = value
				NotifyPropertyChanged("lfm")
			End Set
		End Property
		Public Property firstName() As String
			Get
				Return m_firstName
			End Get
			Set(ByVal value As String)
				m_firstName = value
				NotifyPropertyChanged("firstName")
			End Set
		End Property
		Public Property lastName() As String
			Get
				Return m_lastName
			End Get
			Set(ByVal value As String)
				m_lastName = value
				NotifyPropertyChanged("lastName")
			End Set
		End Property
		Public Property firmName() As String
			Get
				Return m_firmName
			End Get
			Set(ByVal value As String)
				m_firmName = value
				NotifyPropertyChanged("firmName")
			End Set
		End Property
		Public Property address1() As String
			Get
				Return m_address1
			End Get
			Set(ByVal value As String)
				m_address1 = value
				NotifyPropertyChanged("address1")
			End Set
		End Property
		Public Property address2() As String
			Get
				Return m_address2
			End Get
			Set(ByVal value As String)
				m_address2 = value
				NotifyPropertyChanged("address2")
			End Set
		End Property
		Public Property city() As String
			Get
				Return m_city
			End Get
			Set(ByVal value As String)
				m_city = value
				NotifyPropertyChanged("city")
			End Set
		End Property
		Public Property state() As String
			Get
				Return m_state
			End Get
			Set(ByVal Value As String)
				m_state = Value
				NotifyPropertyChanged("state")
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
		Public Property fax() As String
			Get
				Return m_fax
			End Get
			Set(ByVal value As String)
				m_fax = value
				NotifyPropertyChanged("fax")
			End Set
		End Property
		Public Property email() As String
			Get
				Return m_email
			End Get
			Set(ByVal value As String)
				m_email = value
				NotifyPropertyChanged("email")
			End Set
		End Property

		''' <summary>
		''' Produces one line with comma separators and a space before the zip, and skips empty
		''' parts without leaving stray separators. Parts A1, A2, C, S and Z give "A1, A2, C, S Z",
		''' while only C and Z give "C Z".
		''' </summary>
		Public ReadOnly Property AddressString() As String
			Get
				Dim theString As New StringBuilder
				If Not String.IsNullOrEmpty(Me.address1) Then
					theString.Append(Me.address1)
				End If
				If Not String.IsNullOrEmpty(Me.address2) Then
					If theString.Length > 0 Then
						theString.Append(", ")
					End If
					theString.Append(Me.address2)
				End If
				If Not String.IsNullOrEmpty(Me.city) Then
					If theString.Length > 0 Then
						theString.Append(", ")
					End If
					theString.Append(Me.city)
				End If
				If Not String.IsNullOrEmpty(Me.state) Then
					If theString.Length > 0 Then
						theString.Append(", ")
					End If
					theString.Append(Me.state)
				End If
				If Not String.IsNullOrEmpty(Me.zip) Then
					If theString.Length > 0 Then
						theString.Append(" ")
					End If
					theString.Append(Me.zip)
				End If
				Return theString.ToString
			End Get
		End Property
		''' <summary>
		''' Produces a multi-line block that uses vertical-tab characters as line breaks, with city,
		''' state and zip kept on one final line where present. A1, C, S and Z give "A1", a vertical
		''' tab, then "C, S Z".
		''' </summary>
		Public ReadOnly Property AddressBlock() As String
			Get
				Dim theString As New StringBuilder
				If Not String.IsNullOrEmpty(Me.address1) Then
					theString.Append(Me.address1)
				End If
				If Not String.IsNullOrEmpty(Me.address2) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.address2)
				End If
				If Not String.IsNullOrEmpty(Me.city) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.city)
				End If
				If Not String.IsNullOrEmpty(Me.state) Then
					' The comma is added only after a city; without a city, state starts a new
					' line.
					If Not String.IsNullOrEmpty(Me.city) Then
						theString.Append(", ")
					ElseIf theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.state)
				End If
				' The zip follows city or state after a space. If both are empty it starts its own
				' line, so A1 and Z alone give "A1", a vertical tab, then "Z".
				If Not String.IsNullOrEmpty(Me.zip) Then
					If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
						theString.Append(" ")
					ElseIf theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.zip)
				End If
				Return theString.ToString
			End Get
		End Property
		''' <summary>
		''' Returns a string concatenation of firm name, street address, then city/state/zip.
		''' </summary>
		''' <returns>A string.</returns>
		Public ReadOnly Property AttorneyAddressBlock() As String
			Get
				Dim theString As New StringBuilder
				If Not String.IsNullOrEmpty(Me.firmName) Then
					theString.Append(Me.firmName)
				End If
				If Not String.IsNullOrEmpty(Me.address1) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.address1)
				End If
				If Not String.IsNullOrEmpty(Me.address2) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.address2)
				End If
				If Not String.IsNullOrEmpty(Me.city) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.city)
				End If
				If Not String.IsNullOrEmpty(Me.state) Then
					If Not String.IsNullOrEmpty(Me.city) Then
						theString.Append(", ")
					ElseIf theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.state)
				End If
				If Not String.IsNullOrEmpty(Me.zip) Then
					If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
						theString.Append(" ")
					ElseIf theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append(Me.zip)
				End If
				If Not String.IsNullOrEmpty(Me.bboNum) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append("BBO # ")
					theString.Append(Me.bboNum)
				End If
				If Not String.IsNullOrEmpty(Me.phone) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append("Phone: ")
					theString.Append(Me.phone)
				End If
				If Not String.IsNullOrEmpty(Me.email) Then
					If theString.Length > 0 Then
						theString.Append(Constants.vbVerticalTab)
					End If
					theString.Append("Email: ")
					theString.Append(Me.email)
				End If
				Return theString.ToString
			End Get
		End Property

		''' <summary>
		''' Unlike the other builders, this one appends address1 and address2 without an
		''' IsNullOrEmpty check. It relies on address2 not being Nothing for the Length test. A1 and
		''' A2 give "A1, A2", and an empty address1 gives just "A2".
		''' </summary>
		Public ReadOnly Property StreetAddress() As String
			Get
				Dim theString As New StringBuilder
				theString.Append(Me.address1)
				If theString.Length > 0 AndAlso Me.address2.Length > 0 Then
					theString.Append(", ")
				End If
				theString.Append(Me.address2)
				Return theString.ToString
			End Get
		End Property

		''' <summary>
		''' Gives the city, state and zip part of AddressString. For example, C, S and Z give "C, S
		''' Z", and S and Z alone give "S Z".
		''' </summary>
		Public ReadOnly Property CityStateZip() As String
			Get
				Dim theString As New StringBuilder
				If Not String.IsNullOrEmpty(Me.city) Then
					theString.Append(Me.city)
				End If
				If Not String.IsNullOrEmpty(Me.state) Then
					If theString.Length > 0 Then
						theString.Append(", ")
					End If
					theString.Append(Me.state)
				End If
				If Not String.IsNullOrEmpty(Me.zip) Then
					If theString.Length > 0 Then
						theString.Append(" ")
					End If
					theString.Append(Me.zip)
				End If
				Return theString.ToString
			End Get
		End Property

		''' <summary>
		''' MemberwiseClone copies every field, including the PropertyChanged delegate, so the copy
		''' raises its events to the same handlers as the original.
		''' </summary>
		Public Function ShallowCopy() As Attorney
			Return Me.MemberwiseClone
		End Function

		''' <summary>
		''' Requires the exact same runtime type, then compares hash codes first as a quick
		''' rejection before comparing property values.
		''' </summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
				Return False
			End If

			If Not (Me.GetHashCode.Equals(obj.GetHashCode)) Then
				Return False
			Else
				Dim thisType As Type = Me.GetType()
				Dim thatType As Type = obj.GetType()
				' DeclaredOnly limits the comparison to the public instance properties of this
				' class. That includes hasChanged and the computed address and name strings, so
				' two records with the same data but different hasChanged values are not equal.
				Dim properties As System.Reflection.PropertyInfo() = thisType.GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.DeclaredOnly)
				Dim result As Boolean = False
				For Each p As System.Reflection.PropertyInfo In properties
					Dim q As System.Reflection.PropertyInfo = thatType.GetProperty(p.Name)
					Dim thisValue As Object = p.GetValue(Me, Nothing)
					Dim thatValue As Object = q.GetValue(obj, Nothing)
					' Two Nothing values count as a match and one Nothing counts as a mismatch.
					' The loop stops at the first property that differs.
					If thisValue IsNot Nothing And thatValue IsNot Nothing Then
						result = thisValue.Equals(thatValue)
					ElseIf thisValue Is Nothing And thatValue Is Nothing Then
						result = True
					Else
						result = False
					End If
					If Not result Then Exit For
				Next
				Return result
			End If
		End Function

		Public Overrides Function GetHashCode() As Integer
			' Combines id, fullName and bboNum with XOR. Reading fullName here can build and cache
			' it from the name parts, so hashing can change the object's state.
			Return Me.id.GetHashCode Xor Me.fullName.GetHashCode Xor Me.bboNum.GetHashCode
		End Function

		Public Overrides Function ToString() As String
			Return Me.fullName
		End Function

		Public Sub Delete() Implements ICommonDB.Delete
			' The database connection is opened before the TransactionScope is created and closed
			' after the scope is disposed.
			TL2Database.dbConnect()
			Using theTrans As New TransactionScope()
				Using theCMD As DbCommand = TL2Database.NewCommand("DELETE FROM [PIAttorneyInfo] WHERE id=" & Me.id)
					Try
						theCMD.ExecuteNonQuery()
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & theCMD.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
					End Try
				End Using
				theTrans.Complete()
			End Using
			TL2Database.dbDisconnect()
		End Sub

		Public Sub Save() Implements ICommonDB.Save
			'Insert or Update as needed
			TL2Database.dbConnect()
			' If the connection did not open, nothing is written and no error is raised. The
			' method just disconnects.
			If TL2Database.ConnectionState = ConnectionState.Open Then
				Using theTrans As New TransactionScope()
					Dim itemExists As Boolean
					'Test for Existing record
					Using idCMD As DbCommand = TL2Database.NewCommand("SELECT id FROM [PIAttorneyInfo] WHERE id=" & Me.id)
						Try

							Using theData As DbDataReader = idCMD.ExecuteReader
								' Only the presence of a row matters here. No column values are
								' read.
								itemExists = theData.HasRows
								theData.Close()
							End Using
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
						End Try
					End Using

					If itemExists Then
						Using theCMD As DbCommand = TL2Database.NewCommand(Me.MakeUpdateQuery)
							Try
								theCMD.ExecuteNonQuery()
							Catch ex As Exception
								My.Application.Log.WriteException(ex)
								Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCMD.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
							End Try
						End Using
					Else 'doesn't exist yet - insert
						Using theCMD As DbCommand = TL2Database.NewCommand(Me.MakeInsertQuery)
							Try
								theCMD.ExecuteNonQuery()
							Catch ex As Exception
								My.Application.Log.WriteException(ex)
								Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCMD.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
							End Try
						End Using
						' Reads back the key the database generated for the insert. It must run
						' inside the same transaction and connection as the INSERT so it returns
						' that row's id.
						Using theCMD As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
							Try
								' Assigning id raises PropertyChanged, so subscribers see the new
								' key, and hasChanged is left True.
								Me.id = theCMD.ExecuteScalar
							Catch ex As Exception
								My.Application.Log.WriteException(ex)
								Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
							End Try
						End Using
					End If
					theTrans.Complete()
				End Using
			End If
			TL2Database.dbDisconnect()
		End Sub

		''' <summary>
		''' Always inserts a new row, whatever the current id is. The id is then replaced with the
		''' new row's key, so later Save calls update the copy and leave the original row untouched.
		''' </summary>
		Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
			TL2Database.dbConnect()
			If TL2Database.ConnectionState = ConnectionState.Open Then
				Using theTrans As TransactionScope = New TransactionScope()
					Using theCMD As DbCommand = TL2Database.NewCommand(Me.MakeInsertQuery)
						Try
							theCMD.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCMD.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
						End Try
					End Using
					Using theCMD As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
						Try
							Me.id = theCMD.ExecuteScalar
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
						End Try
					End Using
					theTrans.Complete()
				End Using
			End If
			TL2Database.dbDisconnect()
		End Sub

		Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		''' <summary>
		''' The event is raised before hasChanged is set. The hasChanged setter does not call back
		''' into this method, so there is no recursion.
		''' </summary>
		Private Sub NotifyPropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

			Me.hasChanged = True
		End Sub

		Public Function ConvertTo(ByVal theType As Type) As Object Implements ICommonAttorney.ConvertTo
			' Asking for this same type returns the instance itself, not a copy.
			If theType Is GetType(Attorney) Then
				Return Me
			ElseIf theType Is GetType(Criminal.MA.Attorney) Then
				' fullName is passed into nameFML. Only the conversion to TLCommon.CommonAttorney
				' also carries case_id, client_id and a back-reference to this object. No
				' conversion copies id, lfm or hasChanged.
				Return New Criminal.MA.Attorney With {.bbo = Me.bboNum, .firstName = Me.firstName, .lastName = Me.lastName, .nameFML = Me.fullName, .firmName = Me.firmName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone, .fax = Me.fax, .email = Me.email}
			ElseIf theType Is GetType(Divorce.Common.OpposingCounsel) Then
				Return New Divorce.Common.OpposingCounsel With {.bboNum = Me.bboNum, .fullName = Me.fullName, .firm = Me.firmName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone, .fax = Me.fax, .email = Me.email}
			ElseIf theType Is GetType(GenLit.MA.Attorney) Then
				Return New GenLit.MA.Attorney With {.bboNum = Me.bboNum, .fullName = Me.fullName, .firmName = Me.firmName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone, .fax = Me.fax, .email = Me.email}
			ElseIf theType Is GetType(TLCommon.CommonAttorney) Then
				Return New TLCommon.CommonAttorney With {.case_id = Me.case_id, .client_id = Me.client_id, .bbo = Me.bboNum, .firstName = Me.firstName, .lastName = Me.lastName, .nameFML = Me.fullName, .firmName = Me.firmName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone, .fax = Me.fax, .email = Me.email, .SourceObject = Me}
			ElseIf theType Is GetType(Probate.Common.Attorney) Then
				Return New Probate.Common.Attorney With {.bboNum = Me.bboNum, .fullName = Me.fullName, .firmName = Me.firmName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone, .fax = Me.fax, .email = Me.email}
			ElseIf theType Is GetType(RealEstate.Common.Attorney) Then
				Return New RealEstate.Common.Attorney With {.bboNum = Me.bboNum, .fullName = Me.fullName, .firmName = Me.firmName, .address1 = Me.address1, .address2 = Me.address2, .city = Me.city, .state = Me.state, .stateFull = Me.stateFull, .zip = Me.zip, .phone = Me.phone, .fax = Me.fax, .email = Me.email}
			Else
				' Any type not listed above is rejected rather than converted partially.
				Throw New InvalidCastException("Attorney of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
			End If

		End Function

		''' <summary>
		''' The column list and the value list must stay in the same order. id is left out because
		''' Save and SaveAsNew read the generated key afterwards. LFM, AddressString and
		''' AddressBlock store snapshots of the computed getters at save time.
		''' </summary>
		Private Function MakeInsertQuery() As String
			Return "INSERT INTO [PIAttorneyInfo] (case_id, client_id, FullName, LFM, BBONum, FirmName, Address1, Address2, AddressString, AddressBlock, City, State, StateFull, Zip, Phone, Fax, eMail, firstName, lastName) VALUES (" & _
			Me.case_id & ", " & _
			Me.client_id & ", " & _
			TL2Database.QuoteStringSQL(Me.fullName) & ", " & _
			TL2Database.QuoteStringSQL(Me.lfm) & ", " & _
			TL2Database.QuoteStringSQL(Me.bboNum) & ", " & _
			TL2Database.QuoteStringSQL(Me.firmName) & ", " & _
			TL2Database.QuoteStringSQL(Me.address1) & ", " & _
			TL2Database.QuoteStringSQL(Me.address2) & ", " & _
			TL2Database.QuoteStringSQL(Me.AddressString) & ", " & _
			TL2Database.QuoteStringSQL(Me.AddressBlock) & ", " & _
			TL2Database.QuoteStringSQL(Me.city) & ", " & _
			TL2Database.QuoteStringSQL(Me.state) & ", " & _
			TL2Database.QuoteStringSQL(Me.stateFull) & ", " & _
			TL2Database.QuoteStringSQL(Me.zip) & ", " & _
			TL2Database.QuoteStringSQL(Me.phone) & ", " & _
			TL2Database.QuoteStringSQL(Me.fax) & ", " & _
			TL2Database.QuoteStringSQL(Me.email) & ", " & _
			TL2Database.QuoteStringSQL(Me.firstName) & ", " & _
			TL2Database.QuoteStringSQL(Me.lastName) & ")"

		End Function
		''' <summary>
		''' Writes the same columns as the insert, for the row whose key matches the current id.
		''' </summary>
		Private Function MakeUpdateQuery() As String
			Return "UPDATE [PIAttorneyInfo] SET " & _
			"case_id=" & Me.case_id & ", " & _
			"client_id=" & Me.client_id & ", " & _
			"FullName=" & TL2Database.QuoteStringSQL(Me.fullName) & ", " & _
			"LFM=" & TL2Database.QuoteStringSQL(Me.lfm) & ", " & _
			"BBONum=" & TL2Database.QuoteStringSQL(Me.bboNum) & ", " & _
			"firmname=" & TL2Database.QuoteStringSQL(Me.firmName) & ", " & _
			"address1=" & TL2Database.QuoteStringSQL(Me.address1) & ", " & _
			"address2=" & TL2Database.QuoteStringSQL(Me.address2) & ", " & _
			"AddressString=" & TL2Database.QuoteStringSQL(Me.AddressString) & ", " & _
			"AddressBlock=" & TL2Database.QuoteStringSQL(Me.AddressBlock) & ", " & _
			"city=" & TL2Database.QuoteStringSQL(Me.city) & ", " & _
			"state=" & TL2Database.QuoteStringSQL(Me.state) & ", " & _
			"stateFull=" & TL2Database.QuoteStringSQL(Me.stateFull) & ", " & _
			"zip=" & TL2Database.QuoteStringSQL(Me.zip) & ", " & _
			"phone=" & TL2Database.QuoteStringSQL(Me.phone) & ", " & _
			"fax=" & TL2Database.QuoteStringSQL(Me.fax) & ", " & _
			"email=" & TL2Database.QuoteStringSQL(Me.email) & ", " & _
			"firstName=" & TL2Database.QuoteStringSQL(Me.firstName) & ", " & _
			"lastName=" & TL2Database.QuoteStringSQL(Me.lastName) & " " & _
			"WHERE id=" & Me.id

		End Function

		''' <summary>
		''' Reads the current row of a reader the caller has already advanced with Read. A DBNull
		''' column is skipped, so its property keeps its default of 0 or String.Empty. Every
		''' assignment goes through a setter, so a freshly loaded object already has hasChanged
		''' True.
		''' </summary>
		Private Shared Function LoadData(ByRef theData As DbDataReader) As Attorney
			Dim parties As New Attorney
			With parties
				If Not IsDBNull(theData.Item("id")) Then
					.id = theData.Item("id")
				End If
				If Not IsDBNull(theData.Item("case_id")) Then
					' A non-numeric value in these columns is skipped rather than converted, so
					' the property stays 0.
					If IsNumeric(theData.Item("case_id")) Then
						.case_id = theData.Item("case_id")
					End If
				End If
				If Not IsDBNull(theData.Item("client_id")) Then
					If IsNumeric(theData.Item("client_id")) Then
						.client_id = theData.Item("client_id")
					End If
				End If
				If Not IsDBNull(theData.Item("FullName")) Then
					' Loading FullName fills the cache that the fullName getter checks. The stored
					' text is then returned as is, even if firstName and lastName, loaded later,
					' would format differently.
					.fullName = theData.Item("FullName")
				End If
				If Not IsDBNull(theData.Item("LFM")) Then
					' The LFM column is loaded, but the lfm getter rebuilds its value from the
					' name parts on every read.
					.lfm = theData.Item("LFM")
				End If
				If Not IsDBNull(theData.Item("BBONum")) Then
					.bboNum = theData.Item("BBONum")
				End If
				If Not IsDBNull(theData.Item("firmname")) Then
					.firmName = theData.Item("firmname")
				End If
				If Not IsDBNull(theData.Item("address1")) Then
					.address1 = theData.Item("address1")
				End If
				If Not IsDBNull(theData.Item("address2")) Then
					.address2 = theData.Item("address2")
				End If
				If Not IsDBNull(theData.Item("city")) Then
					.city = theData.Item("city")
				End If
				If Not IsDBNull(theData.Item("state")) Then
					.state = theData.Item("state")
				End If
				If Not IsDBNull(theData.Item("stateFull")) Then
					.stateFull = theData.Item("stateFull")
				End If
				If Not IsDBNull(theData.Item("zip")) Then
					.zip = theData.Item("zip")
				End If
				If Not IsDBNull(theData.Item("phone")) Then
					.phone = theData.Item("phone")
				End If
				If Not IsDBNull(theData.Item("fax")) Then
					.fax = theData.Item("fax")
				End If
				If Not IsDBNull(theData.Item("email")) Then
					.email = theData.Item("email")
				End If
				If Not IsDBNull(theData.Item("firstName")) Then
					.firstName = theData.Item("firstName")
				End If
				If Not IsDBNull(theData.Item("lastName")) Then
					.lastName = theData.Item("lastName")
				End If

			End With
			Return parties
		End Function

		Public Shared Function GetAttorney(ByVal theID As String) As Attorney
			Dim theAttorney As New Attorney
			' Input that is empty or not numeric returns a blank Attorney with id 0, without
			' touching the database. The numeric check also limits what is concatenated into the
			' SELECT text.
			If Not IsNumeric(theID) OrElse theID.Length = 0 Then
				Return theAttorney
			Else
				TL2Database.dbConnect()
				If TL2Database.ConnectionState = ConnectionState.Open Then
					Using theCMD As DbCommand = TL2Database.NewCommand("SELECT * FROM [PIAttorneyInfo] WHERE id=" & theID)
						Try
							Using theData As DbDataReader = theCMD.ExecuteReader
								' Only the first matching row is read. If no row matches, the
								' blank Attorney created above is returned.
								If theData.HasRows Then
									theData.Read()
									theAttorney = LoadData(theData)
								End If
								theData.Close()
							End Using
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException("Error getting single party:" & ex.Message, ex)
						End Try
					End Using
				End If
				TL2Database.dbDisconnect()
				Return theAttorney
			End If
		End Function

		''' <summary>
		''' Returns every row of the table as Attorney objects in an untyped ArrayList. The list is
		''' empty if the connection did not open or the table has no rows.
		''' </summary>
		Public Shared Function GetAttorneys() As ArrayList
			Dim theAttorneys As New ArrayList
			TL2Database.dbConnect()
			If TL2Database.ConnectionState = ConnectionState.Open Then
				Using theCMD As DbCommand = TL2Database.NewCommand("SELECT * FROM [PIAttorneyInfo]")
					Try
						Using theData As DbDataReader = theCMD.ExecuteReader
							If theData.HasRows Then
								While theData.Read
									Dim theAttorney As Attorney = LoadData(theData)
									theAttorneys.Add(theAttorney)
								End While
							End If
							theData.Close()
						End Using
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException("Error getting attorneys:" & ex.Message, ex)
					End Try
				End Using
			End If
			TL2Database.dbDisconnect()
			Return theAttorneys
		End Function
	End Class

End Namespace
