' Holds one attorney record from the crAttorneys table and keeps the change flag that the callers
' use to decide whether to save. Every property setter funnels through NotifyPropertyChanged,
' which raises PropertyChanged and sets hasChanged, while LoadData and the save methods reset that
' flag afterwards. The shared GetAttorney and GetAttorneys methods read rows through LoadData.
' Save, SaveAsNew and Delete each open the shared connection, do their work inside a
' TransactionScope, and disconnect. The read-only formatting properties build display strings from
' the address fields, and ConvertTo maps the record onto attorney types used elsewhere in the
' program.
Imports System.Data.Common
Imports System.ComponentModel
Imports System.Text
Imports TeldaRia.TLCommon

Namespace Criminal.MA
Public Class Attorney
	Implements ICommonDB
	Implements INotifyPropertyChanged
	Implements ICommonAttorney

	''' <summary>
	''' Backing field for hasChanged; NotifyPropertyChanged sets it to True, and LoadData, Save and
	''' SaveAsNew set it back to False.
	''' </summary>
	Private m_hasChanged As Boolean
	Private m_id As Long
	Private m_client_id As Integer
	Private m_bbo As String = String.Empty
	''' <summary>
	''' Stored full name; the nameFML getter overwrites it whenever any of the first, middle or last
	''' name is non-empty.
	''' </summary>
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
	Private m_cRef As String = String.Empty
	Private m_caseRef As String = String.Empty
	Private m_side As String = String.Empty
	Private m_title As String = String.Empty

	''' <summary>
	''' Whether this object has changed since the last query or save.
	''' </summary>
	''' <remarks>Should be set to False after querying the database or saving a particular object,
	''' and should trigger change to True when any property is changed.</remarks>
	Public Property hasChanged As Boolean
		Get
			Return m_hasChanged
		End Get
		Set(ByVal value As Boolean)
			' No PropertyChanged is raised here, so NotifyPropertyChanged can set this flag
			' without recursing.
			m_hasChanged = value
		End Set
	End Property

	''' <summary>
	''' Unique ID for this PartyAttorney
	''' </summary>
	Public Property id As Long
		Get
			Return m_id
		End Get
		Set(ByVal value As Long)
			m_id = value
			Me.NotifyPropertyChanged("id")
		End Set
	End Property
	''' <summary>
	''' ID of the client to whom the attorney belongs
	''' </summary>
	Public Property client_id As Integer
		Get
			Return m_client_id
		End Get
		Set(ByVal value As Integer)
			m_client_id = value
			Me.NotifyPropertyChanged("client_id")
		End Set
	End Property
	Public Property bbo As String
		Get
			Return m_bbo
		End Get
		Set(ByVal value As String)
			m_bbo = value
			Me.NotifyPropertyChanged("bbo")
		End Set
	End Property
	Public Property nameFML As String
		Get
			' The result comes from the three name parts when any of them is non-empty; otherwise
			' the stored value is kept, such as a name loaded only into the namefml column.
			Dim nameOut As String = String.Empty

			' A Nothing part is replaced through its setter, which raises PropertyChanged and sets
			' hasChanged, so merely reading nameFML can mark the object as changed.
			If Object.ReferenceEquals(firstName, Nothing) Then firstName = String.Empty
			If Object.ReferenceEquals(middleName, Nothing) Then middleName = String.Empty
			If Object.ReferenceEquals(lastName, Nothing) Then lastName = String.Empty

			If firstName.Length = 0 And middleName.Length = 0 And lastName.Length = 0 Then
				If m_nameFML.Length > 0 Then
					nameOut = m_nameFML
				Else
					nameOut = String.Empty
				End If
			Else
				' Non-empty parts are joined with single spaces and empty parts are skipped; for
				' example, first "F", middle "", last "L" gives "F L", not "F  L".
				nameOut = String.Empty
				If firstName.Length > 0 Then
					nameOut = firstName
				End If

				If middleName.Length > 0 Then
					If nameOut.Length > 0 Then
						nameOut += " " & middleName
					Else
						nameOut = middleName
					End If
				End If

				If lastName.Length > 0 Then
					If nameOut.Length > 0 Then
						nameOut += " " & lastName
					Else
						nameOut = lastName
					End If
				End If
			End If

			' The rebuilt name is cached silently, with no PropertyChanged event and no change to
			' hasChanged.
			If nameOut <> m_nameFML Then
				m_nameFML = nameOut
			End If

			Return m_nameFML
		End Get
		Set(ByVal value As String)
			m_nameFML = value
			Me.NotifyPropertyChanged("nameFML")
		End Set
	End Property
	''' <summary>
	''' The full first name of the PartyAttorney.
	''' </summary>
	Public Property firstName As String
		Get
			Return m_firstName
		End Get
		Set(ByVal value As String)
			m_firstName = value
			Me.NotifyPropertyChanged("firstName")
		End Set
	End Property
	''' <summary>
	''' The middle name or initial of the PartyAttorney
	''' </summary>
	Public Property middleName As String
		Get
			Return m_middleName
		End Get
		Set(ByVal value As String)
			m_middleName = value
			Me.NotifyPropertyChanged("middleName")
		End Set
	End Property
	''' <summary>
	''' The last name of the PartyAttorney.
	''' </summary>
	Public Property lastName As String
		Get
			Return m_lastName
		End Get
		Set(ByVal value As String)
			m_lastName = value
			Me.NotifyPropertyChanged("lastName")
		End Set
	End Property
	Public Property firmName As String
		Get
			Return m_firmName
		End Get
		Set(ByVal value As String)
			m_firmName = value
			Me.NotifyPropertyChanged("firmName")
		End Set
	End Property
	''' <summary>
	''' The first line of the street address of the PartyAttorney.
	''' </summary>
	Public Property address1 As String
		Get
			Return m_address1
		End Get
		Set(ByVal value As String)
			m_address1 = value
			Me.NotifyPropertyChanged("address1")
		End Set
	End Property
	''' <summary>
	''' The second line of the street address of the PartyAttorney.
	''' </summary>
	Public Property address2 As String
		Get
			Return m_address2
		End Get
		Set(ByVal value As String)
			m_address2 = value
			Me.NotifyPropertyChanged("address2")
		End Set
	End Property
	''' <summary>
	''' The city name of the PartyAttorney address.
	''' </summary>
	Public Property city As String
		Get
			Return m_city
		End Get
		Set(ByVal value As String)
			m_city = value
			Me.NotifyPropertyChanged("city")
		End Set
	End Property
	''' <summary>
	''' The state of the PartyAttorney's address, abbreviated.
	''' </summary>
	Public Property state As String
		Get
			Return m_state
		End Get
		Set(ByVal value As String)
			m_state = value
			Me.NotifyPropertyChanged("state")
		End Set
	End Property
	''' <summary>
	''' The full state of the PartyAttorney's address, unabbreviated.
	''' </summary>
	Public Property stateFull As String
		Get
			Return m_stateFull
		End Get
		Set(ByVal value As String)
			m_stateFull = value
			Me.NotifyPropertyChanged("stateFull")
		End Set
	End Property
	''' <summary>
	''' The ZIP code of the PartyAttorney's address.
	''' </summary>
	Public Property zip As String
		Get
			Return m_zip
		End Get
		Set(ByVal value As String)
			m_zip = value
			Me.NotifyPropertyChanged("zip")
		End Set
	End Property
	''' <summary>
	''' The telephone number of the PartyAttorney.
	''' </summary>
	Public Property phone As String
		Get
			Return m_phone
		End Get
		Set(ByVal value As String)
			m_phone = value
			Me.NotifyPropertyChanged("phone")
		End Set
	End Property
	''' <summary>
	''' The fax number of the PartyAttorney
	''' </summary>
	Public Property fax As String
		Get
			Return m_fax
		End Get
		Set(ByVal value As String)
			m_fax = value
			Me.NotifyPropertyChanged("fax")
		End Set
	End Property
	''' <summary>
	''' The email address of the PartyAttorney
	''' </summary>
	Public Property email As String
		Get
			Return m_email
		End Get
		Set(ByVal value As String)
			m_email = value
			Me.NotifyPropertyChanged("email")
		End Set
	End Property
	Public Property cRef As String
		Get
			Return m_cRef
		End Get
		Set(ByVal value As String)
			m_cRef = value
			Me.NotifyPropertyChanged("cRef")
		End Set
	End Property
	Public Property caseRef As String
		Get
			Return m_caseRef
		End Get
		Set(ByVal value As String)
			m_caseRef = value
			Me.NotifyPropertyChanged("caseRef")
		End Set
	End Property
	Public Property side As String
		Get
			Return m_side
		End Get
		Set(ByVal value As String)
			m_side = value
			Me.NotifyPropertyChanged("side")
		End Set
	End Property
	Public Property title As String
		Get
			Return m_title
		End Get
		Set(ByVal value As String)
			m_title = value
			Me.NotifyPropertyChanged("title")
		End Set
	End Property

	''' <summary>
	''' Formatted full address in one long line. Useful when displaying a brief list of parties.
	''' </summary>
	Public ReadOnly Property AddressString As String
		Get
			' Non-empty pieces are joined with ", " except the ZIP, which follows a single space;
			' for example, "1 Main St", "", "Boston", "MA", "02108" gives "1 Main St, Boston, MA
			' 02108".
			Dim theRet As New StringBuilder
			If Not String.IsNullOrEmpty(address1) Then
				theRet.Append(address1)
			End If
			If Not String.IsNullOrEmpty(address2) Then
				If theRet.Length > 0 Then
					theRet.Append(", ")
				End If
				theRet.Append(address2)
			End If
			If Not String.IsNullOrEmpty(city) Then
				If theRet.Length > 0 Then
					theRet.Append(", ")
				End If
				theRet.Append(city)
			End If
			If Not String.IsNullOrEmpty(state) Then
				If theRet.Length > 0 Then
					theRet.Append(", ")
				End If
				theRet.Append(state)
			End If
			If Not String.IsNullOrEmpty(zip) Then
				If theRet.Length > 0 Then
					theRet.Append(" ")
				End If
				theRet.Append(zip)
			End If
			Return theRet.ToString
		End Get
	End Property
	''' <summary>
	''' Formatted full address in label format.
	''' </summary>
	Public ReadOnly Property [AddressBlock] As String
		Get
			' Lines are separated by character code 11, a vertical tab. The city, state and ZIP
			' stay on one line when present, e.g. "1 Main St" VT "Boston, MA 02108".
			Dim theRet As New StringBuilder
			If Not String.IsNullOrEmpty(address1) Then
				theRet.Append(address1)
			End If
			If Not String.IsNullOrEmpty(address2) Then
				If theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(address2)
			End If
			If Not String.IsNullOrEmpty(city) Then
				If theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(city)
			End If
			' With no city, the state starts a new line if anything precedes it; with a city, it
			' follows ", " on the city line.
			If Not String.IsNullOrEmpty(state) Then
				If Not String.IsNullOrEmpty(city) Then
					theRet.Append(", ")
				ElseIf theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(state)
			End If
			If Not String.IsNullOrEmpty(zip) Then
				' The ZIP joins the city/state line after a space when either exists; otherwise it
				' starts its own line.
				If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
					theRet.Append(" ")
				ElseIf theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(zip)
			End If
			Return theRet.ToString
		End Get
	End Property
	''' <summary>
	''' Formatted attorney block for use on court pleadings.
	''' </summary>
	Public ReadOnly Property AttorneyAddressBlock As String
		Get
			' Same layout as AddressBlock, preceded by the firm name and followed by labelled BBO,
			' phone and email lines, each separated by character code 11 and each only when
			' non-empty.
			Dim theRet As New StringBuilder
			If Not String.IsNullOrEmpty(firmName) Then
				theRet.Append(firmName)
			End If
			If Not String.IsNullOrEmpty(address1) Then
				If theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(address1)
			End If
			If Not String.IsNullOrEmpty(address2) Then
				If theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(address2)
			End If
			If Not String.IsNullOrEmpty(city) Then
				If theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(city)
			End If
			If Not String.IsNullOrEmpty(state) Then
				If Not String.IsNullOrEmpty(city) Then
					theRet.Append(", ")
				ElseIf theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(state)
			End If
			If Not String.IsNullOrEmpty(zip) Then
				If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then
					theRet.Append(" ")
				ElseIf theRet.Length > 0 Then
					theRet.Append(Chr(11))
				End If
				theRet.Append(zip)
			End If
			If Not String.IsNullOrEmpty(bbo) Then
				If theRet.Length > 0 Then theRet.Append(Chr(11))
				theRet.Append("BBO # ")
				theRet.Append(bbo)
			End If
			If Not String.IsNullOrEmpty(phone) Then
				If theRet.Length > 0 Then theRet.Append(Chr(11))
				theRet.Append("Phone: ")
				theRet.Append(phone)
			End If
			If Not String.IsNullOrEmpty(email) Then
				If theRet.Length > 0 Then theRet.Append(Chr(11))
				theRet.Append("Email: ")
				theRet.Append(email)
			End If

			Return theRet.ToString
		End Get
	End Property
	''' <summary>
	''' Addresses make multiple lines, so return address1 and address2 together as a street address
	''' </summary>
	Public ReadOnly Property [StreetAddress] As String
		Get
			' address1 is always appended, even when empty, and ", " is added only when both lines
			' are non-empty, so "A" and "" gives "A" and "" and "B" gives "B".
			Dim theRet As New StringBuilder
			theRet.Append(Me.address1)
			If theRet.Length > 0 AndAlso Me.address2.Length > 0 Then
				theRet.Append(", ")
			End If
			theRet.Append(Me.address2)
			Return theRet.ToString
		End Get
	End Property
	''' <summary>
	''' Addresses consist of City, State and ZIP together, which is a common combination to display
	''' </summary>
	Public ReadOnly Property CityStateZip As String
		Get
			' Gives "Boston, MA 02108" when all three are set; a missing city gives "MA 02108",
			' and a missing state gives "Boston 02108".
			Dim theRet As New StringBuilder
			If Not String.IsNullOrEmpty(city) Then
				theRet.Append(city)
			End If
			If Not String.IsNullOrEmpty(state) Then
				If theRet.Length > 0 Then theRet.Append(", ")
				theRet.Append(state)
			End If
			If Not String.IsNullOrEmpty(zip) Then
				If theRet.Length > 0 Then theRet.Append(" ")
				theRet.Append(zip)
			End If
			Return theRet.ToString
		End Get
	End Property

	''' <summary>
	''' MemberwiseClone copies every field, including the hasChanged flag and the PropertyChanged
	''' handler list, so the copy notifies the same subscribers.
	''' </summary>
	Public Function ShallowCopy() As Attorney
		Return MemberwiseClone()
	End Function

	''' <summary>
	''' Equality needs the same runtime type, the same hash code and equal values in every public
	''' instance property declared on this class. Those properties include hasChanged and the
	''' computed address strings, so two records with identical data but different change flags
	''' compare unequal.
	''' </summary>
	Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
		'Check for null
		If (obj Is Nothing) OrElse (Not Me.GetType() Is obj.GetType()) Then
			Return False
		End If

		' If the Hashcode excludes the object - and it will very likely differ - then they are different
		Dim ret As Integer
		' The hash mixes id, nameFML and bbo, so most objects that differ in one of those are
		' rejected here before the reflection loop runs.
		ret = Me.GetHashCode()
		If Not ret.Equals(obj.GetHashCode) Then Return False

		' Finally check all exposed properties for equality
		' Get public properties
		Dim MyType As Type = Me.GetType
		Dim objType As Type = obj.GetType
		' DeclaredOnly restricts the list to properties declared on Attorney itself, leaving out
		' anything inherited.
		Dim props As Reflection.PropertyInfo() = MyType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)

		'Loop thru each property
		Dim PropertiesEqual As Boolean = False
		For Each prop As Reflection.PropertyInfo In props
			' The earlier type check makes objType the same as MyType, so this lookup finds the
			' matching property.
			Dim myProp As Reflection.PropertyInfo = objType.GetProperty(prop.Name)
			Dim myvalue As Object = prop.GetValue(Me, Nothing)
			Dim yourvalue As Object = myProp.GetValue(obj, Nothing)

			' Values are compared with Equals, and two Nothing values count as equal. The first
			' mismatch stops the loop and makes the result False.
			If Not myvalue Is Nothing And Not yourvalue Is Nothing Then
				'Compare them
				PropertiesEqual = myvalue.Equals(yourvalue)
			ElseIf myvalue Is Nothing And yourvalue Is Nothing Then
				PropertiesEqual = True
			Else
				PropertiesEqual = False
			End If
			If Not PropertiesEqual Then Exit For
		Next
		Return PropertiesEqual
	End Function

	Public Overloads Overrides Function GetHashCode() As Integer
		' XOR of the three hashes; because the nameFML getter rebuilds the name from its parts,
		' changing any name part changes the hash.
		Return Me.id.GetHashCode Xor Me.nameFML.GetHashCode Xor Me.bbo.GetHashCode
	End Function

	''' <summary>
	''' Get descriptive text for this Attorney - use ToString
	''' </summary>
	''' <remarks>Attorney full name</remarks>
	Public Overrides Function ToString() As String
		Return Me.nameFML
	End Function

	''' <summary>
	''' Delete this Attorney object from the database.
	''' </summary>
	Public Sub Delete() Implements ICommonDB.Delete
		' The DELETE runs inside a TransactionScope. If ExecuteNonQuery fails, the error is logged
		' and rethrown as a DataException that carries the command text, Complete is skipped, and
		' the scope rolls back on disposal.
		dbConnect()
		Using theTransaction As New Transactions.TransactionScope
			Using theCommand As DbCommand = NewCommand("DELETE FROM [crAttorneys] WHERE id=" & Me.id)
				Try
					theCommand.ExecuteNonQuery()
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
				End Try
			End Using
			theTransaction.Complete()
		End Using	' dbTransaction
		dbDisconnect()
	End Sub
	''' <summary>
	''' Save this Attorney object to the database.
	''' </summary>
	Public Sub Save() Implements ICommonDB.Save
		dbConnect()
		' ConnectionState is checked after dbConnect; if the connection did not open, nothing is
		' written and hasChanged keeps its current value.
		If ConnectionState = ConnectionState.Open Then
			Using theTransaction As New Transactions.TransactionScope
				Dim IsNew As Boolean
				' This SELECT only tests whether a row with this id already exists, and it runs
				' before either write inside the same transaction.
				Using theCommand As DbCommand = NewCommand("SELECT id FROM [crAttorneys] WHERE id=" & Me.id)
					Try
						Using checkReader As DbDataReader = theCommand.ExecuteReader
							' IsNew is True when that row exists, which sends control to the
							' UPDATE branch; when no row is found, the INSERT branch runs.
							IsNew = checkReader.HasRows()
							checkReader.Close()
						End Using
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
					End Try
				End Using	' theCommand
				If IsNew Then
					'This is an existing object in the database.  Refresh it.
					Using theCommand As DbCommand = NewCommand(MakeUpdateQuery())
						Try
							theCommand.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
						End Try	' theCommand
					End Using
				Else
					'This is a new object -- insert it into the database
					Using theCommand As DbCommand = NewCommand(MakeInsertQuery())
						Try
							theCommand.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
						End Try	' theCommand
					End Using
					'Get the ID of the item we just inserted.
					Using theCommand As DbCommand = NewCommand(TL2Database.GetLastRowIDQueryText)
						Try
							Me.id = theCommand.ExecuteScalar
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New Data.DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
						End Try
					End Using	'theCommand
				End If	' IsNew	
				theTransaction.Complete()
			End Using	' dbTransaction
			' The flag is cleared only after the transaction has completed. Any exception above
			' propagates before this line, so a failed save leaves hasChanged True.
			Me.hasChanged = False
		End If	' dbConnect
		dbDisconnect()
	End Sub
	''' <summary>
	''' Always inserts a new row, even when this object was loaded from an existing one, and then
	''' switches Me.id to the new row's id. The original row stays untouched, and later saves go to
	''' the copy.
	''' </summary>
	Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
		dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using theTransaction As New Transactions.TransactionScope
				'This is a new object -- insert it into the database
				Using theCommand As DbCommand = NewCommand(MakeInsertQuery())
					Try
						theCommand.ExecuteNonQuery()
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
					End Try	' theCommand
				End Using
				'Get the ID of the item we just inserted.
				Using theCommand As DbCommand = NewCommand(TL2Database.GetLastRowIDQueryText)
					Try
						Me.id = theCommand.ExecuteScalar
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New Data.DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
					End Try
				End Using	'theCommand
				theTransaction.Complete()
			End Using	' dbTransaction
			Me.hasChanged = False
		End If	' dbConnect
		dbDisconnect()
	End Sub

	Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	Private Sub NotifyPropertyChanged(ByVal propertyName As String)
		' The event is raised first and the flag set afterwards, so a handler that reads
		' hasChanged during the event still sees the previous value.
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		Me.hasChanged = True
	End Sub

	''' <summary>
	''' Returns Me itself for Attorney and a new object for every other supported type. Any other
	''' type raises an InvalidCastException.
	''' </summary>
	Public Function ConvertTo(theType As Type) As Object Implements ICommonAttorney.ConvertTo
		If theType Is GetType(Criminal.MA.Attorney) Then
			Return Me
		ElseIf theType Is GetType(TeldaRia.TLCommon.CommonAttorney) Then
			Dim theAttorney As New TeldaRia.TLCommon.CommonAttorney
			' caseRef becomes the case id only when it is numeric; otherwise case_id keeps the
			' value CommonAttorney starts with.
			If IsNumeric(Me.caseRef) Then
				theAttorney.case_id = Me.caseRef
			End If
			theAttorney.client_id = Me.client_id
			theAttorney.bbo = Me.bbo
			theAttorney.firstName = Me.firstName
			theAttorney.middleName = Me.middleName
			theAttorney.lastName = Me.lastName
			theAttorney.nameFML = Me.nameFML
			theAttorney.firmName = Me.firmName
			theAttorney.address1 = Me.address1
			theAttorney.address2 = Me.address2
			theAttorney.city = Me.city
			theAttorney.state = Me.state
			theAttorney.stateFull = Me.stateFull
			theAttorney.zip = Me.zip
			theAttorney.phone = Me.phone
			theAttorney.fax = Me.fax
			theAttorney.email = Me.email
			' SourceObject points back to this instance, so the CommonAttorney keeps a link to the
			' record it was built from.
			theAttorney.SourceObject = Me
			Return theAttorney
		ElseIf theType Is GetType(Divorce.Common.OpposingCounsel) Then
			' The other target types receive only the name, firm, BBO, address and contact fields;
			' cRef, caseRef, side, title, id and client_id are not carried over.
			Return New Divorce.Common.OpposingCounsel With {.bboNum = Me.bbo, _
			.fullName = Me.nameFML, _
			.firm = Me.firmName, _
			.address1 = Me.address1, _
			.address2 = Me.address2, _
			.city = Me.city, _
			.state = Me.state, _
			.stateFull = Me.stateFull, _
			.zip = Me.zip, _
			.phone = Me.phone, _
			.fax = Me.fax, _
			.email = Me.email}
		ElseIf theType Is GetType(GenLit.MA.Attorney) Then
			Return New GenLit.MA.Attorney With {.bboNum = Me.bbo, _
			.fullName = Me.nameFML, _
			.firmName = Me.firmName, _
			.address1 = Me.address1, _
			.address2 = Me.address2, _
			.city = Me.city, _
			.state = Me.state, _
			.stateFull = Me.stateFull, _
			.zip = Me.zip, _
			.phone = Me.phone, _
			.fax = Me.fax, _
			.email = Me.email}
		ElseIf theType Is GetType(PersonalInjury.MA.Attorney) Then
			Return New PersonalInjury.MA.Attorney With {.bboNum = Me.bbo, _
			.firstName = Me.firstName, _
			.lastName = Me.lastName, _
			.fullName = Me.nameFML, _
			.firmName = Me.firmName, _
			.address1 = Me.address1, _
			.address2 = Me.address2, _
			.city = Me.city, _
			.state = Me.state, _
			.stateFull = Me.stateFull, _
			.zip = Me.zip, _
			.phone = Me.phone, _
			.fax = Me.fax, _
			.email = Me.email}
		ElseIf theType Is GetType(Probate.Common.Attorney) Then
			Return New Probate.Common.Attorney With {.bboNum = Me.bbo, _
			.fullName = Me.nameFML, _
			.firmName = Me.firmName, _
			.address1 = Me.address1, _
			.address2 = Me.address2, _
			.city = Me.city, _
			.state = Me.state, _
			.stateFull = Me.stateFull, _
			.zip = Me.zip, _
			.phone = Me.phone, _
			.fax = Me.fax, _
			.email = Me.email}
		ElseIf theType Is GetType(RealEstate.Common.Attorney) Then
			Return New RealEstate.Common.Attorney With {.bboNum = Me.bbo, _
			.fullName = Me.nameFML, _
			.firmName = Me.firmName, _
			.address1 = Me.address1, _
			.address2 = Me.address2, _
			.city = Me.city, _
			.state = Me.state, _
			.stateFull = Me.stateFull, _
			.zip = Me.zip, _
			.phone = Me.phone, _
			.fax = Me.fax, _
			.email = Me.email}
		Else
			Throw New InvalidCastException("Attorney of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
		End If
	End Function

	''' <summary>
	''' Column names and values are listed in the same order and must stay paired. id is left out,
	''' and Save and SaveAsNew read it back after the insert. client_id is written as a bare number,
	''' and every string goes through QuoteStringSQL.
	''' </summary>
	Private Function MakeInsertQuery() As String
		Return "INSERT INTO " & "[crAttorneys]" & " (" & _
		 "client_id" & ", " & _
		"bbo" & ", " & _
		"firmname" & ", " & _
		"namefml" & ", " & _
		"firstname" & ", " & _
		"middlename" & ", " & _
		"lastname" & ", " & _
		"address1" & ", " & _
		"address2" & ", " & _
		"city" & ", " & _
		"state" & ", " & _
		"stateFull" & ", " & _
		"zip" & ", " & _
		"phone" & ", " & _
		"fax" & ", " & _
		"email" & ", " & _
		"cRef" & ", " & _
		"caseRef" & ", " & _
		"side" & ", " & _
		"title" & ") VALUES (" & _
		Me.client_id & ", " & _
		QuoteStringSQL(Me.bbo) & ", " & _
		QuoteStringSQL(Me.firmName) & ", " & _
		QuoteStringSQL(Me.nameFML) & ", " & _
		QuoteStringSQL(Me.firstName) & ", " & _
		QuoteStringSQL(Me.middleName) & ", " & _
		QuoteStringSQL(Me.lastName) & ", " & _
		QuoteStringSQL(Me.address1) & ", " & _
		QuoteStringSQL(Me.address2) & ", " & _
		QuoteStringSQL(Me.city) & ", " & _
		QuoteStringSQL(Me.state) & ", " & _
		QuoteStringSQL(Me.stateFull) & ", " & _
		QuoteStringSQL(Me.zip) & ", " & _
		QuoteStringSQL(Me.phone) & ", " & _
		QuoteStringSQL(Me.fax) & ", " & _
		QuoteStringSQL(Me.email) & ", " & _
		QuoteStringSQL(Me.cRef) & ", " & _
		QuoteStringSQL(Me.caseRef) & ", " & _
		QuoteStringSQL(Me.side) & ", " & _
		QuoteStringSQL(Me.title) & ")"
	End Function
	''' <summary>
	''' Writes every column except id, and the WHERE clause limits the update to this object's id.
	''' </summary>
	Private Function MakeUpdateQuery() As String
		Return "UPDATE " & "[crAttorneys]" & " SET " & _
		"client_id" & "=" & Me.client_id & ", " & _
		"bbo" & "=" & QuoteStringSQL(Me.bbo) & ", " & _
		"firmname" & "=" & QuoteStringSQL(Me.firmName) & ", " & _
		"namefml" & "=" & QuoteStringSQL(Me.nameFML) & ", " & _
		"firstname" & "=" & QuoteStringSQL(Me.firstName) & ", " & _
		"middlename" & "=" & QuoteStringSQL(Me.middleName) & ", " & _
		"lastname" & "=" & QuoteStringSQL(Me.lastName) & ", " & _
		"address1" & "=" & QuoteStringSQL(Me.address1) & ", " & _
		"address2" & "=" & QuoteStringSQL(Me.address2) & ", " & _
		"city" & "=" & QuoteStringSQL(Me.city) & ", " & _
		"state" & "=" & QuoteStringSQL(Me.state) & ", " & _
		"stateFull" & "=" & QuoteStringSQL(Me.stateFull) & ", " & _
		"zip" & "=" & QuoteStringSQL(Me.zip) & ", " & _
		"phone" & "=" & QuoteStringSQL(Me.phone) & ", " & _
		"fax" & "=" & QuoteStringSQL(Me.fax) & ", " & _
		"email" & "=" & QuoteStringSQL(Me.email) & ", " & _
		"cRef" & "=" & QuoteStringSQL(Me.cRef) & ", " & _
		"caseRef" & "=" & QuoteStringSQL(Me.caseRef) & ", " & _
		"side" & "=" & QuoteStringSQL(Me.side) & ", " & _
		"title" & "=" & QuoteStringSQL(Me.title) & " WHERE id" & "=" & Me.id
	End Function
	''' <summary>
	''' Values are assigned through the property setters. A freshly loaded record has therefore
	''' already raised PropertyChanged for each non-null column; hasChanged is then reset to False.
	''' </summary>
	Private Shared Function LoadData(ByRef theData As System.Data.Common.DbDataReader) As Attorney
		' The reader must already be positioned on a row; GetAttorney and GetAttorneys call Read
		' before passing it in. DBNull columns are skipped, so those properties keep their
		' empty-string or zero defaults.
		Dim tm As New Attorney
		With tm
			If Not IsDBNull(theData("id")) Then
				.id = theData("id")
			End If
			' client_id is assigned only when the column value is numeric; any other value leaves
			' it at 0.
			If Not IsDBNull(theData("client_id")) AndAlso IsNumeric(theData("client_id")) Then
				.client_id = theData("client_id")
			End If
			If Not IsDBNull(theData("bbo")) Then
				.bbo = theData("bbo")
			End If
			If Not IsDBNull(theData("firmname")) Then
				.firmName = theData("firmname")
			End If
			If Not IsDBNull(theData("namefml")) Then
				' namefml is loaded before the name parts, but the getter rebuilds it from those
				' parts whenever any of them is non-empty, so the stored text shows only for rows
				' whose parts are all empty.
				.nameFML = theData("namefml")
			End If
			If Not IsDBNull(theData("firstname")) Then
				.firstName = theData("firstname")
			End If
			If Not IsDBNull(theData("middlename")) Then
				.middleName = theData("middlename")
			End If
			If Not IsDBNull(theData("lastname")) Then
				.lastName = theData("lastname")
			End If

			If Not IsDBNull(theData("address1")) Then
				.address1 = theData("address1")
			End If
			If Not IsDBNull(theData("address2")) Then
				.address2 = theData("address2")
			End If
			If Not IsDBNull(theData("city")) Then
				.city = theData("city")
			End If
			If Not IsDBNull(theData("state")) Then
				.state = theData("state")
			End If
			If Not IsDBNull(theData("stateFull")) Then
				.stateFull = theData("stateFull")
			End If
			If Not IsDBNull(theData("zip")) Then
				.zip = theData("zip")
			End If

			If Not IsDBNull(theData("phone")) Then
				.phone = theData("phone")
			End If
			If Not IsDBNull(theData("fax")) Then
				.fax = theData("fax")
			End If
			If Not IsDBNull(theData("email")) Then
				.email = theData("email")
			End If

			If Not IsDBNull(theData("cRef")) Then
				.cRef = theData("cRef")
			End If
			If Not IsDBNull(theData("caseRef")) Then
				.caseRef = theData("caseref")
			End If
			If Not IsDBNull(theData("side")) Then
				.side = theData("side")
			End If
			If Not IsDBNull(theData("title")) Then
				.title = theData("title")
			End If
		End With
		' This must come after all the assignments, because each setter sets hasChanged to True.
		tm.hasChanged = False
		Return tm
	End Function
	Public Shared Function GetAttorney(ByVal theID As String) As Attorney
		' A blank Attorney with id 0 is returned when theID is not numeric, when the connection
		' does not open or when no row matches, so callers cannot tell those cases apart from the
		' result alone.
		Dim aReturnItem As New Attorney
		If Not IsNumeric(theID) OrElse theID.Length = 0 Then
			Return aReturnItem
		End If
		TeldaRia.dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using theCommand As DbCommand = NewCommand("SELECT * FROM [crAttorneys] WHERE id=" & theID)
				Try
					Using theData As DbDataReader = theCommand.ExecuteReader()
						If theData.HasRows Then
							' Only the first matching row is read; id should identify a single
							' row.
							theData.Read()
							aReturnItem = LoadData(theData)
						End If
						theData.Close()
					End Using	'theData
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New Data.DataException("Error getting single party:" & ex.Message, ex)
				End Try
			End Using	' theCommand
		End If
		TeldaRia.dbDisconnect()
		Return aReturnItem
	End Function
	Public Shared Function GetAttorneys() As ArrayList
		' Holds one Attorney for each row in the table, with no filter or ordering. The list is
		' returned empty when the connection does not open or the table has no rows.
		Dim returnItems As New ArrayList
		TeldaRia.dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using theCommand As DbCommand = NewCommand("SELECT * FROM [crAttorneys]")
				Try
					Using theData As DbDataReader = theCommand.ExecuteReader()
						If theData.HasRows Then
							Dim newItem As Attorney
							Do While theData.Read()
								' Each row gets a new object from LoadData, so every returned item
								' starts with hasChanged False.
								newItem = LoadData(theData)
								returnItems.Add(newItem)
							Loop
						End If
						theData.Close()
					End Using	' theData
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New Data.DataException("Error getting attorneys:" & ex.Message, ex)
				End Try
			End Using	'theCommand
		End If
		TeldaRia.dbDisconnect()
		Return returnItems
	End Function

End Class
End Namespace
