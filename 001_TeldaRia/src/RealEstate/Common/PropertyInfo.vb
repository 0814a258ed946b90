' Holds one real-estate record, made of name, address, registry and title fields, and maps it to
' the reInfo table. Every property setter goes through NotifyPropertyChanged, which raises
' PropertyChanged and sets hasChanged. Read-only properties build address text from the stored
' fields. Save looks for a row with the current id and runs either an UPDATE or an INSERT, reading
' back the new id after an insert. SaveAsNew always inserts, and GetProperty loads one row through
' LoadData. The database methods call TL2Database.dbConnect first and TL2Database.dbDisconnect as
' their last step.
Imports System.Data.Common
Imports System.Transactions
Imports System.ComponentModel

Namespace RealEstate.Common
    ''' <summary>
    ''' Delete, Save and SaveAsNew are the ICommonDB members. INotifyPropertyChanged is met by the
    ''' PropertyChanged event, which fires on every property assignment.
    ''' </summary>
    Public Class PropertyInfo : Implements ICommonDB, INotifyPropertyChanged

        ''' <summary>
        ''' Only NotifyPropertyChanged sets this to True, and nothing in this class sets it back to
        ''' False. A Save does not clear it, and neither does a load, because LoadData assigns
        ''' through the setters. An object returned by GetProperty therefore already reports True.
        ''' </summary>
        Private m_hasChanged As Boolean

        ''' <summary>
        ''' True if any changes have been made to this object since it was loaded/initialized/last-saved
        ''' </summary>
        Public Property hasChanged As Boolean
            Get
                Return m_hasChanged
            End Get
            Set(ByVal value As Boolean)
                m_hasChanged = value
            End Set
        End Property

#Region "Property Info"

        ''' <summary>
        ''' Stays 0 until LoadData copies a row's id or an insert in Save or SaveAsNew reads back
        ''' the new row's id.
        ''' </summary>
        Private m_id As Long
        ''' <summary>
        ''' The string fields start as String.Empty rather than Nothing. GetHashCode and
        ''' StreetAddress call members on them directly, so they rely on no caller assigning
        ''' Nothing.
        ''' </summary>
        Private m_name As String = String.Empty, m_address1 As String = String.Empty, m_address2 As String = String.Empty, m_unitNum As String = String.Empty
        Private m_city As String = String.Empty, m_state As String = String.Empty, m_stateFull As String = String.Empty, m_zip As String = String.Empty, m_county As String = String.Empty
        Private m_regName As String = String.Empty, m_regBook As String = String.Empty, m_regPage As String = String.Empty, m_regCert As String = String.Empty
        Private m_description As String = String.Empty, m_encumbrances As String = String.Empty, m_closingDate As String = String.Empty

        Private m_titleNum As String = String.Empty, m_titleDistrict As String = String.Empty, m_titleCounty As String = String.Empty, m_titleBook As String = String.Empty, m_titlePage As String = String.Empty, m_titleDocNum As String = String.Empty

        Public Property id() As Long
            Get
                Return m_id
            End Get
            Set(ByVal value As Long)
                m_id = value
                ' Every setter stores the value and then notifies, with no check for an unchanged
                ' value. Assigning the same value again still raises PropertyChanged and marks the
                ' object changed.
                NotifyPropertyChanged("id")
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
        Public Property unitNum() As String
            Get
                Return m_unitNum
            End Get
            Set(ByVal value As String)
                m_unitNum = value
                NotifyPropertyChanged("unitNum")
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
            Set(ByVal value As String)
                m_state = value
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
        Public Property county() As String
            Get
                Return m_county
            End Get
            Set(ByVal value As String)
                m_county = value
                NotifyPropertyChanged("county")
            End Set
        End Property
        Public Property regName() As String
            Get
                Return m_regName
            End Get
            Set(ByVal value As String)
                m_regName = value
                NotifyPropertyChanged("regName")
            End Set
        End Property
        Public Property regBook() As String
            Get
                Return m_regBook
            End Get
            Set(ByVal value As String)
                m_regBook = value
                NotifyPropertyChanged("regBook")
            End Set
        End Property
        Public Property regPage() As String
            Get
                Return m_regPage
            End Get
            Set(ByVal value As String)
                m_regPage = value
                NotifyPropertyChanged("regPage")
            End Set
        End Property
        Public Property regCert() As String
            Get
                Return m_regCert
            End Get
            Set(ByVal value As String)
                m_regCert = value
                NotifyPropertyChanged("regCert")
            End Set
        End Property
        Public Property description() As String
            Get
                Return m_description
            End Get
            Set(ByVal value As String)
                m_description = value
                NotifyPropertyChanged("description")
            End Set
        End Property
        Public Property encumbrances() As String
            Get
                Return m_encumbrances
            End Get
            Set(ByVal value As String)
                m_encumbrances = value
                NotifyPropertyChanged("encumbrances")
            End Set
        End Property
        ''' <summary>
        ''' The closing date is kept as free text. It is quoted into SQL like every other string
        ''' field, so no date parsing or validation happens here.
        ''' </summary>
        Public Property closingDate() As String
            Get
                Return m_closingDate
            End Get
            Set(ByVal value As String)
                m_closingDate = value
                NotifyPropertyChanged("closingDate")
            End Set
        End Property
        Public Property titleNum() As String
            Get
                Return m_titleNum
            End Get
            Set(ByVal value As String)
                m_titleNum = value
                NotifyPropertyChanged("titleNum")
            End Set
        End Property
        Public Property titleDistrict() As String
            Get
                Return m_titleDistrict
            End Get
            Set(ByVal value As String)
                m_titleDistrict = value
                NotifyPropertyChanged("titleDistrict")
            End Set
        End Property
        Public Property titleCounty() As String
            Get
                Return m_titleCounty
            End Get
            Set(ByVal value As String)
                m_titleCounty = value
                NotifyPropertyChanged("titleCounty")
            End Set
        End Property
        Public Property titleBook() As String
            Get
                Return m_titleBook
            End Get
            Set(ByVal value As String)
                m_titleBook = value
                NotifyPropertyChanged("titleBook")
            End Set
        End Property
        Public Property titlePage() As String
            Get
                Return m_titlePage
            End Get
            Set(ByVal value As String)
                m_titlePage = value
                NotifyPropertyChanged("titlePage")
            End Set
        End Property
        Public Property titleDocNum() As String
            Get
                Return m_titleDocNum
            End Get
            Set(ByVal value As String)
                m_titleDocNum = value
                NotifyPropertyChanged("titleDocNum")
            End Set
        End Property
#End Region

        Public ReadOnly Property AddressString() As String
            Get
                ' Joins the non-empty parts in a fixed order. A part gets a ", " before it only
                ' when something already precedes it, so the result never starts with a separator.
                Dim ret As New System.Text.StringBuilder
                If Not String.IsNullOrEmpty(address1) Then ret.Append(address1)
                If Not String.IsNullOrEmpty(address2) Then
                    If ret.Length > 0 Then ret.Append(", ")
                    ret.Append(address2)
                End If
                If Not String.IsNullOrEmpty(unitNum) Then
                    If ret.Length > 0 Then ret.Append(", ")
                    ret.Append(unitNum)
                End If
                If Not String.IsNullOrEmpty(city) Then
                    If ret.Length > 0 Then ret.Append(", ")
                    ret.Append(city)
                End If
                If Not String.IsNullOrEmpty(county) Then
                    If ret.Length > 0 Then ret.Append(", ")
                    ' The county is followed by the literal word " County". For example, "Greene"
                    ' becomes "Greene County".
                    ret.Append(county).Append(" County")
                End If
                If Not String.IsNullOrEmpty(state) Then
                    If ret.Length > 0 Then ret.Append(", ")
                    ret.Append(state)
                End If
                If Not String.IsNullOrEmpty(zip) Then
                    ' The zip is joined with a space instead of a comma, so it sits beside the
                    ' state. For example, address1 "12 Oak St", city "Springfield", county
                    ' "Greene", state "MO" and zip "65801" give "12 Oak St, Springfield, Greene
                    ' County, MO 65801". With only the zip set, the result is "65801".
                    If ret.Length > 0 Then ret.Append(" ")
                    ret.Append(zip)
                End If
                Return ret.ToString
            End Get
        End Property

        Public ReadOnly Property StreetAddress() As String
            Get
                Dim ret As New System.Text.StringBuilder
                ' Appends address1 and address2 without empty checks. The comma is added only when
                ' both are non-empty: "12 Oak St" and "Apt 4" give "12 Oak St, Apt 4", while an
                ' empty address1 gives just "Apt 4". The .Length call requires address2 to be
                ' non-Nothing.
                ret.Append(address1)
                If ret.Length > 0 AndAlso address2.Length > 0 Then ret.Append(", ")
                ret.Append(address2)
                Return ret.ToString
            End Get
        End Property

        Public ReadOnly Property CityStateZip() As String
            Get
                Dim ret As New System.Text.StringBuilder
                ' Yields, for example, "Springfield, MO 65801". With no city it yields "MO 65801",
                ' and with only a zip it yields "65801".
                If Not String.IsNullOrEmpty(city) Then ret.Append(city)
                If Not String.IsNullOrEmpty(state) Then
                    If ret.Length > 0 Then ret.Append(", ")
                    ret.Append(state)
                End If
                If Not String.IsNullOrEmpty(zip) Then
                    If ret.Length > 0 Then ret.Append(" ")
                    ret.Append(zip)
                End If
                Return ret.ToString
            End Get
        End Property

        Public ReadOnly Property AddressBlock() As String
            Get
                ' Builds a multi-line block with vbVerticalTab as the line break. The street lines
                ' and the city each start a new line, while state and zip stay on the city's line.
                Dim ret As New System.Text.StringBuilder
                If Not String.IsNullOrEmpty(address1) Then ret.Append(address1)
                If Not String.IsNullOrEmpty(address2) Then
                    If ret.Length > 0 Then ret.Append(vbVerticalTab)
                    ret.Append(address2)
                End If
                If Not String.IsNullOrEmpty(city) Then
                    If ret.Length > 0 Then ret.Append(vbVerticalTab)
                    ret.Append(city)
                End If
                If Not String.IsNullOrEmpty(state) Then
                    ' In Visual Basic string comparison, Nothing equals an empty string, so this
                    ' test is true only for a non-empty city. The state then follows the city with
                    ' ", ". Otherwise the state starts its own line, if anything precedes it.
                    If Not (city = Nothing) Then
                        ret.Append(", ")
                    ElseIf ret.Length > 0 Then
                        ret.Append(vbVerticalTab)
                    End If
                    ret.Append(state)
                End If
                If Not String.IsNullOrEmpty(zip) Then
                    ' The zip follows the city or the state with a space, and starts its own line
                    ' only when both are empty. For example, "12 Oak St", "Springfield", "MO" and
                    ' "65801" give "12 Oak St", a vertical tab, then "Springfield, MO 65801".
                    If (Not (city = Nothing)) Or (Not (state = Nothing)) Then
                        ret.Append(" ")
                    ElseIf ret.Length > 0 Then
                        ret.Append(vbVerticalTab)
                    End If
                    ret.Append(zip)
                End If
                Return ret.ToString
            End Get
        End Property

        Public Function ShallowCopy() As PropertyInfo
            ' MemberwiseClone copies every field, including m_hasChanged and the handlers
            ' subscribed to PropertyChanged. Handlers attached to the original are therefore also
            ' called by the copy's setters. Strings are immutable, so setting a field on one
            ' object does not alter the other.
            Return DirectCast(Me.MemberwiseClone(), PropertyInfo)
        End Function

        Overrides Function Equals(ByVal obj As Object) As Boolean
            ' Objects of different runtime types never compare equal, and neither does Nothing.
            If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
                Return False
            End If
            ' Rejects early on differing hash codes, since equal objects must hash alike. It then
            ' falls through to the full property comparison, because different objects can share a
            ' hash.
            If Not Me.GetHashCode.Equals(obj.GetHashCode) Then
                Return False
            End If
            Dim myType As Type = Me.GetType
            Dim otherType As Type = obj.GetType
            ' Reflects over the public instance properties declared in this class. That set
            ' includes hasChanged and the computed address properties, so two records with
            ' identical data but different hasChanged values compare unequal.
            Dim myProps() As System.Reflection.PropertyInfo = myType.GetProperties(System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)

            Dim isEqual As Boolean = False
            For Each myProp As System.Reflection.PropertyInfo In myProps
                Dim objProp As System.Reflection.PropertyInfo = otherType.GetProperty(myProp.Name)
                Dim myVal As Object = myProp.GetValue(Me, Nothing)
                Dim objVal As Object = objProp.GetValue(obj, Nothing)
                ' Boxed values are compared with their own Equals. Two Nothing values count as
                ' equal, and Nothing against a value counts as unequal.
                If myVal IsNot Nothing And objVal IsNot Nothing Then
                    isEqual = myVal.Equals(objVal)
                ElseIf myVal Is Nothing And objVal Is Nothing Then
                    isEqual = True
                Else
                    isEqual = False
                End If
                ' Stops at the first differing property. Reaching the end of the loop means every
                ' compared property matched.
                If Not isEqual Then Return False
            Next
            Return isEqual
        End Function

        Overrides Function GetHashCode() As Integer
            ' XORs the hash of the id with the hashes of every string field. hasChanged is left
            ' out, so records that differ only in that flag hash alike. XOR does not depend on
            ' order, so swapping the values of two fields gives the same hash, and Equals then
            ' tells such records apart. The result changes whenever a field changes, so a record
            ' should not be modified while it is used as a hashed key.
            Return id.GetHashCode Xor name.GetHashCode Xor address1.GetHashCode Xor address2.GetHashCode Xor _
            unitNum.GetHashCode Xor city.GetHashCode Xor state.GetHashCode Xor stateFull.GetHashCode Xor county.GetHashCode Xor _
            zip.GetHashCode Xor regName.GetHashCode Xor regBook.GetHashCode Xor _
            regPage.GetHashCode Xor regCert.GetHashCode Xor description.GetHashCode Xor encumbrances.GetHashCode Xor closingDate.GetHashCode Xor _
            titleNum.GetHashCode Xor titleDistrict.GetHashCode Xor titleCounty.GetHashCode Xor titleBook.GetHashCode Xor titlePage.GetHashCode Xor titleDocNum.GetHashCode
        End Function

        Overrides Function ToString() As String
            ' Shows the record by its name. A record with no name displays as an empty string.
            Return name
        End Function

#Region "Database"

        Public Sub Delete() Implements ICommonDB.Delete
            ' Delete does not check the connection state, unlike Save and SaveAsNew.
            TL2Database.dbConnect()

            Using trans As New TransactionScope
                ' The id is a Long, so the concatenated WHERE clause contains only digits.
                Using delComm As DbCommand = TL2Database.NewCommand("DELETE FROM [reInfo] WHERE id=" & id)
                    Try
                        delComm.ExecuteNonQuery()
                    Catch ex As Exception
                        ' The exception is logged before it is wrapped. The DataException text
                        ' includes the failing SQL, and the original exception is kept as the
                        ' inner exception.
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & ControlChars.NewLine & _
                            delComm.CommandText & ControlChars.NewLine & _
                            "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                ' Complete must be reached before the scope is disposed. An exception thrown above
                ' skips it, and disposing the scope then rolls the delete back.
                trans.Complete()
            End Using
            TL2Database.dbDisconnect()
        End Sub

        Public Sub Save() Implements ICommonDB.Save
            TL2Database.dbConnect()

            ' Save does nothing unless dbConnect left the connection open. In that case no
            ' exception is raised and the record is silently not written.
            If TL2Database.ConnectionState = Data.ConnectionState.Open Then
                Using trans As New TransactionScope
                    Dim doUpdate As Boolean
                    ' The existence check decides between UPDATE and INSERT. For example, a record
                    ' loaded with id 7 whose row still exists is updated with "WHERE id=7". A new
                    ' record with id 0 and no row 0 is inserted instead.
                    Using comm As DbCommand = TL2Database.NewCommand("SELECT id FROM [reInfo] WHERE id=" & id)
                        Try
                            Using reader As DbDataReader = comm.ExecuteReader
                                doUpdate = reader.HasRows
                                ' The reader is closed before the next command runs. Many ADO.NET
                                ' providers refuse a new command on a connection that still has an
                                ' open reader.
                                reader.Close()
                            End Using
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                        End Try
                    End Using
                    If doUpdate Then
                        Using saveComm As DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
                            Try
                                saveComm.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.NewLine & _
                                    saveComm.CommandText & ControlChars.NewLine & _
                                    "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                    Else
                        Using saveComm As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                            Try
                                saveComm.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.NewLine & _
                                    saveComm.CommandText & ControlChars.NewLine & _
                                    "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                        ' Runs directly after the insert and before Complete, so the last-row-id
                        ' query reports the row this insert created.
                        Using lastId As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                            Try
                                ' Assigning through the id setter raises PropertyChanged for "id"
                                ' and leaves hasChanged True.
                                id = CLng(lastId.ExecuteScalar)
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                            End Try
                        End Using
                    End If

                    trans.Complete()
                End Using
            End If

            TL2Database.dbDisconnect()
        End Sub

        Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
            ' SaveAsNew ignores the current id, since MakeInsertQuery does not write it. It then
            ' replaces the id with the new row's id, so the object points at the copy from then on
            ' and the row it came from is left unchanged.
            TL2Database.dbConnect()

            If TL2Database.ConnectionState = Data.ConnectionState.Open Then
                Using trans As New TransactionScope
                    Using saveComm As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                        Try
                            saveComm.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.NewLine & _
                                saveComm.CommandText & ControlChars.NewLine & _
                                "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    Using lastId As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            id = CLng(lastId.ExecuteScalar)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                    ' As in Save, an exception thrown before this line leaves the insert
                    ' uncommitted when the scope is disposed.
                    trans.Complete()
                End Using
            End If

            TL2Database.dbDisconnect()
        End Sub

#End Region

        ''' <summary>
        ''' Raised once per property assignment, with the property's name as the argument. This
        ''' includes the assignments LoadData makes while building an object.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            ' Debug.Print only produces output in builds where the DEBUG symbol is defined.
            Debug.Print("NotifyPropertyChanged: " & propertyName)
            ' The event is raised before hasChanged is set. During the first change, handlers
            ' still see the old hasChanged value.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            hasChanged = True
        End Sub

#Region "private db"

        Private Function MakeInsertQuery() As String
            ' The column list and the value list must stay in the same order, with 22 entries
            ' each; note that County comes before Zip in both. The id column is left out so the
            ' database assigns it. Each string value is passed through TL2Database.QuoteStringSQL
            ' before it is concatenated.
            Return "INSERT INTO [reInfo] (Name, Address1, Address2, UnitNum, City, State, StateFull, County, Zip, RegName, RegBook, RegPage, RegCert, Description, Encumbrances," & _
                " closingDate, titleNum, titleDistrict, titleCounty, titleBook, titlePage, titleDocNum) VALUES (" & TL2Database.QuoteStringSQL(name) & ", " & _
                TL2Database.QuoteStringSQL(address1) & ", " & TL2Database.QuoteStringSQL(address2) & ", " & TL2Database.QuoteStringSQL(unitNum) & ", " & _
                TL2Database.QuoteStringSQL(city) & ", " & TL2Database.QuoteStringSQL(state) & ", " & TL2Database.QuoteStringSQL(stateFull) & ", " & TL2Database.QuoteStringSQL(county) & ", " & TL2Database.QuoteStringSQL(zip) & ", " & _
                TL2Database.QuoteStringSQL(regName) & ", " & TL2Database.QuoteStringSQL(regBook) & ", " & TL2Database.QuoteStringSQL(regPage) & ", " & TL2Database.QuoteStringSQL(regCert) & ", " & TL2Database.QuoteStringSQL(description) & ", " & TL2Database.QuoteStringSQL(encumbrances) & ", " & _
                TL2Database.QuoteStringSQL(closingDate) & ", " & _
                TL2Database.QuoteStringSQL(titleNum) & ", " & TL2Database.QuoteStringSQL(titleDistrict) & ", " & TL2Database.QuoteStringSQL(titleCounty) & ", " & _
                TL2Database.QuoteStringSQL(titleBook) & ", " & TL2Database.QuoteStringSQL(titlePage) & ", " & TL2Database.QuoteStringSQL(titleDocNum) & ")"
        End Function

        Private Function MakeUpdateQuery() As String
            ' Writes the same 22 columns as the insert and selects the row by id. The id is never
            ' changed by an update. A column added to the insert must also be added here, and to
            ' LoadData.
            Return "UPDATE [reInfo] SET Name=" & TL2Database.QuoteStringSQL(name) & ", Address1=" & TL2Database.QuoteStringSQL(address1) & ", " & _
            "Address2=" & TL2Database.QuoteStringSQL(address2) & ", UnitNum=" & TL2Database.QuoteStringSQL(unitNum) & ", City=" & TL2Database.QuoteStringSQL(city) & ", " & _
            "State=" & TL2Database.QuoteStringSQL(state) & ", StateFull=" & TL2Database.QuoteStringSQL(stateFull) & ", County=" & TL2Database.QuoteStringSQL(county) & ", Zip=" & TL2Database.QuoteStringSQL(zip) & ", RegName=" & TL2Database.QuoteStringSQL(regName) & ", RegBook=" & TL2Database.QuoteStringSQL(regBook) & ", " & _
            "RegPage=" & TL2Database.QuoteStringSQL(regPage) & ", RegCert=" & TL2Database.QuoteStringSQL(regCert) & ", Description=" & TL2Database.QuoteStringSQL(description) & ", Encumbrances=" & TL2Database.QuoteStringSQL(encumbrances) & ", closingDate=" & TL2Database.QuoteStringSQL(closingDate) & ", " & _
            "titleNum=" & TL2Database.QuoteStringSQL(titleNum) & ", titleDistrict=" & TL2Database.QuoteStringSQL(titleDistrict) & ", titleCounty=" & TL2Database.QuoteStringSQL(titleCounty) & ", " & _
            "titleBook=" & TL2Database.QuoteStringSQL(titleBook) & ", titlePage=" & TL2Database.QuoteStringSQL(titlePage) & ", titleDocNum=" & TL2Database.QuoteStringSQL(titleDocNum) & " " & _
            "WHERE id=" & id
        End Function

        Private Shared Function LoadData(ByRef theData As DbDataReader) As PropertyInfo
            ' The reader must already be positioned on a row. Column lookups are by name and must
            ' match the names used in MakeInsertQuery.
            Dim ret As New PropertyInfo
            With ret
                ' A DBNull column is skipped, leaving the default of 0 or String.Empty. Each
                ' non-null column is assigned through its setter, which raises PropertyChanged and
                ' sets hasChanged to True.
                If Not IsDBNull(theData.Item("id")) Then .id = CLng(theData.Item("id"))
                If Not IsDBNull(theData.Item("Name")) Then .name = CStr(theData.Item("Name"))
                If Not IsDBNull(theData.Item("Address1")) Then .address1 = CStr(theData.Item("Address1"))
                If Not IsDBNull(theData.Item("Address2")) Then .address2 = CStr(theData.Item("Address2"))
                If Not IsDBNull(theData.Item("UnitNum")) Then .unitNum = CStr(theData.Item("UnitNum"))
                If Not IsDBNull(theData.Item("City")) Then .city = CStr(theData.Item("City"))
                If Not IsDBNull(theData.Item("State")) Then .state = CStr(theData.Item("State"))
                If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CStr(theData.Item("StateFull"))
                If Not IsDBNull(theData.Item("County")) Then .county = CStr(theData.Item("County"))
                If Not IsDBNull(theData.Item("Zip")) Then .zip = CStr(theData.Item("Zip"))
                If Not IsDBNull(theData.Item("RegName")) Then .regName = CStr(theData.Item("RegName"))
                If Not IsDBNull(theData.Item("RegBook")) Then .regBook = CStr(theData.Item("RegBook"))
                If Not IsDBNull(theData.Item("RegPage")) Then .regPage = CStr(theData.Item("RegPage"))
                If Not IsDBNull(theData.Item("RegCert")) Then .regCert = CStr(theData.Item("RegCert"))
                If Not IsDBNull(theData.Item("Description")) Then .description = CStr(theData.Item("Description"))
                If Not IsDBNull(theData.Item("Encumbrances")) Then .encumbrances = CStr(theData.Item("Encumbrances"))
                If Not IsDBNull(theData.Item("closingDate")) Then .closingDate = CStr(theData.Item("closingDate"))
                If Not IsDBNull(theData.Item("titleNum")) Then .titleNum = CStr(theData.Item("titleNum"))
                If Not IsDBNull(theData.Item("titleDistrict")) Then .titleDistrict = CStr(theData.Item("titleDistrict"))
                If Not IsDBNull(theData.Item("titleCounty")) Then .titleCounty = CStr(theData.Item("titleCounty"))
                If Not IsDBNull(theData.Item("titleBook")) Then .titleBook = CStr(theData.Item("titleBook"))
                If Not IsDBNull(theData.Item("titlePage")) Then .titlePage = CStr(theData.Item("titlePage"))
                If Not IsDBNull(theData.Item("titleDocNum")) Then .titleDocNum = CStr(theData.Item("titleDocNum"))
            End With
            Return ret
        End Function

        Public Shared Function GetProperty(ByVal theID As String) As PropertyInfo
            ' A blank record with id 0 and empty strings is returned, rather than Nothing, in
            ' three cases: the id text is rejected, the connection is not open, or no row matches.
            Dim ret As New PropertyInfo
            If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return ret

            TL2Database.dbConnect()

            If TL2Database.ConnectionState = Data.ConnectionState.Open Then
                ' theID has passed the IsNumeric check, so it goes into the query as text,
                ' unchanged.
                Using getComm As DbCommand = TL2Database.NewCommand("SELECT * FROM [reInfo] WHERE id=" & theID)
                    Try
                        Using reader As DbDataReader = getComm.ExecuteReader
                            If reader.HasRows Then
                                ' Read moves onto the first result row, and only that row is
                                ' loaded into the returned object.
                                reader.Read()
                                ret = LoadData(reader)
                            End If
                            reader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error getting single property: " & ex.Message, ex)
                    End Try
                End Using
            End If

            TL2Database.dbDisconnect()
            Return ret
        End Function

#End Region

    End Class
End Namespace
