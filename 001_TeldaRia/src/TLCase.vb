Imports System.Data.Common
Imports System.Transactions
Imports System.Text

''' <summary>
''' Represents one row of the CaseInfo table, with each column held as a property. Rows are loaded
''' through LoadData, and the object writes itself back through Save, SaveAsNew and Delete. Each
''' database method opens the connection with dbConnect and, on its normal path, closes it again
''' with dbDisconnect, so callers do not open or close the connection around these calls.
''' </summary>
Public Class TLCase
	Implements ICommonDB
#Region "Properties"
	''' <summary>
	''' Database key of the row. It stays 0 for a new object until Save inserts it or SaveAsNew
	''' runs; both overwrite it with the id read back after the INSERT. Save tests it to choose
	''' between UPDATE and INSERT, and Delete and the UPDATE statement target the row with this key.
	''' </summary>
	Private m_index As Long
	Private m_aop As String = String.Empty
	Private m_state As String = String.Empty
	''' <summary>
	''' The full-name fields (stateFull, stateOfMarriageFull, marriedStateFull) are stored apart
	''' from their short state fields. Nothing in this class derives one from the other, so both
	''' have to be set.
	''' </summary>
	Private m_stateFull As String = String.Empty
	Private m_caseName As String = String.Empty
	Private m_docketNo As String = String.Empty
	Private m_clientPosition As String = String.Empty
	Private m_nmcPosition As String = String.Empty
	Private m_cityOfMarriage As String = String.Empty
	Private m_stateOfMarriage As String = String.Empty
	Private m_stateOfMarriageFull As String = String.Empty
	Private m_countyOfMarriage As String = String.Empty
	Private m_countryOfmarriage As String = String.Empty
	Private m_dateOfMarriage As String = String.Empty
	''' <summary>
	''' Unlike most string fields, this one and m_yReference have no initializer, so they start as
	''' Nothing rather than an empty string until set or loaded from a non-null column.
	''' </summary>
	Private m_dateOfDivorce As String
	Private m_county As String = String.Empty
	Private m_division As String = String.Empty
	Private m_marriedAddress1 As String = String.Empty
	Private m_marriedAddress2 As String = String.Empty
	Private m_marriedState As String = String.Empty
	Private m_marriedStateFull As String = String.Empty
	Private m_marriedCity As String = String.Empty
	Private m_marriedZip As String = String.Empty
	Private m_marriedCounty As String = String.Empty
	Private m_marriedLastDate As String = String.Empty
	''' <summary>
	''' New cases start active; changing this to False through the active property is what stamps
	''' close_date.
	''' </summary>
	Private m_active As Boolean = True
	Private m_available_offline As Boolean = True
	''' <summary>
	''' Set at construction to today's date with no time part. LoadData replaces it with the stored
	''' value when the column is not null.
	''' </summary>
	Private m_cCreationDate As Date = Date.Today
	''' <summary>
	''' Five of the reference fields (ocReference, aReference, cReference, dReference and
	''' pReference) default to the string "0", while the other lettered references default to empty.
	''' An unsaved case therefore writes "0" into those five columns.
	''' </summary>
	Private m_ocReference As String = "0"
	Private m_aReference As String = "0"
	Private m_bReference As String = String.Empty
	Private m_cReference As String = "0"
	Private m_dReference As String = "0"
	Private m_eReference As String = String.Empty
	Private m_fReference As String = String.Empty
	Private m_gReference As String = String.Empty
	Private m_hReference As String = String.Empty
	Private m_iReference As String = String.Empty
	Private m_jReference As String = String.Empty
	Private m_kReference As String = String.Empty
	Private m_lReference As String = String.Empty
	Private m_mReference As String = String.Empty
	Private m_nReference As String = String.Empty
	Private m_oReference As String = String.Empty
	Private m_pReference As String = "0"
	Private m_qReference As String = String.Empty
	Private m_rReference As String = String.Empty
	Private m_sReference As String = String.Empty
	Private m_tReference As String = String.Empty
	Private m_uReference As String = String.Empty
	Private m_vReference As String = String.Empty
	Private m_wReference As String = String.Empty
	Private m_xReference As String = String.Empty
	Private m_yReference As String
	Private m_zReference As String = String.Empty
	Private m_custom1 As String = String.Empty
	Private m_custom2 As String = String.Empty
	Private m_custom3 As String = String.Empty
	Private m_custom4 As String = String.Empty
	Private m_custom5 As String = String.Empty
	Private m_notes As String = String.Empty
	''' <summary>
	''' Close and service dates are kept as text, not Date. The active setter fills close_date with
	''' CStr(Date.Today), which follows the current culture's short date format.
	''' </summary>
	Private m_close_date As String = String.Empty
	Private m_service_date As String = String.Empty
	Public Property index As Long
		Get
			Return m_index
		End Get
		Set(value As Long)
			m_index = value
		End Set
	End Property

	Public Property aop As String
		Get
			Return m_aop
		End Get
		Set(value As String)
			m_aop = value
		End Set
	End Property

	Public Property state As String
		Get
			Return m_state
		End Get
		Set(value As String)
			m_state = value
		End Set
	End Property

	Public Property stateFull As String
		Get
			Return m_stateFull
		End Get
		Set(value As String)
			m_stateFull = value
		End Set
	End Property

	Public Property caseName As String
		Get
			Return m_caseName
		End Get
		Set(value As String)
			m_caseName = value
		End Set
	End Property

	Public Property docketNo As String
		Get
			Return m_docketNo
		End Get
		Set(value As String)
			m_docketNo = value
		End Set
	End Property

	Public Property clientPosition As String
		Get
			Return m_clientPosition
		End Get
		Set(value As String)
			m_clientPosition = value
		End Set
	End Property

	Public Property nmcPosition As String
		Get
			Return m_nmcPosition
		End Get
		Set(value As String)
			m_nmcPosition = value
		End Set
	End Property

	Public Property cityOfMarriage As String
		Get
			Return m_cityOfMarriage
		End Get
		Set(value As String)
			m_cityOfMarriage = value
		End Set
	End Property

	Public Property stateOfMarriage As String
		Get
			Return m_stateOfMarriage
		End Get
		Set(value As String)
			m_stateOfMarriage = value
		End Set
	End Property

	Public Property stateOfMarriageFull As String
		Get
			Return m_stateOfMarriageFull
		End Get
		Set(value As String)
			m_stateOfMarriageFull = value
		End Set
	End Property

	Public Property countyOfMarriage As String
		Get
			Return m_countyOfMarriage
		End Get
		Set(value As String)
			m_countyOfMarriage = value
		End Set
	End Property

	Public Property countryOfMarriage As String
		Get
			Return m_countryOfmarriage
		End Get
		Set(value As String)
			m_countryOfmarriage = value
		End Set
	End Property

	Public Property dateOfMarriage As String
		Get
			Return m_dateOfMarriage
		End Get
		Set(value As String)
			m_dateOfMarriage = value
		End Set
	End Property

	Public Property dateOfDivorce As String
		Get
			Return m_dateOfDivorce
		End Get
		Set(value As String)
			m_dateOfDivorce = value
		End Set
	End Property

	Public Property county As String
		Get
			Return m_county
		End Get
		Set(value As String)
			m_county = value
		End Set
	End Property

	Public Property division As String
		Get
			Return m_division
		End Get
		Set(value As String)
			m_division = value
		End Set
	End Property

	Public Property marriedAddress1 As String
		Get
			Return m_marriedAddress1
		End Get
		Set(value As String)
			m_marriedAddress1 = value
		End Set
	End Property

	Public Property marriedAddress2 As String
		Get
			Return m_marriedAddress2
		End Get
		Set(value As String)
			m_marriedAddress2 = value
		End Set
	End Property

	Public Property marriedState As String
		Get
			Return m_marriedState
		End Get
		Set(value As String)
			m_marriedState = value
		End Set
	End Property

	Public Property marriedStateFull As String
		Get
			Return m_marriedStateFull
		End Get
		Set(value As String)
			m_marriedStateFull = value
		End Set
	End Property

	Public Property marriedCity As String
		Get
			Return m_marriedCity
		End Get
		Set(value As String)
			m_marriedCity = value
		End Set
	End Property

	Public Property marriedZip As String
		Get
			Return m_marriedZip
		End Get
		Set(value As String)
			m_marriedZip = value
		End Set
	End Property

	Public Property marriedCounty As String
		Get
			Return m_marriedCounty
		End Get
		Set(value As String)
			m_marriedCounty = value
		End Set
	End Property

	Public Property marriedLastDate As String
		Get
			Return m_marriedLastDate
		End Get
		Set(value As String)
			m_marriedLastDate = value
		End Set
	End Property

	Public Property active As Boolean
		Get
			Return m_active
		End Get
		Set(value As Boolean)
			' Only a change from True to False stamps the date, and only if no close date is
			' recorded yet. Example: an active case with an empty close_date that is set to False
			' gets today's date as text. Setting False again, or setting False on a case that
			' already has a close date, keeps the existing value. Setting True again does not
			' clear close_date.
			If m_active And Not value And close_date.Length = 0 Then
				close_date = CStr(Date.Today)
			End If
			m_active = value
		End Set
	End Property

	Public Property available_offline As Boolean
		Get
			Return m_available_offline
		End Get
		Set(value As Boolean)
			m_available_offline = value
		End Set
	End Property

	Public Property cCreationDate As Date
		Get
			Return m_cCreationDate
		End Get
		Set(value As Date)
			m_cCreationDate = value
		End Set
	End Property

	Public Property ocReference As String
		Get
			Return m_ocReference
		End Get
		Set(value As String)
			m_ocReference = value
		End Set
	End Property

	Public Property aReference As String
		Get
			Return m_aReference
		End Get
		Set(value As String)
			m_aReference = value
		End Set
	End Property

	Public Property bReference As String
		Get
			Return m_bReference
		End Get
		Set(value As String)
			m_bReference = value
		End Set
	End Property

	Public Property cReference As String
		Get
			Return m_cReference
		End Get
		Set(value As String)
			m_cReference = value
		End Set
	End Property

	Public Property dReference As String
		Get
			Return m_dReference
		End Get
		Set(value As String)
			m_dReference = value
		End Set
	End Property

	Public Property eReference As String
		Get
			Return m_eReference
		End Get
		Set(value As String)
			m_eReference = value
		End Set
	End Property

	Public Property fReference As String
		Get
			Return m_fReference
		End Get
		Set(value As String)
			m_fReference = value
		End Set
	End Property

	Public Property gReference As String
		Get
			Return m_gReference
		End Get
		Set(value As String)
			m_gReference = value
		End Set
	End Property

	Public Property hReference As String
		Get
			Return m_hReference
		End Get
		Set(value As String)
			m_hReference = value
		End Set
	End Property

	Public Property iReference As String
		Get
			Return m_iReference
		End Get
		Set(value As String)
			m_iReference = value
		End Set
	End Property

	Public Property jReference As String
		Get
			Return m_jReference
		End Get
		Set(value As String)
			m_jReference = value
		End Set
	End Property

	Public Property kReference As String
		Get
			Return m_kReference
		End Get
		Set(value As String)
			m_kReference = value
		End Set
	End Property

	Public Property lReference As String
		Get
			Return m_lReference
		End Get
		Set(value As String)
			m_lReference = value
		End Set
	End Property

	Public Property mReference As String
		Get
			Return m_mReference
		End Get
		Set(value As String)
			m_mReference = value
		End Set
	End Property

	Public Property nReference As String
		Get
			Return m_nReference
		End Get
		Set(value As String)
			m_nReference = value
		End Set
	End Property

	Public Property oReference As String
		Get
			Return m_oReference
		End Get
		Set(value As String)
			m_oReference = value
		End Set
	End Property

	Public Property pReference As String
		Get
			Return m_pReference
		End Get
		Set(value As String)
			m_pReference = value
		End Set
	End Property

	Public Property qReference As String
		Get
			Return m_qReference
		End Get
		Set(value As String)
			m_qReference = value
		End Set
	End Property

	Public Property rReference As String
		Get
			Return m_rReference
		End Get
		Set(value As String)
			m_rReference = value
		End Set
	End Property

	Public Property sReference As String
		Get
			Return m_sReference
		End Get
		Set(value As String)
			m_sReference = value
		End Set
	End Property

	Public Property tReference As String
		Get
			Return m_tReference
		End Get
		Set(value As String)
			m_tReference = value
		End Set
	End Property

	Public Property uReference As String
		Get
			Return m_uReference
		End Get
		Set(value As String)
			m_uReference = value
		End Set
	End Property

	Public Property vReference As String
		Get
			Return m_vReference
		End Get
		Set(value As String)
			m_vReference = value
		End Set
	End Property

	Public Property wReference As String
		Get
			Return m_wReference
		End Get
		Set(value As String)
			m_wReference = value
		End Set
	End Property

	Public Property xReference As String
		Get
			Return m_xReference
		End Get
		Set(value As String)
			m_xReference = value
		End Set
	End Property

	Public Property yReference As String
		Get
			Return m_yReference
		End Get
		Set(value As String)
			m_yReference = value
		End Set
	End Property

	Public Property zReference As String
		Get
			Return m_zReference
		End Get
		Set(value As String)
			m_zReference = value
		End Set
	End Property

	Public Property custom1 As String
		Get
			Return m_custom1
		End Get
		Set(value As String)
			m_custom1 = value
		End Set
	End Property

	Public Property custom2 As String
		Get
			Return m_custom2
		End Get
		Set(value As String)
			m_custom2 = value
		End Set
	End Property

	Public Property custom3 As String
		Get
			Return m_custom3
		End Get
		Set(value As String)
			m_custom3 = value
		End Set
	End Property

	Public Property custom4 As String
		Get
			Return m_custom4
		End Get
		Set(value As String)
			m_custom4 = value
		End Set
	End Property

	Public Property custom5 As String
		Get
			Return m_custom5
		End Get
		Set(value As String)
			m_custom5 = value
		End Set
	End Property

	Public Property notes As String
		Get
			Return m_notes
		End Get
		Set(value As String)
			m_notes = value
		End Set
	End Property

	Public Property close_date As String
		Get
			Return m_close_date
		End Get
		Set(value As String)
			m_close_date = value
		End Set
	End Property

	Public Property service_date As String
		Get
			Return m_service_date
		End Get
		Set(value As String)
			m_service_date = value
		End Set
	End Property
#End Region

#Region "Property-related Functions"
	''' <summary>
	''' Joins the two street lines of the married address. Example: "12 Main St" and "Apt 4" give
	''' "12 Main St, Apt 4".
	''' </summary>
	Public ReadOnly Property MarriedStreetAddress As String
		Get
			Dim theName As New StringBuilder
			theName.Append(marriedAddress1)
			' The comma goes in only when both lines have text. With address1 empty the result is
			' address2 alone, and with address2 empty it is address1 alone.
			If theName.Length > 0 AndAlso marriedAddress2.Length > 0 Then theName.Append(", ")
			theName.Append(marriedAddress2)
			Return theName.ToString
		End Get
	End Property

	''' <summary>
	''' Joins the non-empty married-address parts in the order street lines, city, county, state,
	''' zip, with ", " between parts and a single space before the zip. Example: "12 Main St", "",
	''' "Springfield", "Clark", "OH", "45501" gives "12 Main St, Springfield, Clark County, OH
	''' 45501". When all parts are empty the result is an empty string.
	''' </summary>
	Public ReadOnly Property MarriedAddressString As String
		Get
			Dim theAddress As New StringBuilder
			If Not String.IsNullOrEmpty(marriedAddress1) Then
				theAddress.Append(marriedAddress1)
			End If
			If Not String.IsNullOrEmpty(marriedAddress2) Then
				If theAddress.Length > 0 Then theAddress.Append(", ")
				theAddress.Append(marriedAddress2)
			End If
			If Not String.IsNullOrEmpty(marriedCity) Then
				If theAddress.Length > 0 Then theAddress.Append(", ")
				theAddress.Append(marriedCity)
			End If
			If Not String.IsNullOrEmpty(marriedCounty) Then
				If theAddress.Length > 0 Then theAddress.Append(", ")
				theAddress.Append(marriedCounty)
				' The word County is appended to the stored value, so the field is expected to
				' hold the bare name; "Clark" becomes "Clark County".
				theAddress.Append(" County")
			End If
			If Not String.IsNullOrEmpty(marriedState) Then
				If theAddress.Length > 0 Then theAddress.Append(", ")
				theAddress.Append(marriedState)
			End If
			If Not String.IsNullOrEmpty(marriedZip) Then
				' The zip follows the state with a space rather than a comma. If every earlier
				' part is empty, the zip appears alone with no leading space.
				If theAddress.Length > 0 Then theAddress.Append(" ")
				theAddress.Append(marriedZip)
			End If
			Return theAddress.ToString
		End Get
	End Property

	Public ReadOnly Property AttorneyDisplayName As String
		Get
			' Passes aReference as the key to Attorney.GetAttorney and returns that result's
			' fullName. The lookup runs on every read, including when Equals reflects over this
			' class's properties.
			Return Attorney.GetAttorney(aReference).fullName
		End Get
	End Property

	''' <summary>
	''' Value equality works in three steps. The other object must have the same runtime type, then
	''' the same hash code (index, creation date, case name). After that, every public instance
	''' property declared in this class must compare equal, and the loop stops at the first property
	''' that differs.
	''' </summary>
	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then Return False
		' Unequal hash codes prove a different index, creation date or case name, so those objects
		' are rejected before any reflection runs.
		If Not Me.GetHashCode.Equals(obj.GetHashCode) Then Return False
		Dim otherTLC As Type = obj.GetType
		Dim myTLC As Type = Me.GetType
		' DeclaredOnly limits the list to properties written in this class. That includes the
		' stored properties and also the read-only computed ones such as MarriedAddressString and
		' AttorneyDisplayName.
		Dim props() As Reflection.PropertyInfo = myTLC.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
		Dim retVal = False
		For Each prop As Reflection.PropertyInfo In props
			' Both objects have the same type at this point, so the property found by name on the
			' other type always exists.
			Dim otherProp = otherTLC.GetProperty(prop.Name)
			' Mind the names: otherValue is read from this instance and thisValue from obj. The
			' comparison below is symmetric, so the result is the same either way.
			Dim otherValue As Object = prop.GetValue(Me, Nothing)
			Dim thisValue As Object = otherProp.GetValue(obj, Nothing)
			' Two non-null values are compared with their own Equals, which is exact and
			' case-sensitive for strings and compares values for Date and Boolean. Two Nothing
			' values count as equal, and Nothing against any value counts as different, so Nothing
			' and an empty string are not equal.
			If otherValue IsNot Nothing And thisValue IsNot Nothing Then
				retVal = otherValue.Equals(thisValue)
			ElseIf otherValue Is Nothing And thisValue Is Nothing Then
				retVal = True
			Else
				retVal = False
			End If
			If Not retVal Then Exit For
		Next
		Return retVal
	End Function

	Public Overrides Function GetHashCode() As Integer
		' Combines the three identifying fields with XOR. Save (on insert) and SaveAsNew overwrite
		' index, and caseName and cCreationDate are settable, so the hash changes when any of them
		' changes. An instance held in a hash-based collection has to be removed and re-added
		' around such changes.
		Return index.GetHashCode Xor cCreationDate.GetHashCode Xor caseName.GetHashCode
	End Function

	Public Overrides Function ToString() As String
		' The display text of a case is its case name alone.
		Return caseName
	End Function
#End Region
#Region "Save / Delete Methods"
	''' <summary>
	''' Writes the object to CaseInfo. A SELECT on index decides whether the row exists; then the
	''' method runs either an UPDATE of every column, or an INSERT followed by reading the new key
	''' back into index. All of this runs inside one TransactionScope. If the connection does not
	''' report Open after dbConnect, nothing is written and no error is raised.
	''' </summary>
	Public Sub Save() Implements ICommonDB.Save
		Dim doesExist As Boolean

		dbConnect()
		If ConnectionState = ConnectionState.Open Then
			' Complete at the end marks the work for commit. Any exception thrown below leaves the
			' Using block without reaching Complete, so the scope is disposed without committing.
			Using theTrans As New TransactionScope
				'Check for record existence
				Using checkCommand As DbCommand = NewCommand("SELECT [index] FROM [CaseInfo] WHERE [index]=" & Me.index)
					Try
						Using theReader As DbDataReader = checkCommand.ExecuteReader
							' Only the presence of a row matters. A new object with index 0 finds
							' none unless a row with key 0 exists, and so takes the insert branch.
							doesExist = (theReader.HasRows)
							theReader.Close()
						End Using
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						' Each failure is logged through My.Application.Log and rethrown as a
						' DataException that keeps the original exception as its InnerException.
						Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
					End Try
				End Using
				If doesExist Then
					'Perform an update here
					Using theCommand As DbCommand = NewCommand(MakeUpdateQuery())
						Try
							' Overwrites every non-key column of the existing row with the values
							' currently in this object.
							theCommand.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							' The message includes the full SQL text, which contains every field
							' value of the case.
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
						End Try
					End Using
				Else
					'Perform an insert here
					Using theCommand As DbCommand = NewCommand(MakeInsertQuery())
						Try
							theCommand.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
						End Try
					End Using
					'Need to get the last record ID number and make it the index
					Using IdCommand As DbCommand = NewCommand(GetLastRowIDQueryText())
						Try
							' Must run after the INSERT and before Complete so the id read back
							' belongs to the row just inserted. The value is converted with CLng
							' and becomes the object's index, which also changes its hash code.
							index = CLng(IdCommand.ExecuteScalar())
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
						End Try
					End Using
				End If
				theTrans.Complete()
			End Using
		End If
		' Closes the connection after a successful save, or when the connection never opened.
		dbDisconnect()
	End Sub

	''' <summary>
	''' Always inserts a new row, whatever index currently holds, then points this object at that
	''' row by replacing index with the generated key. The row the object was loaded from is left
	''' unchanged, so the table ends up holding a copy. The connection check and transaction
	''' handling are the same as in Save.
	''' </summary>
	Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
		dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using theTrans As New TransactionScope
				'Perform an insert here
				Using theCommand As DbCommand = NewCommand(MakeInsertQuery())
					Try
						theCommand.ExecuteNonQuery()
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
					End Try
				End Using
				'Need to get the last record ID number and make it the index
				Using IdCommand As DbCommand = NewCommand(GetLastRowIDQueryText())
					Try
						index = CLng(IdCommand.ExecuteScalar())
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
					End Try
				End Using
				theTrans.Complete()
			End Using
		End If
		dbDisconnect()
	End Sub

	''' <summary>
	''' Removes the row whose key equals index. Unlike Save, it does not test the connection state
	''' after dbConnect and does not log. A key that matches no row deletes nothing and raises no
	''' error. The object keeps its field values and index afterward, so calling Save on it again
	''' inserts it as a new row.
	''' </summary>
	Public Sub Delete() Implements ICommonDB.Delete
		dbConnect()
		Using theTrans As New TransactionScope
			Using theCommand As DbCommand = NewCommand("DELETE FROM [CaseInfo] WHERE [index]=" & index)
				Try
					theCommand.ExecuteNonQuery()
				Catch ex As Exception
					' On failure the database is closed with CloseDatabase before the
					' DataException is thrown.
					CloseDatabase()
					Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & theCommand.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
				End Try
			End Using
			' Reached only when the DELETE succeeds, because the catch above always rethrows.
			theTrans.Complete()
		End Using
		dbDisconnect()
	End Sub
#End Region

#Region "SQL Query Strings"
	''' <summary>
	''' Builds one INSERT whose column list and value list run in the same order; a column added to
	''' one list must go at the same position in the other. index is left out, so the database
	''' supplies the key that Save and SaveAsNew read back afterward. The dateOfDivorce property is
	''' stored in the column named dod.
	''' </summary>
	Private Function MakeInsertQuery() As String
		' Strings go through QuoteStringSQL. active and available_offline are written unquoted as
		' Boolean.ToString, that is True or False. cCreationDate is converted with CStr before
		' quoting, so its text follows the current culture.
		Return "INSERT INTO [CaseInfo] (aop, state, stateFull, caseName, docketNo, clientPosition, NMCPosition, cityOfMarriage, stateOfMarriage, stateOfMarriageFull, countyOfMarriage, CountryOfMarriage, dateOfMarriage, dod, county, division, marriedAddress1, marriedAddress2, marriedState, marriedStateFull, marriedCity, marriedZip, marriedCounty, marriedLastDate, active, available_offline, CCreationDate, ocReference, aReference, bReference, cReference, dReference, eReference, fReference, gReference, hReference, iReference, jReference, kReference, lReference, mReference, nReference, oReference, pReference, qReference, rReference, sReference, tReference, uReference, vReference, wReference, xReference, yReference, zReference, custom1, custom2, custom3, custom4, custom5, notes, close_date, service_date) VALUES (" & QuoteStringSQL(aop) & ", " & QuoteStringSQL(state) & ", " & QuoteStringSQL(stateFull) & ", " & QuoteStringSQL(caseName) & ", " & QuoteStringSQL(docketNo) & ", " & QuoteStringSQL(clientPosition) & ", " & QuoteStringSQL(nmcPosition) & ", " & QuoteStringSQL(cityOfMarriage) & ", " & QuoteStringSQL(stateOfMarriage) & ", " & QuoteStringSQL(stateOfMarriageFull) & ", " & QuoteStringSQL(countyOfMarriage) & ", " & QuoteStringSQL(countryOfMarriage) & ", " & QuoteStringSQL(dateOfMarriage) & ", " & QuoteStringSQL(dateOfDivorce) & ", " & QuoteStringSQL(county) & ", " & QuoteStringSQL(division) & ", " & QuoteStringSQL(marriedAddress1) & ", " & QuoteStringSQL(marriedAddress2) & ", " & QuoteStringSQL(marriedState) & ", " & QuoteStringSQL(marriedStateFull) & ", " & QuoteStringSQL(marriedCity) & ", " & QuoteStringSQL(marriedZip) & ", " & QuoteStringSQL(marriedCounty) & ", " & QuoteStringSQL(marriedLastDate) & ", " & active.ToString & ", " & available_offline.ToString & ", " & QuoteStringSQL(CStr(cCreationDate)) & ", " & QuoteStringSQL(ocReference) & ", " & QuoteStringSQL(aReference) & ", " & QuoteStringSQL(bReference) & ", " & QuoteStringSQL(cReference) & ", " & QuoteStringSQL(dReference) & ", " & QuoteStringSQL(eReference) & ", " & QuoteStringSQL(fReference) & ", " & QuoteStringSQL(gReference) & ", " & QuoteStringSQL(hReference) & ", " & QuoteStringSQL(iReference) & ", " & QuoteStringSQL(jReference) & ", " & QuoteStringSQL(kReference) & ", " & QuoteStringSQL(lReference) & ", " & QuoteStringSQL(mReference) & ", " & QuoteStringSQL(nReference) & ", " & QuoteStringSQL(oReference) & ", " & QuoteStringSQL(pReference) & ", " & QuoteStringSQL(qReference) & ", " & QuoteStringSQL(rReference) & ", " & QuoteStringSQL(sReference) & ", " & QuoteStringSQL(tReference) & ", " & QuoteStringSQL(uReference) & ", " & QuoteStringSQL(vReference) & ", " & QuoteStringSQL(wReference) & ", " & QuoteStringSQL(xReference) & ", " & QuoteStringSQL(yReference) & ", " & QuoteStringSQL(zReference) & ", " & QuoteStringSQL(custom1) & ", " & QuoteStringSQL(custom2) & ", " & QuoteStringSQL(custom3) & ", " & QuoteStringSQL(custom4) & ", " & QuoteStringSQL(custom5) & ", " & QuoteStringSQL(notes) & ", " & QuoteStringSQL(close_date) & ", " & QuoteStringSQL(service_date) & ")"
	End Function

	Private Function MakeUpdateQuery() As String
		' Sets every column except the key to the current property values, so an update always
		' overwrites the whole row, and the WHERE clause targets the row whose key equals index.
		' The column names and conversions match MakeInsertQuery, including dod for dateOfDivorce.
		Return "UPDATE [CaseInfo] SET aop=" & QuoteStringSQL(aop) & ", state=" & QuoteStringSQL(state) & ", stateFull=" & QuoteStringSQL(stateFull) & ", caseName=" & QuoteStringSQL(caseName) & ", docketNo=" & QuoteStringSQL(docketNo) & ", clientPosition=" & QuoteStringSQL(clientPosition) & ", nmcPosition=" & QuoteStringSQL(nmcPosition) & ", cityOfMarriage=" & QuoteStringSQL(cityOfMarriage) & ", stateOfMarriage=" & QuoteStringSQL(stateOfMarriage) & ", stateOfMarriageFull=" & QuoteStringSQL(stateOfMarriageFull) & ", countyOfMarriage=" & QuoteStringSQL(countyOfMarriage) & ", CountryOfMarriage=" & QuoteStringSQL(countryOfMarriage) & ", dateOfMarriage=" & QuoteStringSQL(dateOfMarriage) & ", dod=" & QuoteStringSQL(dateOfDivorce) & ", county=" & QuoteStringSQL(county) & ", division=" & QuoteStringSQL(division) & ", marriedAddress1=" & QuoteStringSQL(marriedAddress1) & ", marriedAddress2=" & QuoteStringSQL(marriedAddress2) & ", marriedState=" & QuoteStringSQL(marriedState) & ", marriedStateFull=" & QuoteStringSQL(marriedStateFull) & ", marriedCity=" & QuoteStringSQL(marriedCity) & ", marriedZip=" & QuoteStringSQL(marriedZip) & ", marriedCounty=" & QuoteStringSQL(marriedCounty) & ", marriedLastDate=" & QuoteStringSQL(marriedLastDate) & ", active=" & active.ToString & ", available_offline=" & available_offline.ToString & ", CCreationDate=" & QuoteStringSQL(CStr(cCreationDate)) & ", ocReference=" & QuoteStringSQL(ocReference) & ", aReference=" & QuoteStringSQL(aReference) & ", bReference=" & QuoteStringSQL(bReference) & ", cReference=" & QuoteStringSQL(cReference) & ", dReference=" & QuoteStringSQL(dReference) & ", eReference=" & QuoteStringSQL(eReference) & ", fReference=" & QuoteStringSQL(fReference) & ", gReference=" & QuoteStringSQL(gReference) & ", hReference=" & QuoteStringSQL(hReference) & ", iReference=" & QuoteStringSQL(iReference) & ", jReference=" & QuoteStringSQL(jReference) & ", kReference=" & QuoteStringSQL(kReference) & ", lReference=" & QuoteStringSQL(lReference) & ", mReference=" & QuoteStringSQL(mReference) & ", nReference=" & QuoteStringSQL(nReference) & ", oReference=" & QuoteStringSQL(oReference) & ", pReference=" & QuoteStringSQL(pReference) & ", qReference=" & QuoteStringSQL(qReference) & ", rReference=" & QuoteStringSQL(rReference) & ", sReference=" & QuoteStringSQL(sReference) & ", tReference=" & QuoteStringSQL(tReference) & ", uReference=" & QuoteStringSQL(uReference) & ", vReference=" & QuoteStringSQL(vReference) & ", wReference=" & QuoteStringSQL(wReference) & ", xReference=" & QuoteStringSQL(xReference) & ", yReference=" & QuoteStringSQL(yReference) & ", zReference=" & QuoteStringSQL(zReference) & ", custom1=" & QuoteStringSQL(custom1) & ", custom2=" & QuoteStringSQL(custom2) & ", custom3=" & QuoteStringSQL(custom3) & ", custom4=" & QuoteStringSQL(custom4) & ", custom5=" & QuoteStringSQL(custom5) & ", notes=" & QuoteStringSQL(notes) & ", close_date=" & QuoteStringSQL(close_date) & ", service_date=" & QuoteStringSQL(service_date) & " WHERE [index]=" & index
	End Function
#End Region

#Region "DbDataReader Loading function"
	''' <summary>
	''' Builds a TLCase from the reader's current row, which the caller must already have positioned
	''' with Read. Columns are read by name. A null column leaves the field's default in place,
	''' except close_date and service_date, which are reset to empty. Both retrieval functions go
	''' through here, so the mapping lives in one place.
	''' </summary>
	Private Shared Function LoadData(ByRef theData As DbDataReader) As TLCase
		Dim newCase As New TLCase
		With newCase
			If Not IsDBNull(theData.Item("Index")) Then .index = CLng(theData.Item("Index"))
			If Not IsDBNull(theData.Item("aop")) Then .aop = CStr(theData.Item("aop"))
			If Not IsDBNull(theData.Item("state")) Then .state = CStr(theData.Item("state"))
			If Not IsDBNull(theData.Item("stateFull")) Then .stateFull = CStr(theData.Item("stateFull"))
			If Not IsDBNull(theData.Item("caseName")) Then .caseName = CStr(theData.Item("caseName"))
			If Not IsDBNull(theData.Item("docketNo")) Then .docketNo = CStr(theData.Item("docketNo"))
			If Not IsDBNull(theData.Item("clientPosition")) Then .clientPosition = CStr(theData.Item("clientPosition"))
			If Not IsDBNull(theData.Item("nmcPosition")) Then .nmcPosition = CStr(theData.Item("nmcPosition"))
			If Not IsDBNull(theData.Item("cityOfMarriage")) Then .cityOfMarriage = CStr(theData.Item("cityOfMarriage"))
			If Not IsDBNull(theData.Item("stateOfMarriage")) Then .stateOfMarriage = CStr(theData.Item("stateOfMarriage"))
			If Not IsDBNull(theData.Item("stateOfMarriageFull")) Then .stateOfMarriageFull = CStr(theData.Item("stateOfMarriageFull"))
			If Not IsDBNull(theData.Item("countyOfMarriage")) Then .countyOfMarriage = CStr(theData.Item("countyOfMarriage"))
			If Not IsDBNull(theData.Item("CountryOfMarriage")) Then .countryOfMarriage = CStr(theData.Item("CountryOfMarriage"))
			If Not IsDBNull(theData.Item("dateOfMarriage")) Then .dateOfMarriage = CStr(theData.Item("dateOfMarriage"))
			If Not IsDBNull(theData.Item("dod")) Then .dateOfDivorce = CStr(theData.Item("dod"))
			If Not IsDBNull(theData.Item("county")) Then .county = CStr(theData.Item("county"))
			If Not IsDBNull(theData.Item("division")) Then .division = CStr(theData.Item("division"))
			If Not IsDBNull(theData.Item("marriedAddress1")) Then .marriedAddress1 = CStr(theData.Item("marriedAddress1"))
			If Not IsDBNull(theData.Item("marriedAddress2")) Then .marriedAddress2 = CStr(theData.Item("marriedAddress2"))
			If Not IsDBNull(theData.Item("marriedState")) Then .marriedState = CStr(theData.Item("marriedState"))
			If Not IsDBNull(theData.Item("marriedStateFull")) Then .marriedStateFull = CStr(theData.Item("marriedStateFull"))
			If Not IsDBNull(theData.Item("marriedCity")) Then .marriedCity = CStr(theData.Item("marriedCity"))
			If Not IsDBNull(theData.Item("marriedZip")) Then .marriedZip = CStr(theData.Item("marriedZip"))
			If Not IsDBNull(theData.Item("marriedCounty")) Then .marriedCounty = CStr(theData.Item("marriedCounty"))
			If Not IsDBNull(theData.Item("marriedLastDate")) Then .marriedLastDate = CStr(theData.Item("marriedLastDate"))
			' The order matters here. The object starts active with an empty close_date, so
			' loading an inactive row triggers the setter's stamp of today's date. The close_date
			' step below then replaces that stamp with the stored value, or with an empty string
			' when the column is null.
			If Not IsDBNull(theData.Item("active")) Then .active = CBool(theData.Item("active"))
			If Not IsDBNull(theData.Item("available_offline")) Then .available_offline = CBool(theData.Item("available_offline"))
			' CDate converts the stored value; a null column leaves the creation date as the day
			' the object was built.
			If Not IsDBNull(theData.Item("CCreationDate")) Then .cCreationDate = CDate(theData.Item("CCreationDate"))
			If Not IsDBNull(theData.Item("ocReference")) Then .ocReference = CStr(theData.Item("ocReference"))
			If Not IsDBNull(theData.Item("aReference")) Then .aReference = CStr(theData.Item("aReference"))
			If Not IsDBNull(theData.Item("bReference")) Then .bReference = CStr(theData.Item("bReference"))
			If Not IsDBNull(theData.Item("cReference")) Then .cReference = CStr(theData.Item("cReference"))
			If Not IsDBNull(theData.Item("dReference")) Then .dReference = CStr(theData.Item("dReference"))
			If Not IsDBNull(theData.Item("eReference")) Then .eReference = CStr(theData.Item("eReference"))
			If Not IsDBNull(theData.Item("fReference")) Then .fReference = CStr(theData.Item("fReference"))
			If Not IsDBNull(theData.Item("gReference")) Then .gReference = CStr(theData.Item("gReference"))
			If Not IsDBNull(theData.Item("hReference")) Then .hReference = CStr(theData.Item("hReference"))
			If Not IsDBNull(theData.Item("iReference")) Then .iReference = CStr(theData.Item("iReference"))
			If Not IsDBNull(theData.Item("jReference")) Then .jReference = CStr(theData.Item("jReference"))
			If Not IsDBNull(theData.Item("kReference")) Then .kReference = CStr(theData.Item("kReference"))
			If Not IsDBNull(theData.Item("lReference")) Then .lReference = CStr(theData.Item("lReference"))
			If Not IsDBNull(theData.Item("mReference")) Then .mReference = CStr(theData.Item("mReference"))
			If Not IsDBNull(theData.Item("nReference")) Then .nReference = CStr(theData.Item("nReference"))
			If Not IsDBNull(theData.Item("oReference")) Then .oReference = CStr(theData.Item("oReference"))
			If Not IsDBNull(theData.Item("pReference")) Then .pReference = CStr(theData.Item("pReference"))
			If Not IsDBNull(theData.Item("qReference")) Then .qReference = CStr(theData.Item("qReference"))
			If Not IsDBNull(theData.Item("rReference")) Then .rReference = CStr(theData.Item("rReference"))
			If Not IsDBNull(theData.Item("sReference")) Then .sReference = CStr(theData.Item("sReference"))
			If Not IsDBNull(theData.Item("tReference")) Then .tReference = CStr(theData.Item("tReference"))
			If Not IsDBNull(theData.Item("uReference")) Then .uReference = CStr(theData.Item("uReference"))
			If Not IsDBNull(theData.Item("vReference")) Then .vReference = CStr(theData.Item("vReference"))
			If Not IsDBNull(theData.Item("wReference")) Then .wReference = CStr(theData.Item("wReference"))
			If Not IsDBNull(theData.Item("xReference")) Then .xReference = CStr(theData.Item("xReference"))
			If Not IsDBNull(theData.Item("yReference")) Then .yReference = CStr(theData.Item("yReference"))
			If Not IsDBNull(theData.Item("zReference")) Then .zReference = CStr(theData.Item("zReference"))
			If Not IsDBNull(theData.Item("custom1")) Then .custom1 = CStr(theData.Item("custom1"))
			If Not IsDBNull(theData.Item("custom2")) Then .custom2 = CStr(theData.Item("custom2"))
			If Not IsDBNull(theData.Item("custom3")) Then .custom3 = CStr(theData.Item("custom3"))
			If Not IsDBNull(theData.Item("custom4")) Then .custom4 = CStr(theData.Item("custom4"))
			If Not IsDBNull(theData.Item("custom5")) Then .custom5 = CStr(theData.Item("custom5"))
			If Not IsDBNull(theData.Item("notes")) Then .notes = CStr(theData.Item("notes"))
			' The Else branch is needed because of the active step above. Without it, an inactive
			' row with a null close_date would keep the date stamped at load time, and a later
			' Save would write that date into the table.
			If Not IsDBNull(theData.Item("close_date")) Then
				.close_date = CStr(theData.Item("close_date"))
			Else
				.close_date = String.Empty
			End If
			' Handled the same way as close_date, so a null column always yields an empty string
			' rather than a leftover value.
			If Not IsDBNull(theData.Item("service_date")) Then
				.service_date = CStr(theData.Item("service_date"))
			Else
				.service_date = String.Empty
			End If
		End With
		Return newCase
	End Function
#End Region

#Region "Retrieval Methods"
	''' <summary>
	''' Returns matching case rows as TLCase objects in an ArrayList, in the order the database
	''' returns them. By default only rows with active=True are included, and criteria is SQL
	''' condition text placed in the WHERE clause. Example: GetCases(False, "county='Clark'") runs
	''' SELECT * FROM [CaseInfo] WHERE active=True AND county='Clark'. With no matching rows, or if
	''' the connection does not open, the list is empty.
	''' </summary>
	Public Shared Function GetCases(Optional includeInactiveCases As Boolean = False, Optional criteria As String = "") As ArrayList
		Dim theResults As New ArrayList
		dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Dim theSQL As String = "SELECT * FROM [CaseInfo]"
			If Not includeInactiveCases Then
				' The filter uses the literal True, the same form MakeInsertQuery and
				' MakeUpdateQuery write for Boolean columns.
				theSQL &= " WHERE active=True"
			End If
			' criteria is added as raw text, so it must be a complete condition on CaseInfo
			' columns with any literals already quoted by the caller.
			If criteria.Length > 0 Then
				If Not includeInactiveCases Then
					theSQL &= " AND " & criteria
				Else
					theSQL &= "WHERE " & criteria
				End If
			End If
			Using theCommand As DbCommand = NewCommand(theSQL)
				Try
					Using theReader As DbDataReader = theCommand.ExecuteReader
						' With no rows the loop is skipped and the list stays empty.
						If theReader.HasRows Then
							Do While theReader.Read
								' LoadData reads the row the reader is positioned on, so it is
								' called only after Read returns True.
								Dim newCase As TLCase = LoadData(theReader)
								theResults.Add(newCase)
							Loop
						End If
						theReader.Close()
					End Using
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					' Read errors are logged and rethrown as a DataException with the original as
					' the inner exception.
					Throw New DataException("Error while getting cases:" & ex.Message, ex)
				End Try
			End Using
		End If
		dbDisconnect()
		Return theResults
	End Function

	''' <summary>
	''' Returns the case whose key equals theIndex. When no row matches, or the connection does not
	''' open, the result is a new TLCase with default values and index 0 rather than Nothing;
	''' callers that need to detect a miss can test for index 0.
	''' </summary>
	Public Shared Function GetCase(theIndex As Long) As TLCase
		Dim theCase As New TLCase
		dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using theCommand As DbCommand = NewCommand("SELECT * FROM [CaseInfo] WHERE [Index]=" & theIndex)
				Try
					Using theReader As DbDataReader = theCommand.ExecuteReader
						If theReader.HasRows Then
							' Only the first matching row is read, since the key identifies one
							' row.
							theReader.Read()
							'Call Helper so any changes will be reflected in all Retrieval Methods
							theCase = LoadData(theReader)
						End If
						theReader.Close()
					End Using
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException("Error while getting a single case:" & ex.Message, ex)
				End Try
			End Using
		End If
		dbDisconnect()
		Return theCase
	End Function

#End Region
End Class
