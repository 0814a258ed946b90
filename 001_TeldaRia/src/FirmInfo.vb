' Holds the firm's one record of name, address and contact fields. Each property set raises
' PropertyChanged and marks hasChanged, and read-only properties build address text from the
' non-empty parts. GetFirm reads the first row of the FirmInfo table through LoadData, which
' clears hasChanged. Save checks whether the table has any row, then updates or inserts inside a
' TransactionScope and clears hasChanged. Delete empties the table. Each database method opens
' with dbConnect and ends with dbDisconnect, and database errors are logged and rethrown as
' DataException.
Imports System.Reflection
Imports System.Data.Common
Imports System.Transactions
Imports System.ComponentModel
Imports System.Text

Public Class FirmInfo
    Implements ICommonDB
    Implements INotifyPropertyChanged
    ''' <summary>Whether or not the property values have changed since it was last saved.</summary>
    Public Property hasChanged As Boolean

#Region " Properties "
    ''' <summary>
    ''' Every set raises PropertyChanged and marks the object changed, even when the new value
    ''' equals the old one, so LoadData must reset hasChanged after it fills the fields.
    ''' </summary>
    Public Property name As String
        Set(ByVal value As String)
            Me.m_name = value
            NotifyPropertyChanged("name")
        End Set
        Get
            Return Me.m_name
        End Get
    End Property
    Public Property address1 As String
        Set(ByVal value As String)
            Me.m_address1 = value
            NotifyPropertyChanged("address1")
        End Set
        Get
            Return Me.m_address1
        End Get
    End Property
    Public Property address2 As String
        Set(ByVal value As String)
            Me.m_address2 = value
            NotifyPropertyChanged("address2")
        End Set
        Get
            Return Me.m_address2
        End Get
    End Property
    Public Property city As String
        Set(ByVal value As String)
            Me.m_city = value
            NotifyPropertyChanged("city")
        End Set
        Get
            Return Me.m_city
        End Get
    End Property
    Public Property state As String
        Set(ByVal value As String)
            Me.m_state = value
            NotifyPropertyChanged("state")
        End Set
        Get
            Return Me.m_state
        End Get
    End Property
    Public Property stateFull As String
        Set(ByVal value As String)
            Me.m_stateFull = value
            NotifyPropertyChanged("stateFull")
        End Set
        Get
            Return Me.m_stateFull
        End Get
    End Property
    Public Property zip As String
        Set(ByVal value As String)
            Me.m_zip = value
            NotifyPropertyChanged("zip")
        End Set
        Get
            Return Me.m_zip
        End Get
    End Property
    Public Property phone As String
        Set(ByVal value As String)
            Me.m_phone = value
            NotifyPropertyChanged("phone")
        End Set
        Get
            Return Me.m_phone
        End Get
    End Property
    Public Property fax As String
        Set(ByVal value As String)
            Me.m_fax = value
            NotifyPropertyChanged("fax")
        End Set
        Get
            Return Me.m_fax
        End Get
    End Property
    Public Property taxID As String
        Set(ByVal value As String)
            Me.m_taxID = value
            NotifyPropertyChanged("taxID")
        End Set
        Get
            Return Me.m_taxID
        End Get
    End Property
    Public Property webpage As String
        Set(ByVal value As String)
            Me.m_webpage = value
            NotifyPropertyChanged("webpage")
        End Set
        Get
            Return Me.m_webpage
        End Get
    End Property

    ''' <summary>
    ''' Joins the non-empty parts on one line, with a comma between parts and a space before the
    ''' zip; a separator is added only when something already precedes it. For example, address1 "1
    ''' Main St", an empty address2, city "Springfield", state "IL" and zip "62701" give "1 Main St,
    ''' Springfield, IL 62701".
    ''' </summary>
    Public ReadOnly Property AddressString As String
        Get
            Dim out As New StringBuilder
            If Not String.IsNullOrEmpty(Me.address1) Then out.Append(Me.address1)
            If Not String.IsNullOrEmpty(Me.address2) Then
                If out.Length > 0 Then out.Append(", ")
                out.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(Me.city) Then
                If out.Length > 0 Then out.Append(", ")
                out.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                If out.Length > 0 Then out.Append(", ")
                out.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                If out.Length > 0 Then out.Append(" ")
                out.Append(Me.zip)
            End If
            Return out.ToString
        End Get
    End Property
    ''' <summary>
    ''' Builds the same parts as AddressString but uses a vertical tab as the line break. For
    ''' example, address1 "1 Main St", empty city, state "IL" and zip "62701" give "1 Main St", a
    ''' vertical tab, then "IL 62701".
    ''' </summary>
    Public ReadOnly Property AddressBlock As String
        Get
            Dim out As New StringBuilder
            If Not String.IsNullOrEmpty(Me.address1) Then out.Append(Me.address1)
            If Not String.IsNullOrEmpty(Me.address2) Then
                If out.Length > 0 Then out.Append(vbVerticalTab)
                out.Append(Me.address2)
            End If
            If Not String.IsNullOrEmpty(Me.city) Then
                If out.Length > 0 Then out.Append(vbVerticalTab)
                out.Append(Me.city)
            End If
            If Not String.IsNullOrEmpty(Me.state) Then
                ' The comma goes in only after a city; without a city, state starts a new line.
                If Not String.IsNullOrEmpty(city) Then out.Append(", ") Else If out.Length > 0 Then out.Append(vbVerticalTab)
                out.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                ' The zip stays on the city/state line after a space if either of those is
                ' present; otherwise it starts its own line. City "Springfield" with an empty
                ' state gives "Springfield 62701".
                If Not String.IsNullOrEmpty(Me.city) Or Not String.IsNullOrEmpty(Me.state) Then out.Append(" ") Else If out.Length > 0 Then out.Append(vbVerticalTab)
                out.Append(Me.zip)
            End If
            Return out.ToString
        End Get
    End Property
    ''' <summary>
    ''' Puts a vertical tab between the two street lines only when both are non-empty, so a lone
    ''' line comes back with no separator.
    ''' </summary>
    Public ReadOnly Property StreetAddressBlock As String
        Get
            Dim out As New StringBuilder
            out.Append(Me.address1)
            If out.Length > 0 AndAlso Me.address2.Length > 0 Then out.Append(vbVerticalTab)
            out.Append(Me.address2)
            Return out.ToString
        End Get
    End Property
    ''' <summary>
    ''' Same rule as StreetAddressBlock, with ", " in place of the line break.
    ''' </summary>
    Public ReadOnly Property StreetAddress As String
        Get
            Dim out As New StringBuilder
            out.Append(Me.address1)
            If out.Length > 0 AndAlso Me.address2.Length > 0 Then out.Append(", ")
            out.Append(Me.address2)
            Return out.ToString
        End Get
    End Property
    ''' <summary>
    ''' Gives, for example, "Springfield, IL 62701", or "IL 62701" when the city is empty; the comma
    ''' goes in only when something precedes the state.
    ''' </summary>
    Public ReadOnly Property CityStateZip As String
        Get
            Dim out As New StringBuilder
            If Not String.IsNullOrEmpty(Me.city) Then out.Append(Me.city)
            If Not String.IsNullOrEmpty(Me.state) Then
                If out.Length > 0 Then out.Append(", ")
                out.Append(Me.state)
            End If
            If Not String.IsNullOrEmpty(Me.zip) Then
                If out.Length > 0 Then out.Append(" ")
                out.Append(Me.zip)
            End If
            Return out.ToString
        End Get
    End Property
#End Region

#Region " Objects and properties for managing events and state "
    ''' <summary>
    ''' Backing fields start as empty strings, so composed addresses and saved parameters hold ""
    ''' rather than DBNull for fields that were never set.
    ''' </summary>
    Private m_name As String = String.Empty
    Private m_address1 As String = String.Empty
    Private m_address2 As String = String.Empty
    Private m_city As String = String.Empty
    Private m_state As String = String.Empty
    Private m_stateFull As String = String.Empty
    Private m_zip As String = String.Empty
    Private m_phone As String = String.Empty
    Private m_fax As String = String.Empty
    Private m_taxID As String = String.Empty
    Private m_webpage As String = String.Empty

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The event is raised before hasChanged is set, so a handler still sees the flag's previous
    ''' value.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        Me.hasChanged = True
    End Sub
#End Region

#Region " Basic overloaded functions "
    ''' <summary>
    ''' Requires the exact same runtime type, so an instance of a subclass never equals a FirmInfo.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' If the objects have different type, they can't be equal.
        If obj Is Nothing OrElse Not Me.GetType.Equals(obj.GetType) Then
            Return False
        End If

        ' Since the hash comes from name alone, differing names are rejected here before any
        ' reflection work.
        Dim hash As Integer = Me.GetHashCode
        If (Not hash.Equals(obj.GetHashCode)) Then
            Return False
        End If

        Dim myType As Type = Me.GetType
        Dim objType As Type = obj.GetType

        ' DeclaredOnly public instance properties include hasChanged and the read-only address
        ' properties. An edited object and a freshly loaded one with the same field values
        ' therefore compare unequal.
        Dim pInfos As PropertyInfo() = myType.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
        Dim equal As Boolean = False
        For Each myPInfo As PropertyInfo In pInfos
            ' We'll get the corresponding property object of the object
            ' being compared with:
            Dim objPInfo As PropertyInfo = objType.GetProperty(myPInfo.Name)

            ' Retrieve the current value of both objects' properties:
            Dim myValue As Object = myPInfo.GetValue(Me, Nothing)
            Dim objValue As Object = objPInfo.GetValue(obj, Nothing)

            ' Two Nothing values count as equal, and one Nothing against a value counts as
            ' unequal. The loop stops at the first property that differs.
            If myValue IsNot Nothing And objValue IsNot Nothing Then
                equal = myValue.Equals(objValue)
            ElseIf myValue Is Nothing And objValue Is Nothing Then
                equal = True
            Else
                equal = False
            End If
            If Not equal Then Exit For
        Next

        Return equal
    End Function
    ''' <summary>
    ''' Built from name only, which agrees with Equals: objects that compare equal share a name and
    ''' so share a hash. Changing name changes the hash, which matters while the object sits in a
    ''' hashed collection.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.name.GetHashCode
    End Function
    Public Overrides Function ToString() As String
        Return Me.name
    End Function
#End Region

    ''' <summary>
    ''' If the connection is not open, nothing is written and hasChanged stays True; dbDisconnect is
    ''' still called.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            ' The existence check and the write run in one transaction. An exception skips
            ' Complete, so disposing the scope rolls the write back.
            Using trans As New TransactionScope()
                Dim needsUpdate As Boolean
                ' Any row at all in the table selects the update path; the table is treated as
                ' holding a single firm record.
                Using existsCommand As DbCommand = NewCommand("SELECT * FROM [FirmInfo]")
                    Try
                        Using reader As DbDataReader = existsCommand.ExecuteReader
                            needsUpdate = reader.HasRows
                            reader.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New DataException("Error checking for existing item: " & ex.Message, ex)
                    End Try
                End Using
                If needsUpdate Then
                    ' The update has no WHERE clause, so it writes these values into every row of
                    ' the table.
                    Using command As DbCommand = NewCommand(MakeUpdateQuery)
                        AddParameters(command)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & command.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                Else
                    Using command As DbCommand = NewCommand(MakeInsertQuery)
                        AddParameters(command)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbNewLine & command.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                End If
                ' Complete commits only if both the check and the write succeeded, and hasChanged
                ' is cleared only after that.
                trans.Complete()
            End Using
            Me.hasChanged = False
        End If
        dbDisconnect()
    End Sub
    ''' <summary>
    ''' There is only one firm record, so saving "as new" goes through Save and updates an existing
    ''' row rather than adding a second one.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        Me.Save()
    End Sub
    ''' <summary>
    ''' Removes every row in the table. It does not check the connection state, and it leaves the
    ''' object's fields and hasChanged as they are.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        dbConnect()
        Using trans As New TransactionScope()
            Using command As DbCommand = NewCommand("DELETE FROM [FirmInfo]")
                Try
                    command.ExecuteNonQuery()
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbNewLine & command.CommandText & vbNewLine & "and the error was: " & ex.Message, ex)
                End Try
            End Using
            trans.Complete()
        End Using
        dbDisconnect()
    End Sub

    ''' <summary>
    ''' The parameter names here must match those added by AddParameters.
    ''' </summary>
    Private Function MakeInsertQuery() As String
        Return "INSERT INTO [FirmInfo] (name, address1, address2, city, state, stateFull, zip, phone, fax, taxID, webpage) VALUES (@name, @address1, @address2, @city, @state, @stateFull, @zip, @phone, @fax, @taxID, @webpage)"
    End Function
    Private Function MakeUpdateQuery() As String
        Return "UPDATE [FirmInfo] SET name=@name, address1=@address1, address2=@address2, city=@city, state=@state, stateFull=@stateFull, zip=@zip, phone=@phone, fax=@fax, taxID=@taxID, webpage=@webpage"
    End Function

    ''' <summary>
    ''' Adds the parameters in the same order as the columns in both query strings, which matters to
    ''' providers that bind parameters by position.
    ''' </summary>
    Private Sub AddParameters(ByVal command As DbCommand)
        AddParameter(command, "@name", Me.name)
        AddParameter(command, "@address1", Me.address1)
        AddParameter(command, "@address2", Me.address2)
        AddParameter(command, "@city", Me.city)
        AddParameter(command, "@state", Me.state)
        AddParameter(command, "@stateFull", Me.stateFull)
        AddParameter(command, "@zip", Me.zip)
        AddParameter(command, "@phone", Me.phone)
        AddParameter(command, "@fax", Me.fax)
        AddParameter(command, "@taxID", Me.taxID)
        AddParameter(command, "@webpage", Me.webpage)
    End Sub
    ''' <summary>
    ''' A Nothing value is sent as DBNull.Value, which ADO.NET passes to the database as SQL NULL.
    ''' </summary>
    Private Shared Sub AddParameter(ByVal command As DbCommand, ByVal parameterName As String, ByVal value As String)
        Dim parameter As DbParameter = command.CreateParameter
        parameter.ParameterName = parameterName
        If value Is Nothing Then
            parameter.Value = DBNull.Value
        Else
            parameter.Value = value
        End If
        command.Parameters.Add(parameter)
    End Sub

    ''' <summary>
    ''' The caller must already have called Read. Columns are found by name, and a NULL column
    ''' leaves that field as an empty string. Filling the fields goes through the property setters,
    ''' so hasChanged is reset at the end.
    ''' </summary>
    Private Shared Function LoadData(ByRef theData As DbDataReader) As FirmInfo
        Dim out As New FirmInfo
        With out
            If Not IsDBNull(theData("name")) Then .name = CStr(theData("name"))
            If Not IsDBNull(theData("address1")) Then .address1 = CStr(theData("address1"))
            If Not IsDBNull(theData("address2")) Then .address2 = CStr(theData("address2"))
            If Not IsDBNull(theData("city")) Then .city = CStr(theData("city"))
            If Not IsDBNull(theData("state")) Then .state = CStr(theData("state"))
            If Not IsDBNull(theData("stateFull")) Then .stateFull = CStr(theData("stateFull"))
            If Not IsDBNull(theData("zip")) Then .zip = CStr(theData("zip"))
            If Not IsDBNull(theData("phone")) Then .phone = CStr(theData("phone"))
            If Not IsDBNull(theData("fax")) Then .fax = CStr(theData("fax"))
            If Not IsDBNull(theData("taxID")) Then .taxID = CStr(theData("taxID"))
            If Not IsDBNull(theData("webpage")) Then .webpage = CStr(theData("webpage"))
            .hasChanged = False
        End With
        Return out
    End Function

    ''' <summary>
    ''' Returns a blank FirmInfo with hasChanged False when the table is empty or the connection did
    ''' not open. Otherwise only the first row is used.
    ''' </summary>
    Public Shared Function GetFirm() As FirmInfo
        Dim out As New FirmInfo
        dbConnect()
        If TL2Database.ConnectionState = System.Data.ConnectionState.Open Then
            Using command As DbCommand = NewCommand("SELECT * FROM [FirmInfo]")
                Try
                    Using reader As DbDataReader = command.ExecuteReader
                        If reader.HasRows Then
                            ' Read moves the reader onto the first row; without it, LoadData's
                            ' column reads fail.
                            reader.Read()
                            out = LoadData(reader)
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting firm info from database: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return out
    End Function
End Class
