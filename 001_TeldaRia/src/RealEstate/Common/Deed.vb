' Represents one deed record tied to a case and maps it to the reDeed table. Property setters
' raise PropertyChanged and set hasChanged, so a bound view and the dirty flag follow every edit.
' Save decides between UPDATE and INSERT by first querying for the current id. SaveAsNew always
' inserts, and both write the new row's id back into the object. The shared GetDeeds and GetDeed
' open a connection, turn each result row into a Deed through LoadData, and disconnect. Every
' database call runs between TL2Database.dbConnect and dbDisconnect.
Imports System.Runtime.CompilerServices
Imports System.ComponentModel

Namespace RealEstate.Common
	Public Class Deed
		Implements ICommonDB
		Implements INotifyPropertyChanged
		''' <summary>
		''' Becomes True whenever any notifying setter runs. Its own setter does not raise
		''' PropertyChanged.
		''' </summary>
		Private m_hasChanged As Boolean

		''' <summary>
		''' Zero until the object is loaded or saved. After an INSERT, Save and SaveAsNew overwrite
		''' it with the id the database assigned.
		''' </summary>
		Private m_id As Long

		Private m_case_id As Long
		''' <summary>
		''' String fields start as empty strings, so a new Deed, or a column that was DBNull in
		''' LoadData, holds "" rather than Nothing.
		''' </summary>
		Private m_delivery_date As String = String.Empty
		Private m_delivery_time As String = String.Empty
		Private m_recordation_locus As String = String.Empty
		Private m_purchase_price As String = String.Empty
		Private m_security_instrument_date As String = String.Empty
		Private m_cash_equity As String = String.Empty
		Private m_deposit As String = String.Empty
		Private m_additional_deposit As String = String.Empty

		Property hasChanged As Boolean
			Get
				Return m_hasChanged
			End Get
			Set(value As Boolean)
				m_hasChanged = value
			End Set
		End Property

		Property id As Long
			Get
				Return m_id
			End Get
			Set(value As Long)
				m_id = value
				NotifyPropertyChanged("id")
			End Set
		End Property

		Property case_id As Long
			Get
				Return m_case_id
			End Get
			Set(value As Long)
				m_case_id = value
				NotifyPropertyChanged("case_id")
			End Set
		End Property
		Property delivery_date As String
			Get
				Return m_delivery_date
			End Get
			Set(value As String)
				m_delivery_date = value
				NotifyPropertyChanged("delivery_date")
			End Set
		End Property
		Property delivery_time As String
			Get
				Return m_delivery_time
			End Get
			Set(value As String)
				m_delivery_time = value
				NotifyPropertyChanged("delivery_time")
			End Set
		End Property
		Property recordation_locus As String
			Get
				Return m_recordation_locus
			End Get
			Set(value As String)
				m_recordation_locus = value
				NotifyPropertyChanged("recordation_locus")
			End Set
		End Property
		Property purchase_price As String
			Get
				Return m_purchase_price
			End Get
			Set(value As String)
				m_purchase_price = value
				NotifyPropertyChanged("purchase_price")
			End Set
		End Property
		Property security_instrument_date As String
			Get
				Return m_security_instrument_date
			End Get
			Set(value As String)
				m_security_instrument_date = value
				NotifyPropertyChanged("security_instrument_date")
			End Set
		End Property
		Property cash_equity As String
			Get
				Return m_cash_equity
			End Get
			Set(value As String)
				m_cash_equity = value
				NotifyPropertyChanged("cash_equity")
			End Set
		End Property
		Property deposit As String
			Get
				Return m_deposit
			End Get
			Set(value As String)
				m_deposit = value
				NotifyPropertyChanged("deposit")
			End Set
		End Property
		Property additional_deposit As String
			Get
				Return m_additional_deposit
			End Get
			Set(value As String)
				m_additional_deposit = value
				NotifyPropertyChanged("additional_deposit")
			End Set
		End Property

		''' <summary>
		''' MemberwiseClone copies every field, including id and hasChanged. Calling SaveAsNew on
		''' the copy inserts a second row and leaves the original's id alone.
		''' </summary>
		Public Function ShallowCopy() As Common.Deed
			Return DirectCast(MemberwiseClone(), Common.Deed)
		End Function

		''' <summary>
		''' Two deeds are equal only if they are the same runtime type, their hash codes match, and
		''' each public declared property compares equal. Because hasChanged is one of those
		''' properties, an edited deed and an untouched deed with identical data are not equal.
		''' </summary>
		Public Overrides Function Equals(obj As Object) As Boolean
			Dim returnValue As Boolean

			If (obj Is Nothing) OrElse Not Me.GetType.Equals(obj.GetType) Then
				returnValue = False
			Else
				' Hash codes are compared first so that most unequal objects are rejected without
				' the reflection loop.
				Dim myHashCode As Integer = GetHashCode()
				If Not myHashCode.Equals(obj.GetHashCode) Then
					returnValue = False
				Else
					Dim myType As Type = Me.GetType
					Dim otherType As Type = obj.GetType

					Dim myProperties() As Reflection.PropertyInfo = myType.GetProperties(Reflection.BindingFlags.Public _
 Or Reflection.BindingFlags.Instance _
 Or Reflection.BindingFlags.DeclaredOnly)
					Dim matched As Boolean = False
					For Each pir As Reflection.PropertyInfo In myProperties
						' Both objects have the same type at this point, so the lookup by name
						' finds the matching property on the other object.
						Dim pio As Reflection.PropertyInfo = otherType.GetProperty(pir.Name)
						Dim valueMe As Object = pir.GetValue(Me, Nothing)
						Dim valueOther As Object = pio.GetValue(obj, Nothing)
						' Two Nothing values count as a match, and one Nothing against a value
						' counts as a mismatch. The loop stops at the first mismatch, so the
						' result reflects the last property compared.
						If (valueMe IsNot Nothing) And (valueOther IsNot Nothing) Then
							matched = valueMe.Equals(valueOther)
						Else
							If (valueMe Is Nothing) And (valueOther Is Nothing) Then
								matched = True
							Else
								matched = False
							End If
						End If
						If Not matched Then Exit For

					Next pir
					returnValue = matched
				End If
			End If
			Return returnValue
		End Function
		''' <summary>
		''' Combines the id and field hash codes with Xor, so any field change can change the value
		''' Equals checks first.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return id.GetHashCode() Xor case_id.GetHashCode() Xor case_id.GetHashCode() Xor delivery_date.GetHashCode() Xor delivery_time.GetHashCode() Xor recordation_locus.GetHashCode() Xor purchase_price.GetHashCode() Xor security_instrument_date.GetHashCode() Xor cash_equity.GetHashCode() Xor deposit.GetHashCode() Xor additional_deposit.GetHashCode()
		End Function

		''' <summary>
		''' Displays the deed by its purchase price string alone.
		''' </summary>
		Public Overrides Function ToString() As String
			Return purchase_price
		End Function

		''' <summary>
		''' Deletes the row whose id matches this object's id. If the command throws, the exception
		''' is logged and rethrown as a DataException carrying the SQL text, and scope.Complete is
		''' never reached.
		''' </summary>
		Public Sub Delete() Implements ICommonDB.Delete
			TL2Database.dbConnect()
			Using scope As New System.Transactions.TransactionScope
				Using cmd As System.Data.Common.DbCommand = TL2Database.NewCommand("DELETE FROM [reDeed] WHERE id=" & id)
					Try
						cmd.ExecuteNonQuery()
					Catch e As Exception
						My.Application.Log.WriteException(e)
						Throw New Data.DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & e.Message, e)
					End Try
				End Using
				' Completing the scope is what commits the delete. Leaving the Using block without
				' it rolls the work back.
				scope.Complete()
			End Using
			TL2Database.dbDisconnect()
		End Sub

		Public Sub Save() Implements ICommonDB.Save
			TL2Database.dbConnect()
			' If the connection did not open, Save writes nothing and raises no error. It only
			' disconnects.
			If TL2Database.ConnectionState = ConnectionState.Open Then
				Using scope As New System.Transactions.TransactionScope
					Dim exists As Boolean
					' Probes for an existing row with this id. For example, a new Deed with id 0
					' normally finds no row and takes the INSERT branch. A loaded Deed with id 12
					' finds its row and is updated in place.
					Using cmd As Data.Common.DbCommand = TL2Database.NewCommand("SELECT id FROM [reDeed] WHERE id=" & id)
						Try
							Using reader As Data.Common.DbDataReader = cmd.ExecuteReader()
								exists = reader.HasRows
								' The reader is closed before the next command runs on the same
								' connection.
								reader.Close()
							End Using
						Catch e As Exception
							My.Application.Log.WriteException(e)
							Throw New Data.DataException("Error checking for existing entry: " & e.Message, e)
						End Try
					End Using
					If exists Then
						Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
							Try
								cmd.ExecuteNonQuery()
							Catch e As Exception
								My.Application.Log.WriteException(e)
								Throw New Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & e.Message, e)
							End Try
						End Using
					Else
						Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery)
							Try
								cmd.ExecuteNonQuery()
							Catch e As Exception
								My.Application.Log.WriteException(e)
								Throw New Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & e.Message, e)
							End Try
						End Using
						' Must follow the INSERT, because the value returned here becomes this
						' object's id. Later Save calls then find the row and update it instead of
						' inserting again.
						Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
							Try
								' Assigning through the id property raises PropertyChanged("id")
								' and leaves hasChanged True after the save.
								id = cmd.ExecuteScalar()
							Catch e As Exception
								My.Application.Log.WriteException(e)
								Throw New Data.DataException("Error reading ID of newly-saved item: " & e.Message, e)
							End Try
						End Using
					End If
					' The existence check, the write and the id read-back commit together only
					' when this line is reached.
					scope.Complete()
				End Using
			End If
			TL2Database.dbDisconnect()
		End Sub

		''' <summary>
		''' Inserts unconditionally, ignoring any existing id, and then repoints this object at the
		''' newly created row.
		''' </summary>
		Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
			TL2Database.dbConnect()
			If TL2Database.ConnectionState = ConnectionState.Open Then
				Using scope As New System.Transactions.TransactionScope
					Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery)
						Try
							cmd.ExecuteNonQuery()
						Catch e As Exception
							My.Application.Log.WriteException(e)
							Throw New Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & cmd.CommandText & vbNewLine & "and the error was: " & e.Message, e)
						End Try
					End Using
					Using cmd As Data.Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
						Try
							id = cmd.ExecuteScalar()
						Catch e As Exception
							My.Application.Log.WriteException(e)
							Throw New Data.DataException("Error reading ID of newly-saved item: " & e.Message, e)
						End Try
					End Using
					scope.Complete()
				End Using
			End If
			TL2Database.dbDisconnect()
		End Sub

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
		''' <summary>
		''' Raised on every set, even when the value is unchanged. The event fires before hasChanged
		''' is set, so handlers still see the old flag value.
		''' </summary>
		Private Sub NotifyPropertyChanged(propertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
			hasChanged = True
		End Sub


		''' <summary>
		''' The id column is left out so the database assigns it. Text fields go through
		''' TL2Database.QuoteStringSQL, while case_id is concatenated as a number.
		''' </summary>
		Private Function MakeInsertQuery() As String
			Return "INSERT INTO [reDeed] (case_id, delivery_date, delivery_time, recordation_locus, purchase_price, security_instrument_date, cash_equity, deposit, additional_deposit) VALUES (" & case_id & ", " & TL2Database.QuoteStringSQL(delivery_date) & ", " & TL2Database.QuoteStringSQL(delivery_time) & ", " & TL2Database.QuoteStringSQL(recordation_locus) & ", " & TL2Database.QuoteStringSQL(purchase_price) & ", " & TL2Database.QuoteStringSQL(security_instrument_date) & ", " & TL2Database.QuoteStringSQL(cash_equity) & ", " & TL2Database.QuoteStringSQL(deposit) & ", " & TL2Database.QuoteStringSQL(additional_deposit) & ")"
		End Function

		''' <summary>
		''' Rewrites every data column of the row selected by id, whether or not the field was
		''' edited.
		''' </summary>
		Private Function MakeUpdateQuery() As String
			Return "UPDATE [reDeed] SET case_id=" & case_id & ", delivery_date=" & TL2Database.QuoteStringSQL(delivery_date) & ", delivery_time=" & TL2Database.QuoteStringSQL(delivery_time) & ", recordation_locus=" & TL2Database.QuoteStringSQL(recordation_locus) & ", purchase_price=" & TL2Database.QuoteStringSQL(purchase_price) & ", security_instrument_date=" & TL2Database.QuoteStringSQL(security_instrument_date) & ", cash_equity=" & TL2Database.QuoteStringSQL(cash_equity) & ", deposit=" & TL2Database.QuoteStringSQL(deposit) & ", additional_deposit=" & TL2Database.QuoteStringSQL(additional_deposit) & " WHERE id=" & id
		End Function


		''' <summary>
		''' Reads the reader's current row, so the caller must have called Read first. Columns that
		''' are DBNull are skipped and keep the defaults of 0 or "". Each value is assigned through
		''' its property setter, so a freshly loaded deed already has hasChanged set to True.
		''' </summary>
		Private Shared Function LoadData(ByRef theData As Data.Common.DbDataReader) As Common.Deed
			Dim newDeed As New Common.Deed
			With newDeed
				If (Not IsDBNull(theData("id"))) Then .id = CLng(theData("id"))
				If (Not IsDBNull(theData("case_id"))) Then .case_id = CLng(theData("case_id"))
				If (Not IsDBNull(theData("delivery_date"))) Then .delivery_date = CStr(theData("delivery_date"))
				If (Not IsDBNull(theData("delivery_time"))) Then .delivery_time = CStr(theData("delivery_time"))
				If (Not IsDBNull(theData("recordation_locus"))) Then .recordation_locus = CStr(theData("recordation_locus"))
				If (Not IsDBNull(theData("purchase_price"))) Then .purchase_price = CStr(theData("purchase_price"))
				If (Not IsDBNull(theData("security_instrument_date"))) Then .security_instrument_date = CStr(theData("security_instrument_date"))
				If (Not IsDBNull(theData("cash_equity"))) Then .cash_equity = CStr(theData("cash_equity"))
				If (Not IsDBNull(theData("deposit"))) Then .deposit = CStr(theData("deposit"))
				If (Not IsDBNull(theData("additional_deposit"))) Then .additional_deposit = CStr(theData("additional_deposit"))
			End With
			Return newDeed
		End Function


		''' <summary>
		''' Returns an ArrayList of Deed objects for the given case. The list is empty when no rows
		''' match or the connection did not open.
		''' </summary>
		Shared Function GetDeeds(theCaseID As Long) As ArrayList
			Dim myItems As New ArrayList()

			TL2Database.dbConnect()
			If TL2Database.ConnectionState = ConnectionState.Open Then
				Using cmd As Data.Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [reDeed] WHERE case_id=" & theCaseID)
					Try
						Using reader As Data.Common.DbDataReader = cmd.ExecuteReader()
							If reader.HasRows Then
								While reader.Read()
									Dim tempItem As Common.Deed = LoadData(reader)
									myItems.Add(tempItem)
								End While
							End If
							reader.Close()
						End Using
					Catch e As Exception
						My.Application.Log.WriteException(e)
						Throw New Data.DataException("Error getting deeds: " & e.Message, e)
					End Try
				End Using
			End If
			TL2Database.dbDisconnect()
			GetDeeds = myItems
		End Function

		''' <summary>
		''' Always returns a Deed, never Nothing. For "abc", or for an id with no row, the result is
		''' a blank Deed with id 0, so callers cannot tell a missing record from an unsaved new one.
		''' </summary>
		Shared Function GetDeed(theID As String) As Common.Deed
			Dim returnValue As New Common.Deed
			' IsNumeric returns False for Nothing and for "", so the length test is never reached
			' with a Nothing string.
			If Not (IsNumeric(theID)) OrElse theID.Length = 0 Then
				GetDeed = returnValue
			Else
				TL2Database.dbConnect()
				If TL2Database.ConnectionState = ConnectionState.Open Then
					Using cmd As Data.Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [reDeed] WHERE id=" & theID)
						Try
							Using reader As Data.Common.DbDataReader = cmd.ExecuteReader()
								If reader.HasRows Then
									' Only the first returned row is read. The id is expected to
									' match at most one row.
									reader.Read()
									returnValue = LoadData(reader)
								End If
								reader.Close()
							End Using
						Catch e As Exception
							My.Application.Log.WriteException(e)
							Throw New Data.DataException("Error getting single deed: " & e.Message, e)
						End Try
					End Using
				End If
				TL2Database.dbDisconnect()
				GetDeed = returnValue
			End If
		End Function

	End Class
End Namespace
