' Holds one party record (a name, a primary address set, a PO-prefixed address set, a term
' expiration date, coType, cRef and an applicant flag) and persists it in the CorporateParties
' table. Every setter marks the instance dirty through hasChanged when the value really changes
' and raises PropertyChanged on each assignment. Read-only properties join the address fields into
' single-line strings or vertical-tab separated blocks, and Equals and GetHashCode compare
' instances by their data. The shared GetParty and GetParties methods build instances through
' LoadData, which clears the dirty flag; Save either updates the row or inserts it and reads back
' the new id. Every database method calls TL2Database.dbConnect first and dbDisconnect last, and
' writes run inside a TransactionScope.
Imports System.ComponentModel
Imports System.Text
Imports Microsoft.VisualBasic

Namespace Corporate.MA
Public Class Party
    Implements ICommonDB, INotifyPropertyChanged, ICommonParty

    ''' <summary>
    ''' Dirty flag. A setter turns it on only when the new value differs from the stored one, and
    ''' LoadData turns it off after filling a freshly read instance.
    ''' </summary>
    Private m_hasChanged As Boolean

    ''' <summary>
    ''' Key of the row in CorporateParties. It stays 0 (the Long default) until Save or SaveAsNew
    ''' inserts the row and copies back the id the database assigned.
    ''' </summary>
    Private m_id As Long

    ''' <summary>
    ''' String fields start as String.Empty rather than Nothing, so a new instance can be formatted
    ''' by StreetAddress (which calls .Length) and hashed by GetHashCode right away.
    ''' </summary>
    Private m_fullName As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_county As String = String.Empty

    ''' <summary>
    ''' The PO-prefixed set mirrors the primary address fields; every formatting property below has
    ''' a PO twin that follows the same rules.
    ''' </summary>
    Private m_POaddress1 As String = String.Empty
    Private m_POaddress2 As String = String.Empty
    Private m_POcity As String = String.Empty
    Private m_POstate As String = String.Empty
    Private m_POstateFull As String = String.Empty
    Private m_POzip As String = String.Empty
    Private m_POcounty As String = String.Empty

    ''' <summary>
    ''' Kept as text, not as a date, so it is saved, loaded and compared exactly as typed.
    ''' </summary>
    Private m_termExpirationDate As String = String.Empty
    Private m_coType As String = String.Empty

    ''' <summary>
    ''' Stored as text. GetParties matches it against a numeric case id converted to a string, and
    ''' ConvertTo parses it with CInt, so it is expected to hold an integer.
    ''' </summary>
    Private m_cRef As String = String.Empty

    ''' <summary>
    ''' Written into SQL as Boolean.ToString, that is the literal True or False.
    ''' </summary>
    Private m_isApplicant As Boolean

    ''' <summary>
    ''' Plain flag with a public setter so callers can reset it themselves; changing it raises no
    ''' PropertyChanged.
    ''' </summary>
    Public Property hasChanged As Boolean
        Get
            Return m_hasChanged
        End Get
        Set(ByVal value As Boolean)
            m_hasChanged = value
        End Set
    End Property

    Public Property id As Long
        Get
            Return Me.m_id
        End Get
        Set(ByVal value As Long)
            ' The comparison runs before the assignment, so hasChanged turns on only for a real
            ' change, while PropertyChanged below is raised on every set, even when the same value
            ' is assigned again.
            If Not Me.m_id = value Then
                hasChanged = True
            End If
            Me.m_id = value
            Me.NotifyPropertyChanged("id")
        End Set
    End Property

    Public Property fullName As String
        Get
            Return Me.m_fullName
        End Get
        Set(ByVal value As String)
            ' VB's string = operator treats Nothing and an empty string as equal, so replacing
            ' String.Empty with Nothing does not mark the party as changed.
            If Not Me.m_fullName = value Then
                hasChanged = True
            End If
            Me.m_fullName = value
            Me.NotifyPropertyChanged("fullName")
        End Set
    End Property

    Public Property address1 As String
        Get
            Return Me.m_address1
        End Get
        Set(ByVal value As String)
            If Not Me.m_address1 = value Then
                hasChanged = True
            End If
            Me.m_address1 = value
            Me.NotifyPropertyChanged("address1")
        End Set
    End Property

    Public Property address2 As String
        Get
            Return Me.m_address2
        End Get
        Set(ByVal value As String)
            If Not Me.m_address2 = value Then
                hasChanged = True
            End If
            Me.m_address2 = value
            Me.NotifyPropertyChanged("address2")
        End Set
    End Property

    Public Property city As String
        Get
            Return Me.m_city
        End Get
        Set(ByVal value As String)
            If Not Me.m_city = value Then
                hasChanged = True
            End If
            Me.m_city = value
            Me.NotifyPropertyChanged("city")
        End Set
    End Property

    Public Property state As String
        Get
            Return Me.m_state
        End Get
        Set(ByVal value As String)
            If Not Me.m_state = value Then
                hasChanged = True
            End If
            Me.m_state = value
            Me.NotifyPropertyChanged("state")
        End Set
    End Property

    Public Property stateFull As String
        Get
            Return Me.m_stateFull
        End Get
        Set(ByVal value As String)
            If Not Me.m_stateFull = value Then
                hasChanged = True
            End If
            Me.m_stateFull = value
            Me.NotifyPropertyChanged("stateFull")
        End Set
    End Property

    Public Property zip As String
        Get
            Return Me.m_zip
        End Get
        Set(ByVal value As String)
            If Not Me.m_zip = value Then
                hasChanged = True
            End If
            Me.m_zip = value
            Me.NotifyPropertyChanged("zip")
        End Set
    End Property

    Public Property county As String
        Get
            Return Me.m_county
        End Get
        Set(ByVal value As String)
            If Not Me.m_county = value Then
                hasChanged = True
            End If
            Me.m_county = value
            Me.NotifyPropertyChanged("county")
        End Set
    End Property

    Public Property POaddress1 As String
        Get
            Return Me.m_POaddress1
        End Get
        Set(ByVal value As String)
            If Not Me.m_POaddress1 = value Then
                hasChanged = True
            End If
            Me.m_POaddress1 = value
            Me.NotifyPropertyChanged("POaddress1")
        End Set
    End Property

    Public Property POaddress2 As String
        Get
            Return Me.m_POaddress2
        End Get
        Set(ByVal value As String)
            If Not Me.m_POaddress2 = value Then
                hasChanged = True
            End If
            Me.m_POaddress2 = value
            Me.NotifyPropertyChanged("POaddress2")
        End Set
    End Property

    Public Property POcity As String
        Get
            Return Me.m_POcity
        End Get
        Set(ByVal value As String)
            If Not Me.m_POcity = value Then
                hasChanged = True
            End If
            Me.m_POcity = value
            Me.NotifyPropertyChanged("POcity")
        End Set
    End Property

    Public Property POstate As String
        Get
            Return Me.m_POstate
        End Get
        Set(ByVal value As String)
            If Not Me.m_POstate = value Then
                hasChanged = True
            End If
            Me.m_POstate = value
            Me.NotifyPropertyChanged("POstate")
        End Set
    End Property

    Public Property POstateFull As String
        Get
            Return Me.m_POstateFull
        End Get
        Set(ByVal value As String)
            If Not Me.m_POstateFull = value Then
                hasChanged = True
            End If
            Me.m_POstateFull = value
            Me.NotifyPropertyChanged("POstateFull")
        End Set
    End Property

    Public Property POzip As String
        Get
            Return Me.m_POzip
        End Get
        Set(ByVal value As String)
            If Not Me.m_POzip = value Then
                hasChanged = True
            End If
            Me.m_POzip = value
            Me.NotifyPropertyChanged("POzip")
        End Set
    End Property

    Public Property POcounty As String
        Get
            Return Me.m_POcounty
        End Get
        Set(ByVal value As String)
            If Not Me.m_POcounty = value Then
                hasChanged = True
            End If
            Me.m_POcounty = value
            Me.NotifyPropertyChanged("POcounty")
        End Set
    End Property

    Public Property termExpirationDate As String
        Get
            Return Me.m_termExpirationDate
        End Get
        Set(ByVal value As String)
            If Not Me.m_termExpirationDate = value Then
                hasChanged = True
            End If
            Me.m_termExpirationDate = value
            Me.NotifyPropertyChanged("termExpirationDate")
        End Set
    End Property

    Public Property coType As String
        Get
            Return Me.m_coType
        End Get
        Set(ByVal value As String)
            If Not Me.m_coType = value Then
                hasChanged = True
            End If
            Me.m_coType = value
            Me.NotifyPropertyChanged("coType")
        End Set
    End Property

    Public Property cRef As String
        Get
            Return Me.m_cRef
        End Get
        Set(ByVal value As String)
            If Not Me.m_cRef = value Then
                hasChanged = True
            End If
            Me.m_cRef = value
            Me.NotifyPropertyChanged("cRef")
        End Set
    End Property

    Public Property isApplicant As Boolean
        Get
            Return Me.m_isApplicant
        End Get
        Set(ByVal value As Boolean)
            ' Same pattern for a Boolean: assigning the current value leaves hasChanged alone but
            ' still raises PropertyChanged.
            If Not Me.m_isApplicant = value Then
                hasChanged = True
            End If
            Me.m_isApplicant = value
            Me.NotifyPropertyChanged("isApplicant")
        End Set
    End Property

    ''' <summary>
    ''' Joins address1 and address2, adding ", " only when both hold text. For example "12 Main St"
    ''' and "Suite 4" give "12 Main St, Suite 4", while an empty address1 gives just "Suite 4".
    ''' </summary>
    Public ReadOnly Property StreetAddress As String
        Get
            Dim theString As StringBuilder = New StringBuilder
            theString.Append(Me.address1)

            If theString.Length > 0 AndAlso Me.address2.Length > 0 Then
                theString.Append(", ")
            End If
            theString.Append(Me.address2)
            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' PO version of StreetAddress, with the same rule that the comma appears only between two
    ''' non-empty lines.
    ''' </summary>
    Public ReadOnly Property POStreetAddress() As String
        Get
            Dim theString As StringBuilder = New StringBuilder
            theString.Append(Me.POaddress1)

            If theString.Length > 0 AndAlso Me.POaddress2.Length > 0 Then
                theString.Append(", ")
            End If
            theString.Append(Me.POaddress2)
            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' Builds a one-line address. Each part is added only when it is non-empty, and a separator
    ''' goes in front of it only when something is already written, so the result never starts with
    ''' a comma. County gets " County" appended, and zip follows a space instead of a comma. For
    ''' example address1 "1 Elm St", city "Springfield", county "Hampden", state "MA" and zip
    ''' "01101" give "1 Elm St, Springfield, Hampden County, MA 01101". stateFull is never used.
    ''' </summary>
    Public ReadOnly Property AddressString As String
        Get
            Dim theString As StringBuilder = New StringBuilder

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

            ' County sits between city and state and carries its own suffix. If every other part
            ' is empty the result is just "Hampden County".
            If Not String.IsNullOrEmpty(Me.county) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.county)
                theString.Append(" County")
            End If

            If Not String.IsNullOrEmpty(Me.state) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.state)
            End If

            ' Zip takes only a space, so it sits right after the state; if only the zip is set the
            ' result is the zip alone.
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
    ''' Declared without an As clause, so callers see the result typed as Object, although the value
    ''' built is always a String. Otherwise it follows the same joining rules as AddressString for
    ''' the PO fields.
    ''' </summary>
    Public ReadOnly Property POAddressString()
        Get
            Dim theString As StringBuilder = New StringBuilder

            If Not String.IsNullOrEmpty(Me.POaddress1) Then
                theString.Append(Me.POaddress1)
            End If

            If Not String.IsNullOrEmpty(Me.POaddress2) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.POaddress2)
            End If

            If Not String.IsNullOrEmpty(Me.POcity) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.POcity)
            End If

            If Not String.IsNullOrEmpty(Me.POcounty) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.POcounty)
                theString.Append(" County")
            End If

            If Not String.IsNullOrEmpty(Me.POstate) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.POstate)
            End If

            If Not String.IsNullOrEmpty(Me.POzip) Then
                If theString.Length > 0 Then
                    theString.Append(" ")
                End If
                theString.Append(Me.POzip)
            End If

            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' Builds a multi-line address in which lines are separated by vbVerticalTab (Chr(11)) instead
    ''' of CR/LF. address1, address2 and city each start a new line, and state and zip are kept on
    ''' the city's line when one exists. County is left out.
    ''' </summary>
    Public ReadOnly Property AddressBlock As String
        Get
            Dim theString As StringBuilder = New StringBuilder

            If Not String.IsNullOrEmpty(Me.address1) Then
                theString.Append(Me.address1)
            End If

            If Not String.IsNullOrEmpty(Me.address2) Then
                If theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.address2)
            End If

            If Not String.IsNullOrEmpty(Me.city) Then
                If theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.city)
            End If

            ' State joins the city line with ", " when a city exists; otherwise it starts its own
            ' line. For example address1 "1 Elm St", no city and state "MA" give "1 Elm St" VT
            ' "MA".
            If Not String.IsNullOrEmpty(Me.state) Then
                If Not String.IsNullOrEmpty(Me.city) Then
                    theString.Append(", ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.state)
            End If

            ' Zip follows a space when a city or a state is present, so it ends the "City, ST"
            ' line. Only when both are missing does it start its own line, as in "1 Elm St" VT
            ' "01101".
            If Not String.IsNullOrEmpty(Me.zip) Then
                If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then
                    theString.Append(" ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.zip)
            End If

            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' PO twin of AddressBlock, with the same line-break and city/state/zip rules applied to the PO
    ''' fields.
    ''' </summary>
    Public ReadOnly Property POAddressBlock() As String
        Get
            Dim theString As StringBuilder = New StringBuilder

            If Not String.IsNullOrEmpty(Me.POaddress1) Then
                theString.Append(Me.POaddress1)
            End If

            If Not String.IsNullOrEmpty(Me.POaddress2) Then
                If theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.POaddress2)
            End If

            If Not String.IsNullOrEmpty(Me.POcity) Then
                If theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.POcity)
            End If

            If Not String.IsNullOrEmpty(Me.POstate) Then
                If Not String.IsNullOrEmpty(Me.POcity) Then
                    theString.Append(", ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.POstate)
            End If

            If Not String.IsNullOrEmpty(Me.POzip) Then
                If Not String.IsNullOrEmpty(Me.POcity) Or Not String.IsNullOrEmpty(Me.POstate) Then
                    theString.Append(" ")
                ElseIf theString.Length > 0 Then
                    theString.Append(vbVerticalTab)
                End If
                theString.Append(Me.POzip)
            End If

            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' Produces "City, ST ZIP", skipping missing parts without leaving stray separators. For
    ''' example a missing city gives "MA 01101", and a zip alone gives "01101".
    ''' </summary>
    Public ReadOnly Property CityStateZip As String
        Get
            Dim theString As StringBuilder = New StringBuilder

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
    ''' PO twin of CityStateZip, using the same separators.
    ''' </summary>
    Public ReadOnly Property POCityStateZip As String
        Get
            Dim theString As StringBuilder = New StringBuilder

            If Not String.IsNullOrEmpty(Me.POcity) Then
                theString.Append(Me.POcity)
            End If

            If Not String.IsNullOrEmpty(Me.POstate) Then
                If theString.Length > 0 Then
                    theString.Append(", ")
                End If
                theString.Append(Me.POstate)
            End If

            If Not String.IsNullOrEmpty(Me.POzip) Then
                If theString.Length > 0 Then
                    theString.Append(" ")
                End If
                theString.Append(Me.POzip)
            End If

            Return theString.ToString
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every field, id and hasChanged included, so the copy still points at
    ''' the same database row. The hidden PropertyChanged delegate field is copied too, so handlers
    ''' subscribed to the original also receive the copy's notifications.
    ''' </summary>
    Public Function ShallowCopy() As Party
        Return DirectCast(MemberwiseClone(), Party)
    End Function

    ''' <summary>
    ''' Two parties are equal only if their runtime types match exactly and every public instance
    ''' property declared on Party matches. That includes hasChanged and the computed address
    ''' strings, so two instances with identical data but different dirty flags compare unequal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' If parameter is Nothing or of another type return false.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        Else
            ' Equal hashes are required but not enough; this is a cheap early rejection before the
            ' reflection loop.
            If Not Me.GetHashCode.Equals(obj.GetHashCode) Then
                Return False
            End If

            Dim objType As Type = Me.GetType()
            Dim otherType As Type = obj.GetType()

            'first get an array of the public instance properties declared by this type
            Dim baseProps() As Reflection.PropertyInfo = _
            objType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)

            ' Starts False, but the loop returns as soon as one property differs, so the final
            ' return only happens after every property has matched.
            Dim propsAreEqual As Boolean = False

            'iterate through all the properties
            For Each prop As Reflection.PropertyInfo In baseProps
                'get each property info from the testObject
                Dim otherProp As Reflection.PropertyInfo = otherType.GetProperty(prop.Name)

                'get the value of each property
                Dim p1 As Object = prop.GetValue(Me, Nothing)
                ' otherType equals objType at this point, so the lookup by name always finds the
                ' same property on the other instance.
                Dim p2 As Object = otherProp.GetValue(obj, Nothing)

                'compare
                If p1 IsNot Nothing And p2 IsNot Nothing Then
                    propsAreEqual = p1.Equals(p2)
                ElseIf p1 Is Nothing And p2 Is Nothing Then
                    propsAreEqual = True
                Else
                    propsAreEqual = False
                End If
                If Not propsAreEqual Then
                    Return False
                End If
            Next
            ' Reached only when no property differed.
            Return propsAreEqual
        End If
    End Function

    ''' <summary>
    ''' XORs the hashes of id, fullName, both address strings, termExpirationDate, cRef, coType and
    ''' isApplicant. stateFull and POstateFull do not take part. Because these values are mutable,
    ''' the hash changes after an edit, so an instance must not be edited while it is stored as a
    ''' key in a hashed collection.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return id.GetHashCode Xor fullName.GetHashCode Xor AddressString.GetHashCode Xor POAddressString.GetHashCode _
        Xor termExpirationDate.GetHashCode Xor cRef.GetHashCode Xor coType.GetHashCode Xor isApplicant.GetHashCode
    End Function

    ''' <summary>
    ''' Shows the name wherever the party is displayed as text, such as in list controls.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return fullName
    End Function

    ''' <summary>
    ''' Deletes the row whose id matches this instance. A failure is logged and rethrown as a
    ''' DataException that includes the SQL text. The in-memory object keeps its id and values
    ''' afterwards.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        TL2Database.dbConnect()

        Using theScope = New System.Transactions.TransactionScope

            Using deleteCmd As Common.DbCommand = TL2Database.NewCommand("DELETE FROM [CorporateParties] WHERE id=" & Me.id)
                Try
                    deleteCmd.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & deleteCmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            ' Marks the scope to commit; if the exception path leaves the Using block without
            ' reaching this line, disposing the scope rolls the transaction back.
            theScope.Complete()
        End Using

        TL2Database.dbDisconnect()
    End Sub

    ''' <summary>
    ''' Upserts the row. It first probes for the current id; if a row exists it issues an UPDATE,
    ''' otherwise it issues an INSERT and then reads back the generated id. A new party has id 0, so
    ''' it takes the insert path. If the connection is not Open after dbConnect, nothing is written
    ''' and no error is raised.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using theScope = New System.Transactions.TransactionScope
                Dim exist As Boolean

                Using checkExistingCmd As Common.DbCommand = TL2Database.NewCommand("SELECT id FROM [CorporateParties] WHERE id=" & Me.id)
                    Try
                        Using checkExistingReader As Common.DbDataReader = checkExistingCmd.ExecuteReader()
                            ' Only the presence of a row matters; the returned id value is never
                            ' read.
                            exist = checkExistingReader.HasRows
                            checkExistingReader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
                    End Try
                End Using

                ' Existing row: overwrite every column from the current property values, keyed by
                ' id.
                If exist Then
                    Using cmd5 As Common.DbCommand = TL2Database.NewCommand(MakeUpdateQuery())
                        Try
                            cmd5.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd5.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    Using cmd5 As Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery())
                        Try
                            cmd5.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd5.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using

                    ' Runs inside the same scope immediately after the insert so that it reads the
                    ' id of this insert. Assigning Me.id through the setter raises PropertyChanged
                    ' and leaves hasChanged True, because the id changed.
                    Using cmd2 As Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            Me.id = CLng(cmd2.ExecuteScalar())
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using
                End If

                ' Commits the probe and the write together; any exception thrown above skips this
                ' line and the scope rolls back on disposal.
                theScope.Complete()
            End Using
        End If

        TL2Database.dbDisconnect()
    End Sub

    ''' <summary>
    ''' Always inserts a new row, whatever the current id is, and then replaces Me.id with the new
    ''' row's id. After this the instance refers to the new copy, and the row it was loaded from
    ''' stays unchanged.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using theScope = New System.Transactions.TransactionScope
                Using cmd6 As Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery())
                    Try
                        cmd6.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd6.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using

                ' Reads the generated id in the same scope as the insert, as Save does.
                Using cmd2 As Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                    Try
                        Me.id = CLng(cmd2.ExecuteScalar())
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                    End Try
                End Using

                theScope.Complete()
            End Using
        End If

        TL2Database.dbDisconnect()
    End Sub

    ''' <summary>
    ''' Raised by every property setter with the property's name.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Property names are passed as literal strings, so renaming a property means updating the
    ''' matching string in its setter too.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Maps this party onto another party-like type by exact Type identity, so a subclass of a
    ''' listed type does not match and falls through to the InvalidCastException. Each branch copies
    ''' the name into the target's name member (whatever it is called there) plus the primary
    ''' address fields; county is copied only for some targets, and the PO fields are never copied.
    ''' </summary>
    Public Function ConvertTo(theType As Type) As Object Implements ICommonParty.ConvertTo
        Dim theResult As Object

        If theType Is GetType(Party) Then
            ' Returns this same instance rather than a copy, so edits to the result change this
            ' party.
            theResult = Me

        ElseIf theType Is GetType(Criminal.MA.Person) Then
            theResult = New Criminal.MA.Person With {
                .nameFML = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .county = Me.county,
                .zip = Me.zip}

        ElseIf theType Is GetType(Divorce.Common.Child) Then
            ' Child receives no county; the other address fields are copied.
            theResult = New Divorce.Common.Child With {
                .fullName = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(Divorce.Common.Party) Then
            theResult = New Divorce.Common.Party With {
                .fullName = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .county = Me.county,
                .zip = Me.zip}

        ElseIf theType Is GetType(GenLit.MA.Person) Then
            theResult = New GenLit.MA.Person With {
                .fml = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .county = Me.county,
                .zip = Me.zip}

        ElseIf theType Is GetType(PersonalInjury.MA.Person) Then
            ' Like Child, this target receives no county.
            theResult = New PersonalInjury.MA.Person With {
                .fml = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(Probate.Common.Person) Then
            theResult = New Probate.Common.Person With {
                .fml = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .county = Me.county,
                .zip = Me.zip}

        ElseIf theType Is GetType(RealEstate.Common.Person) Then
            theResult = New RealEstate.Common.Person With {
                .fml = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .county = Me.county,
                .zip = Me.zip}

        ElseIf theType Is GetType(WorkersComp.MA.Employee) Then
            ' The WorkersComp targets in this branch and the ones below it get name and address
            ' but no county.
            theResult = New WorkersComp.MA.Employee With {
                .nameFML = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(WorkersComp.MA.Employer) Then
            theResult = New WorkersComp.MA.Employer With {
                .name = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(WorkersComp.MA.Insurer) Then
            theResult = New WorkersComp.MA.Insurer With {
                .name = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(WorkersComp.MA.ThirdParty) Then
            theResult = New WorkersComp.MA.ThirdParty With {
                .name = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(WorkersComp.MA.ThirdPartyInsurer) Then
            theResult = New WorkersComp.MA.ThirdPartyInsurer With {
                .name = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(WorkersComp.MA.VocationalRehabilitation) Then
            theResult = New WorkersComp.MA.VocationalRehabilitation With {
                .name = Me.fullName,
                .address1 = Me.address1,
                .address2 = Me.address2,
                .city = Me.city,
                .state = Me.state,
                .stateFull = Me.stateFull,
                .zip = Me.zip}

        ElseIf theType Is GetType(ConsultationData) Then
            ' Only the name is carried over.
            theResult = New ConsultationData With {
                .name = Me.fullName}

        ElseIf theType Is GetType(TLCommon.CommonParty) Then
            Dim newParty As New TLCommon.CommonParty
            ' Precondition: cRef must hold an integer. An empty or non-numeric cRef makes CInt
            ' throw here, before any other field is copied.
            newParty.case_id = CInt(Me.cRef)
            newParty.role = Me.coType
            ' Splits the full name on spaces, dropping empty entries, so repeated spaces do not
            ' create blank parts. Two parts map to first and last, three parts to first, middle
            ' and last, and further parts are appended to the last name. For example "Ann Marie
            ' van Berg" gives first "Ann", middle "Marie" and last "van Berg". A one-word or empty
            ' name leaves first, middle and last unset, and only nameFML carries it.
            Dim nameArray() As String = Me.fullName.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            If nameArray.Length = 2 Then ' First L
                newParty.firstName = nameArray(0)
                newParty.lastName = nameArray(1)
            ElseIf nameArray.Length = 3 Then ' First M L
                newParty.firstName = nameArray(0)
                newParty.middleName = nameArray(1)
                newParty.lastName = nameArray(2)
            ElseIf nameArray.Length > 3 Then
                newParty.firstName = nameArray(0)
                newParty.middleName = nameArray(1)
                newParty.lastName = nameArray(2)
                For x As Integer = 3 To nameArray.Length - 1
                    newParty.lastName &= " " & nameArray(x)
                Next
            End If
            newParty.nameFML = Me.fullName
            newParty.address1 = Me.address1
            newParty.address2 = Me.address2
            newParty.city = Me.city
            newParty.state = Me.state
            newParty.stateFull = Me.stateFull
            newParty.county = Me.county
            newParty.zip = Me.zip
            ' Keeps a reference back to this party on the converted object.
            newParty.SourceObject = Me
            theResult = newParty

        Else
            ' Reached for any type not listed above, including types that are close to but not
            ' exactly one of them.
            Throw New InvalidCastException("Object of type " & Me.GetType.Name &
                                            " cannot be converted to " & theType.Name & ".")
        End If

        Return theResult
    End Function

    ''' <summary>
    ''' Builds the INSERT statement. The column list and the value list must stay in the same order.
    ''' id is left out so the database assigns it, and Save or SaveAsNew then reads it back. Each
    ''' string is passed through TL2Database.QuoteStringSQL, and isApplicant goes in as the unquoted
    ''' literal True or False.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [CorporateParties] (FullName, Address1, Address2, City, State, " &
            "StateFull, County, Zip, POAddress1, POAddress2, POCity, POState, POStateFull, " &
            "POCounty, POZip, TermExpirationDate, coType, cRef, isApplicant) VALUES (" &
            TL2Database.QuoteStringSQL(Me.fullName) & ", " &
            TL2Database.QuoteStringSQL(Me.address1) & ", " &
            TL2Database.QuoteStringSQL(Me.address2) & ", " &
            TL2Database.QuoteStringSQL(Me.city) & ", " &
            TL2Database.QuoteStringSQL(Me.state) & ", " &
            TL2Database.QuoteStringSQL(Me.stateFull) & ", " &
            TL2Database.QuoteStringSQL(Me.county) & ", " &
            TL2Database.QuoteStringSQL(Me.zip) & ", " &
            TL2Database.QuoteStringSQL(Me.POaddress1) & ", " &
            TL2Database.QuoteStringSQL(Me.POaddress2) & ", " &
            TL2Database.QuoteStringSQL(Me.POcity) & ", " &
            TL2Database.QuoteStringSQL(Me.POstate) & ", " &
            TL2Database.QuoteStringSQL(Me.POstateFull) & ", " &
            TL2Database.QuoteStringSQL(Me.POcounty) & ", " &
            TL2Database.QuoteStringSQL(Me.POzip) & ", " &
            TL2Database.QuoteStringSQL(Me.termExpirationDate) & ", " &
            TL2Database.QuoteStringSQL(Me.coType) & ", " &
            TL2Database.QuoteStringSQL(Me.cRef) & ", " &
            Me.isApplicant.ToString & ")"
    End Function

    ''' <summary>
    ''' Builds the UPDATE statement with the same quoting rules. It sets every column except id and
    ''' targets the row through the current id, so the id must already match an existing row, as
    ''' Save checks before calling this.
    ''' </summary>
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [CorporateParties] SET FullName=" & TL2Database.QuoteStringSQL(Me.fullName) & ", " &
        "Address1=" & TL2Database.QuoteStringSQL(Me.address1) & ", " &
        "Address2=" & TL2Database.QuoteStringSQL(Me.address2) & ", " &
        "City=" & TL2Database.QuoteStringSQL(Me.city) & ", " &
        "State=" & TL2Database.QuoteStringSQL(Me.state) & ", " &
        "StateFull=" & TL2Database.QuoteStringSQL(Me.stateFull) & ", " &
        "Zip=" & TL2Database.QuoteStringSQL(Me.zip) & ", " &
        "County=" & TL2Database.QuoteStringSQL(Me.county) & ", " &
        "POAddress1=" & TL2Database.QuoteStringSQL(Me.POaddress1) & ", " &
        "POAddress2=" & TL2Database.QuoteStringSQL(Me.POaddress2) & ", " &
        "POCity=" & TL2Database.QuoteStringSQL(Me.POcity) & ", " &
        "POState=" & TL2Database.QuoteStringSQL(Me.POstate) & ", " &
        "POStateFull=" & TL2Database.QuoteStringSQL(Me.POstateFull) & ", " &
        "POZip=" & TL2Database.QuoteStringSQL(Me.POzip) & ", " &
        "POCounty=" & TL2Database.QuoteStringSQL(Me.POcounty) & ", " &
        "TermExpirationDate=" & TL2Database.QuoteStringSQL(Me.termExpirationDate) & ", " &
        "coType=" & TL2Database.QuoteStringSQL(Me.coType) & ", " &
        "cRef=" & TL2Database.QuoteStringSQL(Me.cRef) & ", " &
        "isApplicant=" & Me.isApplicant.ToString &
        " WHERE id=" & Me.id
    End Function

    ''' <summary>
    ''' Builds a Party from the reader's current row, reading columns by name; a missing column
    ''' makes the reader's Item lookup throw. A DBNull column leaves the field at String.Empty, or
    ''' at 0 or False. The caller must already have called Read. Assignments go through the setters,
    ''' which raise events and set hasChanged, so the flag is cleared at the end.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As Common.DbDataReader) As Party
        Dim loadedParty As New Party
        With loadedParty
            If Not IsDBNull(theData.Item("id")) Then .id = CLng(theData.Item("id"))
            If Not IsDBNull(theData.Item("FullName")) Then .fullName = CStr(theData.Item("FullName"))
            If Not IsDBNull(theData.Item("Address1")) Then .address1 = CStr(theData.Item("Address1"))
            If Not IsDBNull(theData.Item("Address2")) Then .address2 = CStr(theData.Item("Address2"))
            If Not IsDBNull(theData.Item("City")) Then .city = CStr(theData.Item("City"))
            If Not IsDBNull(theData.Item("State")) Then .state = CStr(theData.Item("State"))
            If Not IsDBNull(theData.Item("StateFull")) Then .stateFull = CStr(theData.Item("StateFull"))
            If Not IsDBNull(theData.Item("Zip")) Then .zip = CStr(theData.Item("Zip"))
            If Not IsDBNull(theData.Item("County")) Then .county = CStr(theData.Item("County"))
            If Not IsDBNull(theData.Item("POAddress1")) Then .POaddress1 = CStr(theData.Item("POAddress1"))
            If Not IsDBNull(theData.Item("POAddress2")) Then .POaddress2 = CStr(theData.Item("POAddress2"))
            If Not IsDBNull(theData.Item("POCity")) Then .POcity = CStr(theData.Item("POCity"))
            If Not IsDBNull(theData.Item("POState")) Then .POstate = CStr(theData.Item("POState"))
            If Not IsDBNull(theData.Item("POStateFull")) Then .POstateFull = CStr(theData.Item("POStateFull"))
            If Not IsDBNull(theData.Item("POZip")) Then .POzip = CStr(theData.Item("POZip"))
            If Not IsDBNull(theData.Item("POCounty")) Then .POcounty = CStr(theData.Item("POCounty"))
            If Not IsDBNull(theData.Item("TermExpirationDate")) Then .termExpirationDate = CStr(theData.Item("TermExpirationDate"))
            If Not IsDBNull(theData.Item("coType")) Then .coType = CStr(theData.Item("coType"))
            If Not IsDBNull(theData.Item("cRef")) Then .cRef = CStr(theData.Item("cRef"))
            If Not IsDBNull(theData.Item("isApplicant")) Then .isApplicant = CBool(theData.Item("isApplicant"))
        End With
        ' The setters above marked the new instance dirty; resetting here means a freshly loaded
        ' party starts out unchanged.
        loadedParty.hasChanged = False
        Return loadedParty
    End Function

    ''' <summary>
    ''' Returns every party whose cRef matches the case id. A Long compared with Nothing means
    ''' comparing with 0, so case id 0 returns an empty list without touching the database. The id
    ''' is converted to text and quoted because cRef is a string column. The ArrayList holds Party
    ''' objects in reader order.
    ''' </summary>
    Public Shared Function GetParties(ByVal theCaseID As Long) As ArrayList
        Dim theParties As ArrayList = New ArrayList

        If theCaseID = Nothing Then
            Return theParties
        End If

        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            ' For case id 42 the filter compares cRef with "42" as passed through QuoteStringSQL,
            ' so only cRef values stored with exactly that text match.
            Using theCmd As Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [CorporateParties] WHERE cRef=" & TL2Database.QuoteStringSQL(CStr(theCaseID)))
                Try
                    Using theReader As Common.DbDataReader = theCmd.ExecuteReader
                        If theReader.HasRows Then
                            Do While theReader.Read()
                                Dim loadedParty As Party = LoadData(theReader)
                                theParties.Add(loadedParty)
                            Loop
                        End If
                        theReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If

        TL2Database.dbDisconnect()

        Return theParties
    End Function

    ''' <summary>
    ''' Loads every row in CorporateParties without filtering; an empty table, or a connection that
    ''' is not Open, yields an empty list.
    ''' </summary>
    Public Shared Function GetParties() As ArrayList
        Dim theParties As ArrayList = New ArrayList

        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using theCmd As Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [CorporateParties]")
                Try
                    Using theReader As Common.DbDataReader = theCmd.ExecuteReader
                        If theReader.HasRows Then
                            Do While theReader.Read()
                                Dim loadedParty As Party = LoadData(theReader)
                                theParties.Add(loadedParty)
                            Loop
                        End If
                        theReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting party: " & ex.Message, ex)
                End Try
            End Using
        End If

        TL2Database.dbDisconnect()

        Return theParties
    End Function

    ''' <summary>
    ''' Loads one party by id. A non-numeric or empty id, or an id with no matching row, returns a
    ''' blank new Party with id 0 instead of Nothing, so callers check id rather than Nothing. Since
    ''' IsNumeric(Nothing) is False and OrElse stops there, passing Nothing also returns the blank
    ''' party without reaching .Length.
    ''' </summary>
    Public Shared Function GetParty(theID As String) As Party
        Dim loadedParty As Party = New Party

        If Not IsNumeric(theID) OrElse theID.Length = 0 Then

            Return loadedParty
        End If

        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            ' theID has passed IsNumeric, so it is placed into the filter as it stands.
            Using theCmd As Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [CorporateParties] WHERE id=" & theID)
                Try
                    Using theReader As Common.DbDataReader = theCmd.ExecuteReader
                        If theReader.HasRows Then
                            ' Only the first matching row is read and loaded.
                            theReader.Read()
                            loadedParty = LoadData(theReader)
                        End If
                        theReader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting single party: " & ex.Message, ex)
                End Try
            End Using
        End If

        TL2Database.dbDisconnect()

        Return loadedParty
    End Function

End Class
End Namespace
