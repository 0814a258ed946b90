' Stores one consultation record (a numeric id, a name and an ssn) in the [ConsultationData] table
' and turns it into party objects used by other modules. Save, SaveAsNew and Delete each open the
' connection, run their SQL inside a TransactionScope and disconnect afterwards, while the shared
' loaders build instances row by row through LoadData. The SQL text comes from MakeInsertQuery and
' MakeUpdateQuery, which read the current property values, so properties must be set before
' saving. ConvertTo copies name and ssn into whichever target type the caller asks for.
Imports System.Data.Common

Public Class ConsultationData
	Implements ICommonDB, ICommonParty

	Private m_id As Long
	Private m_name As String = String.Empty
	Private m_ssn As String = String.Empty

	Public Property id() As Long
		Get
			Return m_id
		End Get
		Set(ByVal value As Long)
			m_id = value
		End Set
	End Property
	Public Property name() As String
		Get
			Return m_name
		End Get
		Set(ByVal value As String)
			m_name = value
		End Set
	End Property
	Public Property ssn() As String
		Get
			Return m_ssn
		End Get
		Set(ByVal value As String)
			m_ssn = value
		End Set
	End Property

	''' <summary>
	''' Two records are equal only if they have the same runtime type, the same hash and equal
	''' values in every public instance property declared on that type, here id, name and ssn. The
	''' hash check is a cheap early rejection before the reflection loop.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
			Return False
		End If

		If Not Me.GetHashCode().Equals(obj.GetHashCode()) Then
			Return False
		End If

		Dim t1 As Type = Me.GetType()
		Dim t2 As Type = obj.GetType()
		Dim props() As Reflection.PropertyInfo = t1.GetProperties(Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)

		Dim result As Boolean = False
		For Each p1 As Reflection.PropertyInfo In props
			Dim p2 As Reflection.PropertyInfo = t2.GetProperty(p1.Name)
			Dim v1 As Object = p1.GetValue(Me, Nothing)
			Dim v2 As Object = p2.GetValue(obj, Nothing)

			' A pair where both values are Nothing counts as a match, and a pair where only one is
			' Nothing counts as a mismatch; the loop returns False at the first mismatch.
			If v1 IsNot Nothing And v2 IsNot Nothing Then
				result = v1.Equals(v2)
			ElseIf v1 Is Nothing And v2 Is Nothing Then
				result = True
			Else
				result = False
			End If
			If Not result Then Return False

		Next

		Return result
	End Function

	''' <summary>
	''' XORs the three field hashes, so records that Equals treats as equal get the same hash, as
	''' Equals' own early check requires.
	''' </summary>
	Public Overrides Function GetHashCode() As Integer
		Return Me.id.GetHashCode() Xor _
			Me.name.GetHashCode() Xor _
			Me.ssn.GetHashCode()
	End Function
	Public Overrides Function ToString() As String
		Return name
	End Function

	''' <summary>
	''' Updates the row when one with this id already exists, otherwise inserts a new row and stores
	''' its new id back into the object. A fresh object has id 0 from the field default, so unless a
	''' row with id 0 exists, the pre-check finds nothing and the insert branch runs.
	''' </summary>
	Public Sub Save() Implements ICommonDB.Save
		Call dbConnect()
		If ConnectionState = ConnectionState.Open Then
			' Any exception leaves the scope before trans.Complete, so TransactionScope rolls back
			' the statements run inside it.
			Using trans As New Transactions.TransactionScope()
				Dim foundExistingEntry As Boolean
				Using preCheck As DbCommand = NewCommand("SELECT id FROM [ConsultationData] WHERE id=" & id)
					Try
						Using reader As DbDataReader = preCheck.ExecuteReader()
							foundExistingEntry = reader.HasRows
							reader.Close()
						End Using
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException("Error checking for existing entry:" & ex.Message, ex)
					End Try
				End Using
				If foundExistingEntry Then
					Using cmd As DbCommand = NewCommand(MakeUpdateQuery)
						Try
							Call cmd.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.NewLine & cmd.CommandText & ControlChars.NewLine & "and the error was: " & ex.Message, ex)
						End Try
					End Using
				Else
					Using cmd As DbCommand = NewCommand(MakeInsertQuery)
						Try
							Call cmd.ExecuteNonQuery()
						Catch ex As Exception
							My.Application.Log.WriteException(ex)
							Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.NewLine & cmd.CommandText & ControlChars.NewLine & "and the error was: " & ex.Message, ex)
						End Try
					End Using
					' The insert leaves out id, so the value is read back right after the insert,
					' inside the same transaction, to keep the object in step with its row.
					Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
						Try
							id = cmd.ExecuteScalar()
						Catch ex As Exception
							CloseDatabase()
							My.Application.Log.WriteException(ex)
							Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
						End Try
					End Using
				End If
				trans.Complete()
			End Using
		End If
		Call dbDisconnect()
	End Sub
	''' <summary>
	''' Always inserts, whatever the current id is, then overwrites id with the new row's id, so the
	''' object afterwards refers to the copy rather than to any earlier row.
	''' </summary>
	Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
		Call dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using trans As New Transactions.TransactionScope()
				Using cmd As DbCommand = NewCommand(MakeInsertQuery)
					Try
						Call cmd.ExecuteNonQuery()
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.NewLine & cmd.CommandText & ControlChars.NewLine & "and the error was: " & ex.Message, ex)
					End Try
				End Using
				Using cmd As DbCommand = NewCommand(GetLastRowIDQueryText)
					Try
						id = cmd.ExecuteScalar()
					Catch ex As Exception
						My.Application.Log.WriteException(ex)
						Throw New DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
					End Try
				End Using
				trans.Complete()
			End Using
		End If
		Call dbDisconnect()
	End Sub
	''' <summary>
	''' Removes the row matching the current id; the in-memory object keeps its values and id
	''' afterwards.
	''' </summary>
	Public Sub Delete() Implements ICommonDB.Delete
		Call dbConnect()
		Using trans As New Transactions.TransactionScope()
			Using cmd As DbCommand = NewCommand("DELETE FROM [ConsultationData] WHERE id=" & id)
				Try
					Call cmd.ExecuteNonQuery()
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & ControlChars.NewLine & cmd.CommandText & ControlChars.NewLine & "and the error was: " & ex.Message, ex)
				End Try
			End Using
			trans.Complete()
		End Using
		Call dbDisconnect()
	End Sub
	''' <summary>
	''' Matches theType exactly, so a subclass of a listed type falls through to the
	''' InvalidCastException. The single name fills both the first-name field and the full-name
	''' field of person-like targets. For example, name "Ann Lee" becomes firstName "Ann Lee" and
	''' nameFML "Ann Lee".
	''' </summary>
	Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
		If theType Is GetType(ConsultationData) Then
			Return Me
		ElseIf theType Is GetType(Criminal.MA.Person) Then
			Dim convObj As New Criminal.MA.Person With {
				.firstName = name,
				.nameFML = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(Divorce.Common.Child) Then
			Dim convObj As New Divorce.Common.Child With {
				.firstName = name,
				.fullName = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(Divorce.Common.Party) Then
			Dim convObj As New Divorce.Common.Party With {
				.firstName = name,
				.fullName = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(GenLit.MA.Person) Then
			Dim convObj As New GenLit.MA.Person With {
				.firstName = name,
				.fml = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
			Dim convObj As New PersonalInjury.MA.Person With {
				.firstName = name,
				.fml = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(Probate.Common.Person) Then
			Dim convObj As New Probate.Common.Person With {
				.firstName = name,
				.fml = name
			}
			Return convObj
		ElseIf theType Is GetType(RealEstate.Common.Person) Then
			Dim convObj As New RealEstate.Common.Person With {
				.firstName = name,
				.fml = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(WorkersComp.MA.Employee) Then
			Dim convObj As New WorkersComp.MA.Employee With {
				.firstName = name,
				.nameFML = name,
				.ssn = ssn
			}
			Return convObj
		ElseIf theType Is GetType(WorkersComp.MA.Employer) Then
			Dim convObj As New WorkersComp.MA.Employer With {
				.name = name
			}
			Return convObj
		ElseIf theType Is GetType(WorkersComp.MA.Insurer) Then
			Dim convObj As New WorkersComp.MA.Insurer With {
				.name = name
			}
			Return convObj
		ElseIf theType Is GetType(WorkersComp.MA.ThirdParty) Then
			Dim convObj As New WorkersComp.MA.ThirdParty With {
				.name = name
			}
			Return convObj
		ElseIf theType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
			Dim convObj As New WorkersComp.MA.ThirdPartyInsurer With {
				.name = name
			}
			Return convObj
		ElseIf theType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
			Dim convObj As New WorkersComp.MA.VocationalRehabilitation With {
				.name = name
			}
			Return convObj
		ElseIf theType Is GetType(TLCommon.CommonParty) Then
			Dim convObj As New TLCommon.CommonParty With {
				.firstName = name,
				.nameFML = name,
				.ssn = ssn,
				.role = "Consulted",
				.SourceObject = Me
			}
			Return convObj
		End If
		Throw New InvalidCastException("Object of type " & Me.GetType().Name & " cannot be converted to " & theType.Name & ".")
	End Function

	''' <summary>
	''' Lists only name and ssn, so the database supplies the id; the values go through
	''' QuoteStringSQL before being placed into the statement text.
	''' </summary>
	Private Function MakeInsertQuery() As String
		Dim query As String = "INSERT INTO [ConsultationData]" &
				" (name, ssn)" &
				" VALUES (" & _
					QuoteStringSQL(name) & ", " & _
					QuoteStringSQL(ssn) & _
				")"
		Return query
	End Function
	''' <summary>
	''' Targets the row by the current id and rewrites name and ssn; it changes no row when the id
	''' matches none.
	''' </summary>
	Private Function MakeUpdateQuery() As String
		Dim query As String = "UPDATE [ConsultationData]" & _
				" SET" & _
				" name=" & QuoteStringSQL(name) & "," & _
				" ssn=" & QuoteStringSQL(ssn) & _
				" WHERE id=" & id
		Return query
	End Function

	''' <summary>
	''' Reads the reader's current row, so the caller must already have called Read. A DBNull column
	''' keeps the default value, 0 for id and an empty string for name and ssn.
	''' </summary>
	Private Shared Function LoadData(ByRef theData As DbDataReader) As ConsultationData
		Dim result As New ConsultationData
		With result
			If Not IsDBNull(theData("id")) Then .id = theData("id")
			If Not IsDBNull(theData("name")) Then .name = theData("name")
			If Not IsDBNull(theData("ssn")) Then .ssn = theData("ssn")
		End With
		Return result
	End Function

	''' <summary>
	''' Returns an ArrayList of ConsultationData, one per row in table order as the reader gives
	''' them. The list is empty when the connection is not open or the table has no rows.
	''' </summary>
	Public Shared Function GetConsultations() As ArrayList
		Dim result As New ArrayList
		Call dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using cmd As DbCommand = NewCommand("SELECT * FROM [ConsultationData]")
				Try
					Using reader As DbDataReader = cmd.ExecuteReader()
						' Read already returns False on an empty result, so the HasRows test only
						' skips the loop early.
						If reader.HasRows Then
							While reader.Read()
								Dim temp As ConsultationData = LoadData(reader)
								result.Add(temp)
							End While
						End If
						reader.Close()
					End Using
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException("Error getting all consultations:" & ex.Message, ex)
				End Try
			End Using
		End If
		Call dbDisconnect()
		Return result
	End Function
	''' <summary>
	''' Returns a blank record with id 0 when the connection is not open or no row has theID, so
	''' callers cannot tell a missing row from a record that was never saved.
	''' </summary>
	Public Shared Function GetConsultationData(ByVal theID As Long) As ConsultationData
		Dim result As New ConsultationData
		Call dbConnect()
		If ConnectionState = ConnectionState.Open Then
			Using cmd As DbCommand = NewCommand("SELECT * FROM [ConsultationData] WHERE id=" & theID)
				Try
					Using reader As DbDataReader = cmd.ExecuteReader()
						If reader.HasRows Then
							' Only the first matching row is read; id is expected to pick out at
							' most one row.
							reader.Read()
							result = LoadData(reader)
						End If
						reader.Close()
					End Using
				Catch ex As Exception
					My.Application.Log.WriteException(ex)
					Throw New DataException("Error getting single consultation:" & ex.Message, ex)
				End Try
			End Using
		End If
		Call dbDisconnect()
		Return result
	End Function

End Class
