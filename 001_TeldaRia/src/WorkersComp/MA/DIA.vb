' Maps one row of the [DIAInfo] table (id, Num, NumSub, Region) to an object that raises
' PropertyChanged on each property set and records the edit in hasChanged. Save looks the id up
' first and then updates the row or inserts a new one, SaveAsNew always inserts, and both read the
' generated id back into the object. GetDIA fetches a row by id and builds the object through
' LoadData. Each database method calls TL2Database.dbConnect first, works inside a
' TransactionScope that commits only when every command succeeds, and calls dbDisconnect at the
' end. Equality checks hash codes first and then compares the declared public properties one by
' one.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Transactions

Namespace WorkersComp.MA
    Public Class DIA
        Implements ICommonDB
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Set to True by every property setter through NotifyPropertyChanged. Only the hasChanged
        ''' setter clears it.
        ''' </summary>
        Private m_hasChanged As Boolean
        Private m_id As Long
        ''' <summary>
        ''' Starting the strings as String.Empty lets GetHashCode and the query builders run on a
        ''' fresh instance without meeting Nothing.
        ''' </summary>
        Private m_num As String = String.Empty
        Private m_numSub As String = String.Empty
        Private m_region As String = String.Empty

        ''' <summary>
        ''' Writing this property does not raise PropertyChanged, so clearing the flag after a save
        ''' does not set it again.
        ''' </summary>
        Public Property hasChanged() As Boolean
            Get
                Return m_hasChanged
            End Get
            Set(ByVal value As Boolean)
                m_hasChanged = value
            End Set
        End Property

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Public Property id() As Long
            Get
                Return m_id
            End Get
            Set(ByVal value As Long)
                m_id = value
                NotifyPropertyChanged("id")
            End Set
        End Property
        Public Property num() As String
            Get
                Return m_num
            End Get
            Set(ByVal value As String)
                m_num = value
                NotifyPropertyChanged("num")
            End Set
        End Property
        Public Property numSub() As String
            Get
                Return m_numSub
            End Get
            Set(ByVal value As String)
                m_numSub = value
                NotifyPropertyChanged("numSub")
            End Set
        End Property
        Public Property region() As String
            Get
                Return m_region
            End Get
            Set(ByVal value As String)
                m_region = value
                NotifyPropertyChanged("region")
            End Set
        End Property

#Region "Public Methods"
        ''' <summary>
        ''' MemberwiseClone copies every field, including the hidden PropertyChanged delegate field,
        ''' so the copy notifies the same subscribers. Strings are immutable, so later edits to
        ''' either object do not affect the other.
        ''' </summary>
        Public Function ShallowCopy() As DIA
            Return DirectCast(MemberwiseClone(), DIA)
        End Function

        ''' <summary>
        ''' The hash test first rejects most unequal pairs cheaply. Matching hashes then fall
        ''' through to a full property comparison, because XOR hashes can collide.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
                Return False
            Else
                Dim tmp As Integer = Me.GetHashCode
                If Not tmp.Equals(obj.GetHashCode) Then
                    Return False
                Else
                    Dim thisType As Type = Me.GetType()
                    Dim objType As Type = obj.GetType()
                    ' This next line gives us a collection of the properties for our DIA object. The DeclaredOnly flag is used to exclude any properties in future classes that inherit from DIA.
                    Dim thisPropertyList() As PropertyInfo = thisType.GetProperties(BindingFlags.DeclaredOnly Or BindingFlags.Public Or BindingFlags.Instance)
                    Dim propertiesMatch As Boolean = False

                    For Each property1 In thisPropertyList
                        ' Both objects have the exact same type after the check above, so this
                        ' lookup always finds the matching property.
                        Dim property2 As PropertyInfo = objType.GetProperty(property1.Name)
                        Dim val1 As Object = property1.GetValue(Me, Nothing)
                        Dim val2 As Object = property2.GetValue(obj, Nothing)

                        ' Example: "A" against "A" matches, Nothing against Nothing matches, and
                        ' "A" against Nothing fails and ends the loop.
                        If val1 IsNot Nothing And val2 IsNot Nothing Then
                            propertiesMatch = val1.Equals(val2)
                        ElseIf val1 Is Nothing And val2 Is Nothing Then
                            propertiesMatch = True
                        Else
                            propertiesMatch = False
                        End If
                        If Not propertiesMatch Then Exit For
                    Next

                    Return propertiesMatch
                End If
            End If

        End Function

        ''' <summary>
        ''' The id hash and the three string hashes are XORed. Swapping the num and numSub values
        ''' gives the same hash, which is why Equals does not stop at a hash match. All three
        ''' strings must be non-Nothing, or the GetHashCode call on them throws.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.id.GetHashCode() Xor Me.num.GetHashCode() Xor Me.numSub.GetHashCode() Xor Me.region.GetHashCode()
        End Function

        ''' <summary>
        ''' Lists and combo boxes that bind to DIA objects display num.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.num
        End Function

        ''' <summary>
        ''' The id is concatenated straight into the DELETE text. A failure is logged and rethrown
        ''' as a DataException that carries the command text, and ts.Complete is then skipped, so
        ''' the transaction rolls back.
        ''' </summary>
        Public Sub Delete() Implements ICommonDB.Delete
            TL2Database.dbConnect()
            Using ts As New TransactionScope

                Using command As System.Data.Common.DbCommand = TL2Database.NewCommand("DELETE FROM [DIAInfo] WHERE id=" & Me.id)
                    Try
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New System.Data.DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & command.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                    End Try
                End Using

                ts.Complete()
            End Using
            TL2Database.dbDisconnect()
        End Sub
        ''' <summary>
        ''' If the connection does not open, nothing is written and no error is raised. For an
        ''' unsaved object whose id is still 0, the lookup finds a row only if a row with id 0
        ''' exists, so the object is normally inserted.
        ''' </summary>
        Public Sub Save() Implements ICommonDB.Save
            TL2Database.dbConnect()
            If TL2Database.ConnectionState = Data.ConnectionState.Open Then
                Using ts As New TransactionScope
                    Dim exists As Boolean
                    Using command As System.Data.Common.DbCommand = TL2Database.NewCommand("SELECT id FROM [DIAInfo] WHERE id=" & Me.id)
                        Try
                            Using theReader As System.Data.Common.DbDataReader = command.ExecuteReader
                                exists = theReader.HasRows
                                theReader.Close()
                            End Using
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New System.Data.DataException("Error checking for existing entry: " & ex.Message, ex)
                        End Try
                    End Using

                    ' An existing row is overwritten through MakeUpdateQuery. Otherwise a row is
                    ' inserted and this object takes the id generated for it.
                    If exists Then
                        Using command As System.Data.Common.DbCommand = TL2Database.NewCommand(Me.MakeUpdateQuery)
                            Try
                                command.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New System.Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & command.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                    Else
                        Using command As System.Data.Common.DbCommand = TL2Database.NewCommand(Me.MakeInsertQuery)
                            Try
                                command.ExecuteNonQuery()
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New System.Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & command.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                            End Try
                        End Using
                        ' This query must run right after the insert, on the same connection and
                        ' inside the same transaction, so that it returns this row's id.
                        Using command As System.Data.Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                            Try
                                ' ExecuteScalar returns an Object that is converted to Long here.
                                ' Going through the id setter also raises PropertyChanged and sets
                                ' hasChanged.
                                Me.id = command.ExecuteScalar
                            Catch ex As Exception
                                My.Application.Log.WriteException(ex)
                                Throw New System.Data.DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                            End Try
                        End Using
                    End If

                    ts.Complete()
                End Using
            End If
            TL2Database.dbDisconnect()
        End Sub
        ''' <summary>
        ''' Inserts whatever the current id is, leaving any existing row untouched. The object then
        ''' takes the new id, so later Save calls affect the new row rather than the original.
        ''' </summary>
        Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
            TL2Database.dbConnect()
            If TL2Database.ConnectionState = Data.ConnectionState.Open Then
                Using ts As New TransactionScope

                    Using command As System.Data.Common.DbCommand = TL2Database.NewCommand(Me.MakeInsertQuery)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New System.Data.DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & command.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
                        End Try
                    End Using
                    Using command As System.Data.Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        Try
                            Me.id = command.ExecuteScalar
                        Catch ex As Exception
                            My.Application.Log.WriteException(ex)
                            Throw New System.Data.DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
                        End Try
                    End Using

                    ts.Complete()
                End Using
            End If
            TL2Database.dbDisconnect()
        End Sub
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' The event is raised before the flag is set, so handlers still read the old hasChanged
        ''' value.
        ''' </summary>
        Private Sub NotifyPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            Me.hasChanged = True
        End Sub
        ''' <summary>
        ''' id is left out of the column list so that the database assigns it. Every value goes
        ''' through QuoteStringSQL.
        ''' </summary>
        Private Function MakeInsertQuery() As String
            Return "INSERT INTO [DIAInfo] " & _
                "(Num, NumSub, Region) VALUES " & _
                "(" & TL2Database.QuoteStringSQL(Me.num) & ", " & TL2Database.QuoteStringSQL(Me.numSub) & ", " & TL2Database.QuoteStringSQL(Me.region) & ")"
        End Function
        ''' <summary>
        ''' The update is keyed only on id, so the object must hold the id of an existing row.
        ''' </summary>
        Private Function MakeUpdateQuery() As String
            Return "UPDATE [DIAInfo] SET " & _
                "Num=" & TL2Database.QuoteStringSQL(Me.num) & ", " & _
                "NumSub=" & TL2Database.QuoteStringSQL(Me.numSub) & ", " & _
                "Region=" & TL2Database.QuoteStringSQL(Me.region) & _
                " WHERE id=" & Me.id
        End Function
        ''' <summary>
        ''' The reader must already sit on a row. DBNull columns keep the defaults of 0 or
        ''' String.Empty. Every assignment passes through a setter, so a loaded object ends with
        ''' hasChanged True whenever any column is non-null.
        ''' </summary>
        Private Shared Function LoadData(ByRef theData As System.Data.Common.DbDataReader) As DIA
            Dim tmpDIA As New DIA
            With tmpDIA
                If Not IsDBNull(theData("id")) Then .id = theData("id")
                If Not IsDBNull(theData("Num")) Then .num = theData("Num")
                If Not IsDBNull(theData("NumSub")) Then .numSub = theData("NumSub")
                If Not IsDBNull(theData("Region")) Then .region = theData("Region")
            End With

            Return tmpDIA
        End Function
#End Region

#Region "Shared Functions"
        ''' <summary>
        ''' Never returns Nothing. Non-numeric or empty input, a missing row, or a connection that
        ''' does not open all yield a blank DIA with id 0. For example, "abc" returns at once
        ''' without touching the database.
        ''' </summary>
        Public Shared Function GetDIA(ByVal theID As String) As DIA
            Dim toRet As New DIA
            ' Only text that passes IsNumeric is concatenated into the query string below.
            If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return toRet

            TL2Database.dbConnect()
            If TL2Database.ConnectionState = Data.ConnectionState.Open Then
                Using command As System.Data.Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [DIAInfo] WHERE id=" & theID)
                    Try
                        Using rdr As System.Data.Common.DbDataReader = command.ExecuteReader
                            ' Only the first row is read, because id is expected to identify one
                            ' row.
                            If rdr.HasRows Then
                                rdr.Read()
                                toRet = LoadData(rdr)
                            End If
                            rdr.Close()
                        End Using
                    Catch ex As Exception
                        My.Application.Log.WriteException(ex)
                        Throw New System.Data.DataException("Error getting DIA Info: " & ex.Message, ex)
                    End Try
                End Using
            End If

            TL2Database.dbDisconnect()
            Return toRet
        End Function
#End Region

    End Class
End Namespace
