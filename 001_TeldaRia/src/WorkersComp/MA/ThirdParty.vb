' Holds one TPInfo row: a third party's name, address, phone and status, plus a second contact
' block made of the a-prefixed properties, which is stored in the TPA columns. Setters raise
' PropertyChanged and mark the object dirty, and read-only properties compose the stored parts
' into one-line or multi-line address text. Save, SaveAsNew and Delete build SQL text from the
' current values and run it inside a TransactionScope between TL2Database.dbConnect and
' dbDisconnect. The shared GetParty and GetAllPeople read rows back through LoadData. ConvertTo
' copies the name and address into a range of other party types.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Reflection
Imports System.Text

Namespace WorkersComp.MA
''' <summary>
''' Implements ICommonDB for Save, SaveAsNew and Delete, INotifyPropertyChanged for binding, and
''' ICommonParty for ConvertTo. String fields default to String.Empty, so the composing properties
''' and GetHashCode start from non-null values.
''' </summary>
Public Class ThirdParty
	Implements ICommonDB, INotifyPropertyChanged, ICommonParty
#Region "    Properties"

#Region "        TPInfo"
	'tpinfo table

	Private m_hasChanged As Boolean
	''' <summary>
	''' Dirty flag that NotifyPropertyChanged sets on every notifying setter. Its own setter raises
	''' no event. Because it is a public property, Equals compares it too.
	''' </summary>
	Public Property hasChanged() As Boolean
		Get
			Return m_hasChanged
		End Get
		Set(ByVal value As Boolean)
			m_hasChanged = value
		End Set
	End Property

	Private m_id As Int64
	''' <summary>
	''' Primary key of the row. It stays 0 on a new object and is replaced by the database-assigned
	''' key after an insert in Save or SaveAsNew.
	''' </summary>
	Public Property id() As Int64
		Get
			Return m_id
		End Get
		Set(ByVal value As Int64)
			m_id = value
			Me.NotifyPropertyChanged("id")
		End Set
	End Property

	Private m_case_id As Integer
	''' <summary>
	''' Ties the row to a case. It is written by both queries, and ConvertTo passes it on only to
	''' CommonParty.
	''' </summary>
	Public Property case_id() As Integer
		Get
			Return m_case_id
		End Get
		Set(ByVal value As Integer)
			m_case_id = value
			Me.NotifyPropertyChanged("case_id")
		End Set
	End Property

	Private m_name As String = String.Empty
	Public Property name() As String
		Get
			Return m_name
		End Get
		Set(ByVal value As String)
			m_name = value
			Me.NotifyPropertyChanged("name")
		End Set
	End Property

	Private m_address1 As String = String.Empty
	Public Property address1() As String
		Get
			Return m_address1
		End Get
		Set(ByVal value As String)
			m_address1 = value
			Me.NotifyPropertyChanged("address1")
			' Also announced because AddressString is built from this field, so a binding to the
			' composed one-line address refreshes when any part changes. The same pair of
			' notifications appears in address2, city, state and zip.
			Me.NotifyPropertyChanged("AddressString")
		End Set
	End Property

	Private m_address2 As String = String.Empty
	Public Property address2() As String
		Get
			Return m_address2
		End Get
		Set(ByVal value As String)
			m_address2 = value
			Me.NotifyPropertyChanged("address2")
			Me.NotifyPropertyChanged("AddressString")
		End Set
	End Property

	Private m_city As String = String.Empty
	Public Property city() As String
		Get
			Return m_city
		End Get
		Set(ByVal value As String)
			m_city = value
			Me.NotifyPropertyChanged("city")
			Me.NotifyPropertyChanged("AddressString")
		End Set
	End Property

	Private m_state As String = String.Empty
	Public Property state() As String
		Get
			Return m_state
		End Get
		Set(ByVal value As String)
			m_state = value
			Me.NotifyPropertyChanged("state")
			Me.NotifyPropertyChanged("AddressString")
		End Set
	End Property

	Private m_stateFull As String = String.Empty
	''' <summary>
	''' Unlike the other address parts, its setter raises no AddressString change, since none of the
	''' composed address strings read stateFull.
	''' </summary>
	Public Property stateFull() As String
		Get
			Return m_stateFull
		End Get
		Set(ByVal value As String)
			m_stateFull = value
			Me.NotifyPropertyChanged("stateFull")
		End Set
	End Property

	Private m_zip As String = String.Empty
	Public Property zip() As String
		Get
			Return m_zip
		End Get
		Set(ByVal value As String)
			m_zip = value
			Me.NotifyPropertyChanged("zip")
			Me.NotifyPropertyChanged("AddressString")
		End Set
	End Property

	Private m_phone As String = String.Empty
	Public Property phone() As String
		Get
			Return m_phone
		End Get
		Set(ByVal value As String)
			m_phone = value
			Me.NotifyPropertyChanged("phone")
		End Set
	End Property

	Private m_status As String = String.Empty
	Public Property status() As String
		Get
			Return m_status
		End Get
		Set(ByVal value As String)
			m_status = value
			Me.NotifyPropertyChanged("status")
		End Set
	End Property

	''' <summary>
	''' Joins the non-empty parts in the order address1, address2, city, state, zip and skips
	''' blanks. A comma separates parts, except that zip takes a space. Example: address1 "A1",
	''' address2 empty, city "C", state "S", zip "Z" gives "A1, C, S Z". With only zip set it gives
	''' "Z", because no separator is written while the builder is still empty.
	''' </summary>
	Public ReadOnly Property AddressString() As String
		Get
			Dim tmp As New StringBuilder

			If Not String.IsNullOrEmpty(address1) Then tmp.Append(address1)
			If Not String.IsNullOrEmpty(address2) Then
				If tmp.Length > 0 Then tmp.Append(", ")
				tmp.Append(address2)
			End If
			If Not String.IsNullOrEmpty(city) Then
				If tmp.Length > 0 Then tmp.Append(", ")
				tmp.Append(city)
			End If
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
	''' The separator is added only when address1 produced text and address2 is non-empty. So "A1"
	''' with "" gives "A1", and "" with "A2" gives "A2". Reading address2.Length requires address2
	''' to be non-null.
	''' </summary>
	Public ReadOnly Property StreetAddress() As String
		Get
			Dim tmp As New StringBuilder
			tmp.Append(address1)
			If tmp.Length > 0 AndAlso address2.Length > 0 Then tmp.Append(", ")
			tmp.Append(address2)
			Return tmp.ToString
		End Get
	End Property

	''' <summary>
	''' Builds a multi-line block with vbVerticalTab as the line break. Each street line gets its
	''' own line, then city, state and zip share a line. State follows city after ", ", or starts a
	''' new line if city is empty. Zip follows a space when city or state is set, otherwise it
	''' starts a new line. Example: address1 "A1", city empty, state "S", zip "Z" gives "A1", a
	''' vertical tab, then "S Z".
	''' </summary>
	Public ReadOnly Property AddressBlock() As String
		Get
			Dim tmp As New StringBuilder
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
				If Not String.IsNullOrEmpty(city) Then tmp.Append(", ") Else If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append(state)
			End If
			If Not String.IsNullOrEmpty(zip) Then
				If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then tmp.Append(" ") Else If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append(zip)
			End If
			Return tmp.ToString
		End Get
	End Property

	''' <summary>
	''' Uses the same separators as the tail of AddressString. Example: city "C" and zip "Z" with no
	''' state gives "C Z", because the space is written only once the builder already holds text.
	''' </summary>
	Public ReadOnly Property CityStateZip() As String
		Get
			Dim tmp As New StringBuilder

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

#End Region
#Region "        TPA Info"

	''' <summary>
	''' Start of the second contact block. These values are saved to the TPA columns and are only
	''' read by the Attorney-prefixed composing properties and the two queries.
	''' </summary>
	Private m_aFullName As String = String.Empty
	Public Property aFullName() As String
		Get
			Return m_aFullName
		End Get
		Set(ByVal value As String)
			m_aFullName = value
			Me.NotifyPropertyChanged("aFullName")
		End Set
	End Property

	Private m_aBBONum As String = String.Empty
	Public Property aBBONum() As String
		Get
			Return m_aBBONum
		End Get
		Set(ByVal value As String)
			m_aBBONum = value
			Me.NotifyPropertyChanged("aBBONum")
		End Set
	End Property

	Private m_aFirm As String = String.Empty
	Public Property aFirm() As String
		Get
			Return m_aFirm
		End Get
		Set(ByVal value As String)
			m_aFirm = value
			Me.NotifyPropertyChanged("aFirm")
		End Set
	End Property

	Private m_aAddress1 As String = String.Empty
	Public Property aAddress1() As String
		Get
			Return m_aAddress1
		End Get
		Set(ByVal value As String)
			m_aAddress1 = value
			Me.NotifyPropertyChanged("aAddress1")
		End Set
	End Property

	Private m_aAddress2 As String = String.Empty
	Public Property aAddress2() As String
		Get
			Return m_aAddress2
		End Get
		Set(ByVal value As String)
			m_aAddress2 = value
			Me.NotifyPropertyChanged("aAddress2")
		End Set
	End Property

	Private m_aCity As String = String.Empty
	Public Property aCity() As String
		Get
			Return m_aCity
		End Get
		Set(ByVal value As String)
			m_aCity = value
			Me.NotifyPropertyChanged("aCity")
		End Set
	End Property

	Private m_aState As String = String.Empty
	Public Property aState() As String
		Get
			Return m_aState
		End Get
		Set(ByVal value As String)
			m_aState = value
			Me.NotifyPropertyChanged("aState")
		End Set
	End Property

	Private m_aStateFull As String = String.Empty
	Public Property aStateFull() As String
		Get
			Return m_aStateFull
		End Get
		Set(ByVal value As String)
			m_aStateFull = value
			Me.NotifyPropertyChanged("aStateFull")
		End Set
	End Property

	Private m_aZip As String = String.Empty
	Public Property aZip() As String
		Get
			Return m_aZip
		End Get
		Set(ByVal value As String)
			m_aZip = value
			Me.NotifyPropertyChanged("aZip")
		End Set
	End Property

	Private m_aPhone As String = String.Empty
	Public Property aPhone() As String
		Get
			Return m_aPhone
		End Get
		Set(ByVal value As String)
			m_aPhone = value
			Me.NotifyPropertyChanged("aPhone")
		End Set
	End Property

	Private m_aFax As String = String.Empty
	Public Property aFax() As String
		Get
			Return m_aFax
		End Get
		Set(ByVal value As String)
			m_aFax = value
			Me.NotifyPropertyChanged("aFax")
		End Set
	End Property

	Private m_aEmail As String = String.Empty
	Public Property aEmail() As String
		Get
			Return m_aEmail
		End Get
		Set(ByVal value As String)
			m_aEmail = value
			Me.NotifyPropertyChanged("aEmail")
		End Set
	End Property

	''' <summary>
	''' Applies the same joining rules as AddressString to the a-prefixed address fields. Example:
	''' aAddress1 "A1" and aZip "Z" give "A1 Z".
	''' </summary>
	Public ReadOnly Property AttorneyAddressString() As String
		Get
			Dim tmp As New StringBuilder

			If Not String.IsNullOrEmpty(aAddress1) Then tmp.Append(aAddress1)
			If Not String.IsNullOrEmpty(aAddress2) Then
				If tmp.Length > 0 Then tmp.Append(", ")
				tmp.Append(aAddress2)
			End If
			If Not String.IsNullOrEmpty(aCity) Then
				If tmp.Length > 0 Then tmp.Append(", ")
				tmp.Append(aCity)
			End If
			If Not String.IsNullOrEmpty(aState) Then
				If tmp.Length > 0 Then tmp.Append(", ")
				tmp.Append(aState)
			End If
			If Not String.IsNullOrEmpty(aZip) Then
				If tmp.Length > 0 Then tmp.Append(" ")
				tmp.Append(aZip)
			End If
			Return tmp.ToString
		End Get
	End Property

	''' <summary>
	''' Unlike StreetAddress, it tests aAddress2 with IsNullOrEmpty, so a Nothing second line adds
	''' no separator and no length check is needed.
	''' </summary>
	Public ReadOnly Property AttorneyStreetAddress() As String
		Get
			Dim tmp As New StringBuilder
			tmp.Append(aAddress1)
			If tmp.Length > 0 AndAlso Not String.IsNullOrEmpty(aAddress2) Then tmp.Append(", ")
			tmp.Append(aAddress2)
			Return tmp.ToString
		End Get
	End Property

	''' <summary>
	''' Uses the AddressBlock layout for the a-prefixed address, then appends labelled lines "BBO #
	''' ", "Phone: " and "Email: " for each non-empty value. aFullName, aFirm and aFax are not
	''' included. Example: aCity "C", aState "S", aPhone "P" and nothing else gives "C, S", a
	''' vertical tab, then "Phone: P".
	''' </summary>
	Public ReadOnly Property AttorneyAddressBlock() As String
		Get
			Dim tmp As New StringBuilder

			If Not String.IsNullOrEmpty(aAddress1) Then tmp.Append(aAddress1)
			If Not String.IsNullOrEmpty(aAddress2) Then
				If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append(aAddress2)
			End If
			If Not String.IsNullOrEmpty(aCity) Then
				If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append(aCity)
			End If
			If Not String.IsNullOrEmpty(aState) Then
				If Not String.IsNullOrEmpty(aCity) Then tmp.Append(", ") Else If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append(aState)
			End If
			If Not String.IsNullOrEmpty(aZip) Then
				If Not String.IsNullOrEmpty(aCity) Or Not String.IsNullOrEmpty(aState) Then tmp.Append(" ") Else If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append(aZip)
			End If
			If Not String.IsNullOrEmpty(aBBONum) Then
				If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append("BBO # ")
				tmp.Append(aBBONum)
			End If
			If Not String.IsNullOrEmpty(aPhone) Then
				If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append("Phone: ")
				tmp.Append(aPhone)
			End If
			If Not String.IsNullOrEmpty(aEmail) Then
				If tmp.Length > 0 Then tmp.Append(vbVerticalTab)
				tmp.Append("Email: ")
				tmp.Append(aEmail)
			End If
			Return tmp.ToString
		End Get
	End Property

	''' <summary>
	''' Counterpart of CityStateZip for the a-prefixed fields, with the same comma and space
	''' placement.
	''' </summary>
	Public ReadOnly Property AttorneyCityStateZip() As String
		Get
			Dim tmp As New StringBuilder

			If Not String.IsNullOrEmpty(aCity) Then tmp.Append(aCity)
			If Not String.IsNullOrEmpty(aState) Then
				If tmp.Length > 0 Then tmp.Append(", ")
				tmp.Append(aState)
			End If
			If Not String.IsNullOrEmpty(aZip) Then
				If tmp.Length > 0 Then tmp.Append(" ")
				tmp.Append(aZip)
			End If
			Return tmp.ToString
		End Get
	End Property

#End Region

#End Region
	'Copy
	Public Function ShallowCopy() As ThirdParty
		' MemberwiseClone copies every field, including hasChanged and the PropertyChanged
		' delegate. Handlers attached to this object are therefore also attached to the copy.
		Return CType(Me.MemberwiseClone, ThirdParty)
	End Function
	'Equals
	Public Overrides Function Equals(obj As Object) As Boolean     'Override Object.Equals
		'Check for null values and compare run-time types.
		If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then
			Return False
		Else
			Dim thisType As Type = Me.GetType
			Dim compareType As Type = obj.GetType

			' Unequal hash codes rule out equality early. GetHashCode covers only id, name and the
			' address and phone fields, so objects that differ only in status or a-prefixed fields
			' pass this check and are told apart by the property loop below.
			If Not Me.GetHashCode.Equals(obj.GetHashCode) Then Return False

			'Spin through the properties in the Me object
			' and compare to the equivilant property in the calling object
			Dim properties As PropertyInfo() = thisType.GetProperties(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
			Dim match As Boolean = False
			For Each pi1 As PropertyInfo In properties
				Dim pi2 As PropertyInfo = compareType.GetProperty(pi1.Name)
				Dim left As Object = pi1.GetValue(Me, Nothing)
				Dim right As Object = pi2.GetValue(obj, Nothing)
				' Two Nothing values count as a match, while Nothing against a value does not. The
				' first mismatch returns False at once, so match can only be True when the loop
				' finishes.
				If Not left Is Nothing And Not right Is Nothing Then
					match = left.Equals(right)
				Else
					If left Is Nothing And right Is Nothing Then
						match = True
					Else
						match = False
					End If
				End If
				If Not match Then Return False
			Next

			Return match
		End If
	End Function
	''' <summary>
	''' XORs the hashes of id and the name, address, stateFull and phone strings. Each of these
	''' strings must be non-null or the call throws. Changing any of these fields changes the hash,
	''' so an object should not be changed while it is a key in a hash-based collection.
	''' </summary>
	Public Overrides Function GetHashCode() As Integer
		Return Me.id.GetHashCode Xor Me.name.GetHashCode Xor Me.address1.GetHashCode Xor Me.address2.GetHashCode _
		 Xor Me.city.GetHashCode Xor Me.state.GetHashCode Xor Me.stateFull.GetHashCode Xor Me.zip.GetHashCode Xor Me.phone.GetHashCode
	End Function
	''' <summary>
	''' Returns only name, so any text conversion of the object shows the party's name and nothing
	''' else.
	''' </summary>
	Public Overrides Function ToString() As String
		Return name
	End Function
	'Database Commands
	Public Sub Delete() Implements ICommonDB.Delete
		' Runs a single DELETE keyed on id inside a TransactionScope. A failure is logged and
		' rethrown as a DataException that carries the SQL text, and the throw skips ts.Complete.
		TL2Database.dbConnect()
		Using ts As New Transactions.TransactionScope
			Using comm As DbCommand = TL2Database.NewCommand("DELETE FROM [TPInfo] WHERE id=" & id)
				Try
					comm.ExecuteNonQuery()
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException(My.Application.Info.ProductName & " could not delete this item. " & _
																 "The command was:" & vbCrLf & comm.CommandText & vbCrLf & _
																 "and the error was: " & ex.Message, ex)
				End Try
			End Using
			ts.Complete()
		End Using
		TL2Database.dbDisconnect()
	End Sub
	Public Sub Save() Implements ICommonDB.Save
		'This sub will save the data in one of two ways.  If this is an existing item we'll just update the
		' database.  If id=0, we'll create a new entry in the DB and update the Id on this object
		Dim exists As Boolean

		TL2Database.dbConnect()

		' If the connection did not open, nothing is written and no error is raised. The method
		' only calls dbDisconnect.
		If TL2Database.ConnectionState = ConnectionState.Open Then
			Using ts As New Transactions.TransactionScope
				' Whether to update or insert depends only on a row with this id being present. So
				' repeated Save calls on one object insert the first time, set id, and update
				' afterwards.
				Using comm As DbCommand = TL2Database.NewCommand("SELECT id FROM [TPInfo] WHERE id=" & id)
					Try
						Using RDR As DbDataReader = comm.ExecuteReader
							exists = RDR.HasRows
							RDR.Close()
						End Using

					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
					End Try
				End Using

				If exists Then
					Using comm As DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
						Try
							comm.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. " & _
																		 "The command was:" & vbCrLf & comm.CommandText & vbCrLf & _
																		 "and the error was: " & ex.Message, ex)
						End Try
					End Using
				Else
					Using comm As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
						Try
							comm.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. " & _
																		 "The command was:" & vbCrLf & comm.CommandText & vbCrLf & _
																		 "and the error was: " & ex.Message, ex)
						End Try
					End Using

					' Reads the new key right after the insert, inside the same scope, so id
					' refers to the row just written. A failure here throws before ts.Complete.
					Using comm As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
						Try
							id = CLng(comm.ExecuteScalar)
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
						End Try
					End Using
				End If
				' Reached only when every command succeeded. Any DataException thrown above leaves
				' the scope without Complete.
				ts.Complete()
			End Using
		End If
		TL2Database.dbDisconnect()
	End Sub
	Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
		' Always inserts, whatever id holds, then overwrites id with the new row's key. Afterwards
		' the object refers to the new row, and the row with the old id is left unchanged.
		TL2Database.dbConnect()

		If TL2Database.ConnectionState = ConnectionState.Open Then
			Using ts As New Transactions.TransactionScope

				Using comm As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
					Try
						comm.ExecuteNonQuery()
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException(My.Application.Info.ProductName & " could not save this item. " & _
																 "The command was:" & vbCrLf & comm.CommandText & vbCrLf & _
																 "and the error was: " & ex.Message, ex)
					End Try
				End Using

				Using comm As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
					Try
						id = CLng(comm.ExecuteScalar)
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

	'Notify Property Changed
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	''' <summary>
	''' Raises the event first, then sets hasChanged. Because LoadData fills objects through these
	''' setters, objects returned by GetParty and GetAllPeople also have hasChanged set to True.
	''' </summary>
	Private Sub NotifyPropertyChanged(ByVal propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		hasChanged = True
	End Sub
	'Cast
	Public Function ConvertTo(ByVal theType As System.Type) As Object Implements ICommonParty.ConvertTo
		' For ThirdParty itself this same instance is returned, not a copy.
		If theType Is GetType(ThirdParty) Then Return Me

		' Branches are tested in order, and the first matching type returns a new object. The
		' single name fills both the first-name field and the full-name field of person types.
		' Status and the a-prefixed fields are never carried over.
		If theType Is GetType(Criminal.MA.Person) Then Return New Criminal.MA.Person With {.firstName = name, .nameFML = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .workPhone = phone}

		If theType Is GetType(Divorce.Common.Child) Then Return New Divorce.Common.Child With {.firstName = name, .fullName = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip}

		If theType Is GetType(Divorce.Common.Party) Then Return New Divorce.Common.Party With {.firstName = name, .fullName = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .phone = phone}

		If theType Is GetType(GenLit.MA.Person) Then Return New GenLit.MA.Person With {.firstName = name, .fml = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .phone = phone}

		If theType Is GetType(PersonalInjury.MA.Person) Then Return New PersonalInjury.MA.Person With {.firstName = name, .fml = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .phone = phone}

		If theType Is GetType(Probate.Common.Person) Then Return New Probate.Common.Person With {.firstName = name, .fml = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .phone = phone}

		If theType Is GetType(RealEstate.Common.Person) Then Return New RealEstate.Common.Person With {.firstName = name, .fml = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .phone = phone}

		If theType Is GetType(Employee) Then Return New Employee With {.firstName = name, .nameFML = name, _
					 .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip, .phone = phone}

		' Organisation-style targets get name, address and phone assigned one property at a time
		' in a With block, and the new object is returned.
		If theType Is GetType(Employer) Then
			Dim tmp As New Employer

			With tmp
				.name = Me.name
				.name = Me.name
				.address1 = Me.address1
				.address2 = Me.address2
				.city = Me.city
				.state = Me.state
				.stateFull = Me.stateFull
				.zip = Me.zip
				.phone = Me.phone
			End With
			Return tmp
		End If

		If theType Is GetType(Insurer) Then
			Dim tmp As New Insurer

			With tmp
				.name = Me.name
				.name = Me.name
				.address1 = Me.address1
				.address2 = Me.address2
				.city = Me.city
				.state = Me.state
				.stateFull = Me.stateFull
				.zip = Me.zip
				.phone = Me.phone
			End With
			Return tmp
		End If

		' Besides the name and address, this branch carries case_id, fixes role to "Third Party",
		' maps phone to work_phone and keeps a reference back to this instance in SourceObject.
		If theType Is GetType(TeldaRia.TLCommon.CommonParty) Then Return New TeldaRia.TLCommon.CommonParty With {.case_id = Me.case_id, _
					 .role = "Third Party", _
					 .firstName = Me.name, _
					  .nameFML = Me.name, .address1 = Me.address1, .address2 = Me.address2, _
					  .city = Me.city, .state = Me.state, _
					  .stateFull = Me.stateFull, .zip = Me.zip, .work_phone = Me.phone, _
					  .SourceObject = Me}

		If theType Is GetType(ThirdPartyInsurer) Then
			Dim tmp As New ThirdPartyInsurer

			With tmp
				.name = Me.name
				.name = Me.name
				.address1 = Me.address1
				.address2 = Me.address2
				.city = Me.city
				.state = Me.state
				.stateFull = Me.stateFull
				.zip = Me.zip
				.phone = Me.phone
			End With
			Return tmp
		End If

		If theType Is GetType(VocationalRehabilitation) Then
			Dim tmp As New VocationalRehabilitation

			With tmp
				.name = Me.name
				.name = Me.name
				.address1 = Me.address1
				.address2 = Me.address2
				.city = Me.city
				.state = Me.state
				.stateFull = Me.stateFull
				.zip = Me.zip
				.phone = Me.phone
			End With
			Return tmp
		End If

		' ConsultationData receives only the name.
		If theType Is GetType(ConsultationData) Then Return New ConsultationData With {.name = Me.name}

		If theType Is GetType(Corporate.MA.Party) Then Return New Corporate.MA.Party With {.fullName = name, .address1 = address1, .address2 = address2, _
					 .city = city, .state = state, _
					 .stateFull = stateFull, .zip = zip}

		' Any type not matched above raises InvalidCastException naming both types.
		Throw New InvalidCastException("Object of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
	End Function
	''' <summary>
	''' Lists 22 columns and 22 values in matching order, so a new field needs a column name and a
	''' value at the same position. id is left out so the database assigns it. case_id is written
	''' unquoted as a number, and every string goes through TL2Database.QuoteStringSQL.
	''' </summary>
	Private Function MakeInsertQuery() As String
		'we'll do the entire query here since the number of columns is relatively small
		Return "INSERT INTO [TPInfo] (case_id, Name, Address1, Address2, City, State, StateFull, Zip, Phone, Status, TPAFullName, TPABBONum, TPAFirm, TPAAddress1, " & _
			"TPAAddress2, TPACity, TPAState, TPAStateFull, TPAZip, TPAPhone, TPAFax, TPAemail) VALUES (" & _
			case_id & ", " & _
			TL2Database.QuoteStringSQL(name) & ", " & _
			TL2Database.QuoteStringSQL(address1) & ", " & _
			TL2Database.QuoteStringSQL(address2) & ", " & _
			TL2Database.QuoteStringSQL(city) & ", " & _
			TL2Database.QuoteStringSQL(state) & ", " & _
			TL2Database.QuoteStringSQL(stateFull) & ", " & _
			TL2Database.QuoteStringSQL(zip) & ", " & _
			TL2Database.QuoteStringSQL(phone) & ", " & _
			TL2Database.QuoteStringSQL(status) & ", " & _
			TL2Database.QuoteStringSQL(aFullName) & ", " & _
			TL2Database.QuoteStringSQL(aBBONum) & ", " & _
			TL2Database.QuoteStringSQL(aFirm) & ", " & _
			TL2Database.QuoteStringSQL(aAddress1) & ", " & _
			TL2Database.QuoteStringSQL(aAddress2) & ", " & _
			TL2Database.QuoteStringSQL(aCity) & ", " & _
			TL2Database.QuoteStringSQL(aState) & ", " & _
			TL2Database.QuoteStringSQL(aStateFull) & ", " & _
			TL2Database.QuoteStringSQL(aZip) & ", " & _
			TL2Database.QuoteStringSQL(aPhone) & ", " & _
			TL2Database.QuoteStringSQL(aFax) & ", " & _
			TL2Database.QuoteStringSQL(aEmail) & ")"

	End Function
	Private Function MakeUpdateQuery() As String

		' Writes the same 22 columns as MakeInsertQuery and selects the row by id. The column
		' names must stay in step with the names LoadData reads.
		Return "UPDATE [TPInfo] SET case_id=" & case_id & ", " & _
						"Name=" & TL2Database.QuoteStringSQL(name) & ", " & _
						"Address1=" & TL2Database.QuoteStringSQL(address1) & ", " & _
						"Address2=" & TL2Database.QuoteStringSQL(address2) & ", " & _
						"City=" & TL2Database.QuoteStringSQL(city) & ", " & _
						"State=" & TL2Database.QuoteStringSQL(state) & ", " & _
						"StateFull=" & TL2Database.QuoteStringSQL(stateFull) & ", " & _
						"Zip=" & TL2Database.QuoteStringSQL(zip) & ", " & _
						"Phone=" & TL2Database.QuoteStringSQL(phone) & ", " & _
						"Status=" & TL2Database.QuoteStringSQL(status) & ", " & _
						"TPAFullName=" & TL2Database.QuoteStringSQL(aFullName) & ", " & _
						"TPABBONum=" & TL2Database.QuoteStringSQL(aBBONum) & ", " & _
						"TPAFirm=" & TL2Database.QuoteStringSQL(aFirm) & ", " & _
						"TPAAddress1=" & TL2Database.QuoteStringSQL(aAddress1) & ", " & _
						"TPAAddress2=" & TL2Database.QuoteStringSQL(aAddress2) & ", " & _
						"TPACity=" & TL2Database.QuoteStringSQL(aCity) & ", " & _
						"TPAState=" & TL2Database.QuoteStringSQL(aState) & ", " & _
						"TPAStateFull=" & TL2Database.QuoteStringSQL(aStateFull) & ", " & _
						"TPAZip=" & TL2Database.QuoteStringSQL(aZip) & ", " & _
						"TPAPhone=" & TL2Database.QuoteStringSQL(aPhone) & ", " & _
						"TPAFax=" & TL2Database.QuoteStringSQL(aFax) & ", " & _
						"TPAemail=" & TL2Database.QuoteStringSQL(aEmail) & _
						" WHERE id=" & id
	End Function
	'Data Access
	Private Shared Function LoadData(ByRef theData As DbDataReader) As ThirdParty
		' Expects a reader already positioned on a row by Read, and never advances it. Columns
		' holding DBNull are skipped, leaving the defaults of 0 and String.Empty. Every column
		' named below must be present in the result set, since reading by name needs the column to
		' exist.
		Dim p As New ThirdParty

		With p
			If Not IsDBNull(theData("id")) Then .id = CType(theData("id"), Int64)
			' case_id must also pass IsNumeric, so a non-numeric stored value leaves it at 0
			' instead of reaching CInt.
			If Not IsDBNull(theData("case_id")) AndAlso IsNumeric(theData("case_id")) Then .case_id = CInt(theData("case_id"))
			If Not IsDBNull(theData("Name")) Then .name = CStr(theData("Name"))
			If Not IsDBNull(theData("Address1")) Then .address1 = CStr(theData("Address1"))
			If Not IsDBNull(theData("Address2")) Then .address2 = CStr(theData("Address2"))
			If Not IsDBNull(theData("City")) Then .city = CStr(theData("City"))
			If Not IsDBNull(theData("State")) Then .state = CStr(theData("State"))
			If Not IsDBNull(theData("StateFull")) Then .stateFull = CStr(theData("StateFull"))
			If Not IsDBNull(theData("Zip")) Then .zip = CStr(theData("Zip"))
			If Not IsDBNull(theData("Phone")) Then .phone = CStr(theData("Phone"))
			If Not IsDBNull(theData("Status")) Then .status = CStr(theData("Status"))
			If Not IsDBNull(theData("TPAFullName")) Then .aFullName = CStr(theData("TPAFullName"))
			If Not IsDBNull(theData("TPABBONum")) Then .aBBONum = CStr(theData("TPABBONum"))
			If Not IsDBNull(theData("TPAFirm")) Then .aFirm = CStr(theData("TPAFirm"))
			If Not IsDBNull(theData("TPAAddress1")) Then .aAddress1 = CStr(theData("TPAAddress1"))
			If Not IsDBNull(theData("TPAAddress2")) Then .aAddress2 = CStr(theData("TPAAddress2"))
			If Not IsDBNull(theData("TPACity")) Then .aCity = CStr(theData("TPACity"))
			If Not IsDBNull(theData("TPAState")) Then .aState = CStr(theData("TPAState"))
			If Not IsDBNull(theData("TPAStateFull")) Then .aStateFull = CStr(theData("TPAStateFull"))
			If Not IsDBNull(theData("TPAZip")) Then .aZip = CStr(theData("TPAZip"))
			If Not IsDBNull(theData("TPAPhone")) Then .aPhone = CStr(theData("TPAPhone"))
			If Not IsDBNull(theData("TPAFax")) Then .aFax = CStr(theData("TPAFax"))
			If Not IsDBNull(theData("TPAemail")) Then .aEmail = CStr(theData("TPAemail"))
		End With

		Return p
	End Function
	Public Shared Function GetParty(ByVal theID As String) As ThirdParty
		Dim itm As New ThirdParty

		' An empty or non-numeric id returns a blank ThirdParty with id 0 without touching the
		' database. The same blank object is returned when no row matches or the connection is not
		' open, and Save would insert such an object as a new row.
		If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return itm
		TL2Database.dbConnect()
		If TL2Database.ConnectionState = ConnectionState.Open Then
			Using comm As DbCommand = TL2Database.NewCommand("SELECT * FROM [TPInfo] WHERE id=" & theID)
				Try
					Using RDR As DbDataReader = comm.ExecuteReader
						If RDR.HasRows Then
							' Only the first row of the result is loaded.
							RDR.Read()
							itm = LoadData(RDR)
						End If
						RDR.Close()
					End Using

				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException("Error getting Third Party: " & ex.Message, ex)
				End Try
			End Using
		End If
		TL2Database.dbDisconnect()
		Return itm
	End Function
	Public Shared Function GetAllPeople() As ArrayList
		' Returns an untyped ArrayList whose items are ThirdParty objects, in the order the
		' database returns them. It is empty when no row qualifies or the connection did not open.
		Dim lst As New ArrayList
		TL2Database.dbConnect()
		If TL2Database.ConnectionState = ConnectionState.Open Then
			' Rows whose Name is empty are left out, because LEN is evaluated by the database.
			Using comm As DbCommand = TL2Database.NewCommand("SELECT * FROM [TPInfo] WHERE LEN(Name) > 0")
				Try
					Using RDR As DbDataReader = comm.ExecuteReader
						If RDR.HasRows Then
							Do While RDR.Read
								Dim p As ThirdParty = LoadData(RDR)
								lst.Add(p)
							Loop
						End If
						RDR.Close()
					End Using

				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException("Error getting party: " & ex.Message, ex)
				End Try
			End Using
		End If
		TL2Database.dbDisconnect()
		Return lst
	End Function

End Class
End Namespace
