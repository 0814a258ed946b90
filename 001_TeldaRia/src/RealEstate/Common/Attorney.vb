' Holds an attorney on a real estate case as one row of reAttorneyInfo, with change notification,
' address formatting, persistence and conversion into the attorney classes of other practice
' areas. Every data setter goes through NotifyPropertyChanged, which raises PropertyChanged and
' sets hasChanged. The shared GetAttorney and GetAttorneys build objects from rows through
' LoadData, while Save, SaveAsNew and Delete write rows back, each calling dbConnect at its start
' and dbDisconnect at its end. After an INSERT the new row's id is read back into the object, so a
' later Save on it takes the UPDATE path.
Imports System.Data
Imports System.Data.Common
Imports System.Transactions
Imports System.ComponentModel
Imports System.Text

Namespace RealEstate.Common
''' <summary>
''' Attorney on a real estate case, stored as one row of reAttorneyInfo. Raises PropertyChanged on every
''' data field so bound views stay current.
''' </summary>
Public Class Attorney
    Implements ICommonDB
    Implements ComponentModel.INotifyPropertyChanged
    Implements ICommonAttorney

    ''' <summary>
    ''' Set by NotifyPropertyChanged on every data setter and never cleared by this class, so the
    ''' caller decides when to reset it.
    ''' </summary>
    Private m_hasChanged As Boolean
    Private m_id As Long
    Private m_case_id As Integer
    Private m_client_id As Integer

    Private m_fullName As String = String.Empty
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
    Private m_bboNum As String = String.Empty


#Region "Properties"
    ''' <summary>
    ''' Its setter stores the flag without raising PropertyChanged, so setting it never marks the
    ''' object changed a second time.
    ''' </summary>
    Public Property hasChanged() As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(ByVal value As Boolean)
            m_hasChanged = value
        End Set
    End Property
    ''' <summary>
    ''' The key used by Save, Delete and the UPDATE's WHERE clause; 0 on a new object, and replaced
    ''' by the row id after an INSERT.
    ''' </summary>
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

    Public Property fullName() As String
        Get
            Return m_fullName
        End Get
        Set(ByVal value As String)
            m_fullName = value
            NotifyPropertyChanged("fullName")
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
    ''' One-line address: parts are joined with ", " except the zip, which follows a single space,
    ''' and empty parts are skipped with their separators. For address1 "12 Oak St", empty address2,
    ''' city "Springfield", state "MA" and zip "01101" the result is "12 Oak St, Springfield, MA
    ''' 01101".
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim stAddress As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then stAddress.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                ' The Length check keeps a leading separator off when every earlier part was
                ' empty.
                If stAddress.Length > 0 Then stAddress.Append(", ")
                stAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If stAddress.Length > 0 Then stAddress.Append(", ")
                stAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If stAddress.Length > 0 Then stAddress.Append(", ")
                stAddress.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If stAddress.Length > 0 Then stAddress.Append(" ")
                stAddress.Append(zip)
            End If
            Return stAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Multi-line address with ControlChars.VerticalTab between lines; city, state and zip share
    ''' one line when present. With the same fields as AddressString it gives "12 Oak St", a
    ''' vertical tab, then "Springfield, MA 01101".
    ''' </summary>
    Public ReadOnly Property AddressBlock() As String
        Get
            Dim stAddress As New StringBuilder
            If Not String.IsNullOrEmpty(address1) Then stAddress.Append(address1)
            If Not String.IsNullOrEmpty(address2) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                ' State joins the city's line with ", "; with no city it starts a new line, or
                ' starts the text if nothing came before.
                If Not String.IsNullOrEmpty(city) Then stAddress.Append(", ") Else If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                ' Zip follows a space whenever city or state is on the line; only when both are
                ' empty does it start its own line. With city empty, state "MA" and zip "01101"
                ' the last line reads "MA 01101".
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then stAddress.Append(" ") Else If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(zip)
            End If
            Return stAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Same layout as AddressBlock, but with the firm name as the first line and BBO number, phone
    ''' and email each on a labelled line of its own after the city line.
    ''' </summary>
    Public ReadOnly Property AttorneyAddressBlock() As String
        Get
            Dim stAddress As New StringBuilder
            If Not String.IsNullOrEmpty(firmName) Then stAddress.Append(firmName)
            If Not String.IsNullOrEmpty(address1) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(address1)
            End If
            If Not String.IsNullOrEmpty(address2) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(address2)
            End If
            If Not String.IsNullOrEmpty(city) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(city)
            End If
            If Not String.IsNullOrEmpty(state) Then
                If Not String.IsNullOrEmpty(city) Then stAddress.Append(", ") Else If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If Not String.IsNullOrEmpty(city) Or Not String.IsNullOrEmpty(state) Then stAddress.Append(" ") Else If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append(zip)
            End If
            ' Each of these labelled lines is added only when its value is non-empty, so an
            ' attorney with no email ends at the phone line.
            If Not String.IsNullOrEmpty(bboNum) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append("BBO # ")
                stAddress.Append(bboNum)
            End If
            If Not String.IsNullOrEmpty(phone) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append("Phone: ")
                stAddress.Append(phone)
            End If
            If Not String.IsNullOrEmpty(email) Then
                If stAddress.Length > 0 Then stAddress.Append(ControlChars.VerticalTab)
                stAddress.Append("Email: ")
                stAddress.Append(email)
            End If
            Return stAddress.ToString
        End Get
    End Property
    ''' <summary>
    ''' Street lines only; address1 is appended even when empty, so an empty address1 and address2
    ''' "Suite 4" yield "Suite 4" with no leading comma.
    ''' </summary>
    Public ReadOnly Property StreetAddress() As String
        Get
            Dim stResponse As New StringBuilder
            stResponse.Append(address1)
            ' The comma is added only when both street lines have text.
            If stResponse.Length > 0 AndAlso address2.Length > 0 Then stResponse.Append(", ")
            stResponse.Append(address2)
            Return stResponse.ToString
        End Get
    End Property
    ''' <summary>
    ''' City, state and zip on one line, using the same separators as the end of AddressString;
    ''' empty parts are skipped, so only a zip gives just the zip.
    ''' </summary>
    Public ReadOnly Property CityStateZip() As String
        Get
            Dim stResponse As New StringBuilder
            If Not String.IsNullOrEmpty(city) Then stResponse.Append(city)
            If Not String.IsNullOrEmpty(state) Then
                If stResponse.Length > 0 Then stResponse.Append(", ")
                stResponse.Append(state)
            End If
            If Not String.IsNullOrEmpty(zip) Then
                If stResponse.Length > 0 Then stResponse.Append(" ")
                stResponse.Append(zip)
            End If
            Return stResponse.ToString
        End Get
    End Property
#End Region

    ''' <summary>
    ''' MemberwiseClone copies every field, including the PropertyChanged delegate, so handlers
    ''' attached to this object also receive change events raised by the copy.
    ''' </summary>
    Public Function ShallowCopy() As Attorney
        Return DirectCast(Me.MemberwiseClone(), Attorney)
    End Function

    ''' <summary>
    ''' Equal only for the same runtime type, the same hash, and equal values in every public
    ''' instance property declared on this class.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
            Return False
        End If

        ' A cheap early exit: objects whose id, fullName or bboNum differ almost always have
        ' different hashes, so the reflection loop below is skipped for them.
        If Not Me.GetHashCode().Equals(obj.GetHashCode()) Then Return False

        Dim t As Type = Me.GetType
        Dim u As Type = obj.GetType
        Dim pInfo() As System.Reflection.PropertyInfo
        Dim qInfo As Reflection.PropertyInfo
        Dim myValue As Object
        Dim urValue As Object
        Dim IsEqual As Boolean = False
        ' Get the Property information for the PI object
        pInfo = t.GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.DeclaredOnly)
        ' Loop through the property info and compare each one.
        For Each pi As System.Reflection.PropertyInfo In pInfo
            ' The lookup by name on the other object's type cannot miss, since both types were
            ' checked to be identical above.
            qInfo = u.GetProperty(pi.Name)
            myValue = pi.GetValue(Me, Nothing)
            urValue = qInfo.GetValue(obj, Nothing)
            ' The loop covers hasChanged and the read-only formatted address properties as well as
            ' the data fields, so two copies that differ only in hasChanged compare unequal.
            If (Not myValue Is Nothing) And (Not urValue Is Nothing) Then
                IsEqual = myValue.Equals(urValue)
            ElseIf (myValue Is Nothing) And (urValue Is Nothing) Then
                IsEqual = True
            Else
                IsEqual = False
            End If
            ' Stops at the first property that differs, leaving IsEqual False for the return.
            If Not IsEqual Then Exit For
        Next
        Return IsEqual
    End Function

    ''' <summary>
    ''' Built from id, fullName and bboNum only, so two objects that Equals accepts always share a
    ''' hash, as the early check in Equals relies on.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return id.GetHashCode Xor fullName.GetHashCode Xor bboNum.GetHashCode
    End Function

    ''' <summary>
    ''' Bound views and lists show the attorney by full name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return fullName
    End Function

    ''' <summary>
    ''' Removes the row whose id matches this object; the object itself keeps its values and id
    ''' afterwards.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        TL2Database.dbConnect()
        ' A failed delete rethrows as a DataException carrying the command text, so Complete below
        ' is reached only after the command succeeded.
        Using ts As New TransactionScope()
            Using deleteCMD As DbCommand = TL2Database.NewCommand("DELETE FROM [reAttorneyInfo] WHERE id=" & id)
                Try
                    deleteCMD.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New System.Data.DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & ControlChars.CrLf & deleteCMD.CommandText & ControlChars.CrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ts.Complete()
        End Using
        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Writes this object as a row: an existence check on id chooses UPDATE or INSERT, all within
    ''' one TransactionScope. When the connection does not open, nothing is written and no error is
    ''' raised.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope()
                ' True when a row with this id already exists. A new object has id 0, which
                ' normally matches no row, so it is inserted.
                Dim ExistsInDB As Boolean
                ' First we need to check whether that row has already been inserted.
                Using existsCmd As DbCommand = TL2Database.NewCommand("SELECT id FROM [reAttorneyInfo] WHERE id=" & id)
                    Try
                        Using reader As DbDataReader = existsCmd.ExecuteReader
                            ExistsInDB = reader.HasRows
                            reader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New System.Data.DataException("Error checking for existing entry:" & ex.Message, ex)
                    End Try
                End Using

                ' UPDATE rewrites every column except id from the current field values.
                If ExistsInDB Then
                    ' Then we can do an UPDATE.
                    Using updateCMD As DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
                        Try
                            updateCMD.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New System.Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.CrLf & updateCMD.CommandText & ControlChars.CrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    ' Then we do an INSERT.
                    Using insertCMD As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                        Try
                            insertCMD.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New System.Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.CrLf & insertCMD.CommandText & ControlChars.CrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    ' Read right after the INSERT so the new row's id is stored in this object;
                    ' assigning it through the property also sets hasChanged.
                    Using idCMD As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            id = CType(idCMD.ExecuteScalar, Long)
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New System.Data.DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Reached only when every command above succeeded, because each failure rethrows.
                ts.Complete()
            End Using
        End If
        TL2Database.dbDisconnect()
    End Sub
    ''' <summary>
    ''' Always inserts a new row, even when id already names one, then stores the new row's id; this
    ''' gives a copy of a saved attorney its own row.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using ts As New TransactionScope()
                Using insertCMD As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
                    Try
                        insertCMD.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New System.Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & ControlChars.CrLf & insertCMD.CommandText & ControlChars.CrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using
                Using idCMD As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                    Try
                        id = CType(idCMD.ExecuteScalar, Long)
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New System.Data.DataException("Error reading ID of newly-saved item:" & ex.Message, ex)
                    End Try
                End Using
                ts.Complete()
            End Using
        End If
        TL2Database.dbDisconnect()
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shared by every data setter, so a single place raises the event and flags the object as
    ''' changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        ' Set after raising the event, so a handler that reads hasChanged still sees its previous
        ' value during the event.
        hasChanged = True
    End Sub

    ''' <summary>
    ''' Returns this attorney in the form of another practice area's attorney class, mapping fields
    ''' by meaning where the names differ. Only case_id and client_id travel, and only into
    ''' CommonAttorney; id is never copied, so a converted object is not linked to this row.
    ''' </summary>
    Public Function ConvertTo(theType As System.Type) As Object Implements ICommonAttorney.ConvertTo
        ' The same type returns this instance itself, not a copy, so later edits to the result
        ' change this object.
        If theType Is GetType(RealEstate.Common.Attorney) Then
            Return Me
        ElseIf theType Is GetType(PersonalInjury.MA.Attorney) Then
            Return New PersonalInjury.MA.Attorney With { _
                .address1 = address1, _
                .address2 = address2, _
                .bboNum = bboNum, _
                .city = city, _
                .email = email, _
                .fax = fax, _
                .firmName = firmName, _
                .fullName = fullName, _
                .phone = phone, _
                .state = state, _
                .stateFull = stateFull, _
                .zip = zip _
            }
        ElseIf theType Is GetType(Divorce.Common.OpposingCounsel) Then
            ' In OpposingCounsel the firm name goes into firm rather than firmName.
            Return New Divorce.Common.OpposingCounsel With { _
                .address1 = address1, _
                .address2 = address2, _
                .bboNum = bboNum, _
                .city = city, _
                .email = email, _
                .fax = fax, _
                .firm = firmName, _
                .fullName = fullName, _
                .phone = phone, _
                .state = state, _
                .stateFull = stateFull, _
                .zip = zip _
            }
        ElseIf theType Is GetType(Criminal.MA.Attorney) Then
            ' The criminal attorney holds the BBO number in bbo and the full name in nameFML.
            Return New Criminal.MA.Attorney With { _
                .address1 = address1, _
                .address2 = address2, _
                .bbo = bboNum, _
                .city = city, _
                .email = email, _
                .fax = fax, _
                .firmName = firmName, _
                .nameFML = fullName, _
                .phone = phone, _
                .state = state, _
                .stateFull = stateFull, _
                .zip = zip _
            }
        ElseIf theType Is GetType(GenLit.MA.Attorney) Then
            Return New GenLit.MA.Attorney With { _
                .address1 = address1, _
                .address2 = address2, _
                .bboNum = bboNum, _
                .city = city, _
                .email = email, _
                .fax = fax, _
                .firmName = firmName, _
                .fullName = fullName, _
                .phone = phone, _
                .state = state, _
                .stateFull = stateFull, _
                .zip = zip _
            }
        ElseIf theType Is GetType(TLCommon.CommonAttorney) Then
            ' Common Client
            Dim tmpCA As New TLCommon.CommonAttorney
            tmpCA.case_id = case_id
            tmpCA.client_id = client_id
            tmpCA.bbo = bboNum
            ' Splits the full name on single spaces; RemoveEmptyEntries drops the empty parts that
            ' repeated spaces would leave.
            Dim tmpArray() As String = fullName.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            ' Two words become first and last name; three become first, middle and last.
            If tmpArray.Length = 2 Then
                tmpCA.firstName = tmpArray(0)
                tmpCA.lastName = tmpArray(1)
            ElseIf tmpArray.Length = 3 Then
                tmpCA.firstName = tmpArray(0)
                tmpCA.middleName = tmpArray(1)
                tmpCA.lastName = tmpArray(2)
            ElseIf tmpArray.Length > 3 Then
                tmpCA.firstName = tmpArray(0)
                tmpCA.middleName = tmpArray(1)
                tmpCA.lastName = tmpArray(2)
                For i As Integer = 3 To tmpArray.Length - 1
                    tmpCA.lastName &= " " & tmpArray(i)
                Next
            Else
                tmpCA.firstName = fullName
            End If
            tmpCA.nameFML = fullName
            tmpCA.firmName = firmName
            tmpCA.address1 = address1
            tmpCA.address2 = address2
            tmpCA.city = city
            tmpCA.state = state
            tmpCA.stateFull = stateFull
            tmpCA.zip = zip
            tmpCA.phone = phone
            tmpCA.fax = fax
            tmpCA.email = email

            ' Keeps a reference back to this attorney in the converted object.
            tmpCA.SourceObject = Me
            Return tmpCA
        ElseIf theType Is GetType(Probate.Common.Attorney) Then
            Return New Probate.Common.Attorney With { _
                .address1 = address1, _
                .address2 = address2, _
                .bboNum = bboNum, _
                .city = city, _
                .email = email, _
                .fax = fax, _
                .firmName = firmName, _
                .fullName = fullName, _
                .phone = phone, _
                .state = state, _
                .stateFull = stateFull, _
                .zip = zip _
            }
        Else
            ' Any target type not handled above is refused with an InvalidCastException naming
            ' both types.
            Throw New System.InvalidCastException("Attorney of type " & Me.GetType.Name & " cannot be converted to " & theType.Name & ".")
        End If
    End Function


    ''' <summary>
    ''' Leaves id out of the column list so the database assigns it; each column here lines up with
    ''' the value in the same position. case_id and client_id are written as bare numbers, and every
    ''' text field passes through QuoteStringSQL.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [reAttorneyInfo] (case_id, client_id, FullName, FirmName, Address1, Address2, City, State, StateFull, Zip, Phone, Fax, Email, BBONum) VALUES (" & case_id & ", " & client_id & ", " & _
            TL2Database.QuoteStringSQL(fullName) & ", " & _
            TL2Database.QuoteStringSQL(firmName) & ", " & _
            TL2Database.QuoteStringSQL(address1) & ", " & _
            TL2Database.QuoteStringSQL(address2) & ", " & _
            TL2Database.QuoteStringSQL(city) & ", " & _
            TL2Database.QuoteStringSQL(state) & ", " & _
            TL2Database.QuoteStringSQL(stateFull) & ", " & _
            TL2Database.QuoteStringSQL(zip) & ", " & _
            TL2Database.QuoteStringSQL(phone) & ", " & _
            TL2Database.QuoteStringSQL(fax) & ", " & _
            TL2Database.QuoteStringSQL(email) & ", " & _
            TL2Database.QuoteStringSQL(bboNum) & ")"
    End Function

    ''' <summary>
    ''' Writes every column, including case_id and client_id, and targets only the row whose id
    ''' equals this object's id.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [reAttorneyInfo] SET case_id=" & case_id & ", client_id=" & client_id & ", FullName=" & _
            TL2Database.QuoteStringSQL(fullName) & ", FirmName=" & _
            TL2Database.QuoteStringSQL(firmName) & ", Address1=" & _
            TL2Database.QuoteStringSQL(address1) & ", Address2=" & _
            TL2Database.QuoteStringSQL(address2) & ", City=" & _
            TL2Database.QuoteStringSQL(city) & ", State=" & _
            TL2Database.QuoteStringSQL(state) & ", StateFull=" & _
            TL2Database.QuoteStringSQL(stateFull) & ", Zip=" & _
            TL2Database.QuoteStringSQL(zip) & ", Phone=" & _
            TL2Database.QuoteStringSQL(phone) & ", Fax=" & _
            TL2Database.QuoteStringSQL(fax) & ", Email=" & _
            TL2Database.QuoteStringSQL(email) & ", BBONum=" & _
            TL2Database.QuoteStringSQL(bboNum) & " WHERE id=" & id
    End Function

    ''' <summary>
    ''' Builds an attorney from the reader's current row; NULL columns leave the field at its
    ''' default of 0 or an empty string. Because every assignment goes through a setter, the result
    ''' comes back with hasChanged True.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As System.Data.Common.DbDataReader) As Attorney
        Dim retAttorney As New Attorney
        With retAttorney
            If Not IsDBNull(theData.Item("id")) Then _
                .id = CType(theData.Item("id"), Long)
            ' case_id and client_id are also skipped when not numeric, leaving 0 instead of
            ' failing the cast.
            If Not IsDBNull(theData.Item("case_id")) AndAlso IsNumeric(theData.Item("case_id")) Then _
                .case_id = CType(theData.Item("case_id"), Integer)
            If Not IsDBNull(theData.Item("client_id")) AndAlso IsNumeric(theData.Item("client_id")) Then _
                .client_id = CType(theData.Item("client_id"), Integer)
            If Not IsDBNull(theData.Item("FullName")) Then _
                .fullName = CType(theData.Item("FullName"), String)
            If Not IsDBNull(theData.Item("FirmName")) Then _
                .firmName = CType(theData.Item("FirmName"), String)
            If Not IsDBNull(theData.Item("Address1")) Then _
                .address1 = CType(theData.Item("Address1"), String)
            If Not IsDBNull(theData.Item("Address2")) Then _
                .address2 = CType(theData.Item("Address2"), String)
            If Not IsDBNull(theData.Item("City")) Then _
                .city = CType(theData.Item("City"), String)
            If Not IsDBNull(theData.Item("State")) Then _
                .state = CType(theData.Item("State"), String)
            If Not IsDBNull(theData.Item("StateFull")) Then _
                .stateFull = CType(theData.Item("StateFull"), String)
            If Not IsDBNull(theData.Item("Zip")) Then _
                .zip = CType(theData.Item("Zip"), String)
            If Not IsDBNull(theData.Item("Phone")) Then _
                .phone = CType(theData.Item("Phone"), String)
            If Not IsDBNull(theData.Item("Fax")) Then _
                .fax = CType(theData.Item("Fax"), String)
            If Not IsDBNull(theData.Item("Email")) Then _
                .email = CType(theData.Item("Email"), String)
            If Not IsDBNull(theData.Item("BBONum")) Then _
                .bboNum = CType(theData.Item("BBONum"), String)
        End With
        Return retAttorney
    End Function

    ''' <summary>
    ''' A missing, empty or non-numeric id, an id with no row, or a connection that does not open
    ''' all return a blank Attorney with id 0 and hasChanged False.
    ''' </summary>
    Public Shared Function GetAttorney(ByVal theID As String) As Attorney
        Dim retAttorney As New Attorney
        ' Nothing reaches the Length check, because IsNumeric returns False for it and OrElse
        ' returns first.
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return retAttorney
        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            ' The id is placed in the SQL text as given, after the numeric check above.
            Using readCMD As DbCommand = TL2Database.NewCommand("SELECT * FROM [reAttorneyInfo] WHERE id=" & theID)
                Try
                    Using reader As DbDataReader = readCMD.ExecuteReader
                        ' Only the first row is read; id picks out at most one row.
                        If reader.HasRows Then
                            reader.Read()
                            retAttorney = LoadData(reader)
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New System.Data.DataException("Error getting single party:" & ex.Message, ex)
                End Try
            End Using
        End If
        TL2Database.dbDisconnect()
        Return retAttorney
    End Function

    ''' <summary>
    ''' Returns an ArrayList of Attorney objects, one per row of reAttorneyInfo, with no ORDER BY,
    ''' so the order is whatever the database returns. An empty table or a connection that does not
    ''' open gives an empty list.
    ''' </summary>
    Public Shared Function GetAttorneys() As ArrayList
        Dim theAttorneys As New ArrayList

        TL2Database.dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using readCMD As DbCommand = TL2Database.NewCommand("SELECT * FROM [reAttorneyInfo]")
                Try
                    Using reader As DbDataReader = readCMD.ExecuteReader
                        ' Each Read moves to the next row and LoadData builds a separate object
                        ' from it.
                        If reader.HasRows Then
                            Do While reader.Read
                                theAttorneys.Add(LoadData(reader))
                            Loop
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New System.Data.DataException("Error getting attorneys:" & ex.Message, ex)
                End Try
            End Using
        End If
        TL2Database.dbDisconnect()
        Return theAttorneys
    End Function
End Class
End Namespace
