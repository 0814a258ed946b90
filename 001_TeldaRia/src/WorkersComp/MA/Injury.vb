Imports System.Transactions
Imports System.ComponentModel

Namespace WorkersComp.MA
''' <summary>
''' Auto-generated class from table IJInfo
''' Table generated on 4/16/2013 12:20:12 PM
''' WARNING: Do not hand-edit this file!
''' </summary>
Public Class Injury
    Implements ICommonDB
    Implements INotifyPropertyChanged
    
    ''' <summary>
    ''' Track whether this item has changed or not.
    ''' </summary>
    ''' <remarks>
    ''' User code should set this to False when the item is saved.
    ''' </remarks>
    Public Property hasChanged As Boolean
    
    ''' <summary>
    ''' Backing field for id
    ''' </summary>
    Private m_id As Long
    ''' <summary>
    ''' Represents column id
    ''' </summary>
    Public Property id As Long
        Get
            Return m_id
        End Get
        Set(ByVal value As Long)
            m_id = value
            NotifyPropertyChanged("id")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for occurrenceDate
    ''' </summary>
    Private m_occurrenceDate As String = String.Empty
    ''' <summary>
    ''' Represents column OccurrenceDate
    ''' </summary>
    Public Property occurrenceDate As String
        Get
            Return m_occurrenceDate
        End Get
        Set(ByVal value As String)
            m_occurrenceDate = value
            NotifyPropertyChanged("occurrenceDate")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for deathDate
    ''' </summary>
    Private m_deathDate As String = String.Empty
    ''' <summary>
    ''' Represents column DeathDate
    ''' </summary>
    Public Property deathDate As String
        Get
            Return m_deathDate
        End Get
        Set(ByVal value As String)
            m_deathDate = value
            NotifyPropertyChanged("deathDate")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for reportedDate
    ''' </summary>
    Private m_reportedDate As String = String.Empty
    ''' <summary>
    ''' Represents column ReportedDate
    ''' </summary>
    Public Property reportedDate As String
        Get
            Return m_reportedDate
        End Get
        Set(ByVal value As String)
            m_reportedDate = value
            NotifyPropertyChanged("reportedDate")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for workDate
    ''' </summary>
    Private m_workDate As String = String.Empty
    ''' <summary>
    ''' Represents column WorkDate
    ''' </summary>
    Public Property workDate As String
        Get
            Return m_workDate
        End Get
        Set(ByVal value As String)
            m_workDate = value
            NotifyPropertyChanged("workDate")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for type
    ''' </summary>
    Private m_type As String = String.Empty
    ''' <summary>
    ''' Represents column Type
    ''' </summary>
    Public Property type As String
        Get
            Return m_type
        End Get
        Set(ByVal value As String)
            m_type = value
            NotifyPropertyChanged("type")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for codeA
    ''' </summary>
    Private m_codeA As String = String.Empty
    ''' <summary>
    ''' Represents column CodeA
    ''' </summary>
    Public Property codeA As String
        Get
            Return m_codeA
        End Get
        Set(ByVal value As String)
            m_codeA = value
            NotifyPropertyChanged("codeA")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for codeB
    ''' </summary>
    Private m_codeB As String = String.Empty
    ''' <summary>
    ''' Represents column CodeB
    ''' </summary>
    Public Property codeB As String
        Get
            Return m_codeB
        End Get
        Set(ByVal value As String)
            m_codeB = value
            NotifyPropertyChanged("codeB")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for codeC
    ''' </summary>
    Private m_codeC As String = String.Empty
    ''' <summary>
    ''' Represents column CodeC
    ''' </summary>
    Public Property codeC As String
        Get
            Return m_codeC
        End Get
        Set(ByVal value As String)
            m_codeC = value
            NotifyPropertyChanged("codeC")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for source
    ''' </summary>
    Private m_source As String = String.Empty
    ''' <summary>
    ''' Represents column Source
    ''' </summary>
    Public Property source As String
        Get
            Return m_source
        End Get
        Set(ByVal value As String)
            m_source = value
            NotifyPropertyChanged("source")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for incapacityDay1
    ''' </summary>
    Private m_incapacityDay1 As String = String.Empty
    ''' <summary>
    ''' Represents column IncapacityDay1
    ''' </summary>
    Public Property incapacityDay1 As String
        Get
            Return m_incapacityDay1
        End Get
        Set(ByVal value As String)
            m_incapacityDay1 = value
            NotifyPropertyChanged("incapacityDay1")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for incapacityDay5
    ''' </summary>
    Private m_incapacityDay5 As String = String.Empty
    ''' <summary>
    ''' Represents column IncapacityDay5
    ''' </summary>
    Public Property incapacityDay5 As String
        Get
            Return m_incapacityDay5
        End Get
        Set(ByVal value As String)
            m_incapacityDay5 = value
            NotifyPropertyChanged("incapacityDay5")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for parts
    ''' </summary>
    Private m_parts As String = String.Empty
    ''' <summary>
    ''' Represents column Parts
    ''' </summary>
    Public Property parts As String
        Get
            Return m_parts
        End Get
        Set(ByVal value As String)
            m_parts = value
            NotifyPropertyChanged("parts")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for partsCodeA
    ''' </summary>
    Private m_partsCodeA As String = String.Empty
    ''' <summary>
    ''' Represents column PartsCodeA
    ''' </summary>
    Public Property partsCodeA As String
        Get
            Return m_partsCodeA
        End Get
        Set(ByVal value As String)
            m_partsCodeA = value
            NotifyPropertyChanged("partsCodeA")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for partsCodeB
    ''' </summary>
    Private m_partsCodeB As String = String.Empty
    ''' <summary>
    ''' Represents column PartsCodeB
    ''' </summary>
    Public Property partsCodeB As String
        Get
            Return m_partsCodeB
        End Get
        Set(ByVal value As String)
            m_partsCodeB = value
            NotifyPropertyChanged("partsCodeB")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for partsCodeC
    ''' </summary>
    Private m_partsCodeC As String = String.Empty
    ''' <summary>
    ''' Represents column PartsCodeC
    ''' </summary>
    Public Property partsCodeC As String
        Get
            Return m_partsCodeC
        End Get
        Set(ByVal value As String)
            m_partsCodeC = value
            NotifyPropertyChanged("partsCodeC")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for witness1
    ''' </summary>
    Private m_witness1 As String = String.Empty
    ''' <summary>
    ''' Represents column Witness1
    ''' </summary>
    Public Property witness1 As String
        Get
            Return m_witness1
        End Get
        Set(ByVal value As String)
            m_witness1 = value
            NotifyPropertyChanged("witness1")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for witness2
    ''' </summary>
    Private m_witness2 As String = String.Empty
    ''' <summary>
    ''' Represents column Witness2
    ''' </summary>
    Public Property witness2 As String
        Get
            Return m_witness2
        End Get
        Set(ByVal value As String)
            m_witness2 = value
            NotifyPropertyChanged("witness2")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for witness3
    ''' </summary>
    Private m_witness3 As String = String.Empty
    ''' <summary>
    ''' Represents column Witness3
    ''' </summary>
    Public Property witness3 As String
        Get
            Return m_witness3
        End Get
        Set(ByVal value As String)
            m_witness3 = value
            NotifyPropertyChanged("witness3")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for witness4
    ''' </summary>
    Private m_witness4 As String = String.Empty
    ''' <summary>
    ''' Represents column Witness4
    ''' </summary>
    Public Property witness4 As String
        Get
            Return m_witness4
        End Get
        Set(ByVal value As String)
            m_witness4 = value
            NotifyPropertyChanged("witness4")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for returnedDate
    ''' </summary>
    Private m_returnedDate As String = String.Empty
    ''' <summary>
    ''' Represents column ReturnedDate
    ''' </summary>
    Public Property returnedDate As String
        Get
            Return m_returnedDate
        End Get
        Set(ByVal value As String)
            m_returnedDate = value
            NotifyPropertyChanged("returnedDate")
        End Set
    End Property

    ''' <summary>
    ''' Backing field for returned
    ''' </summary>
    Private m_returned As String = String.Empty
    ''' <summary>
    ''' Represents column Returned
    ''' </summary>
    Public Property returned As String
        Get
            Return m_returned
        End Get
        Set(ByVal value As String)
            m_returned = value
            NotifyPropertyChanged("returned")
        End Set
    End Property

    ''' <summary>
    ''' Create a shallow copy of this object.
    ''' </summary>
    Public Function ShallowCopy() As Injury
        ' MemberwiseClone copies every field, including hasChanged and the PropertyChanged
        ' delegate. Handlers subscribed to the original therefore also receive notifications
        ' raised by the copy. The string fields are shared, but strings cannot change in place, so
        ' setting a property on one object does not affect the other.
        Return DirectCast(Me.MemberwiseClone(), Injury)
    End Function

    ''' <summary>
    ''' Two objects are equal if their properties all match.
    ''' </summary>
    ''' <param name="obj">(Injury) obj to compare.</param>
    ''' <returns>Boolean</returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Comparing GetType means an instance of a subclass never equals an Injury, and the
        ' reverse holds too.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If
        
        ' Equal objects must hash alike, so a hash mismatch is a quick rejection. A matching hash
        ' still needs the property loop below, because XOR hashes collide.
        If Not Me.GetHashCode().Equals(obj.GetHashCode()) Then
            Return False
        End If
        
        ' get our type
        Dim thisType As Type = Me.GetType()
        Dim thatType As Type = obj.GetType()
        
        ' get the properties
        Dim theseProperties As Reflection.PropertyInfo() = thisType.GetProperties( _
            Reflection.BindingFlags.Instance Or _
            Reflection.BindingFlags.Public Or _
            Reflection.BindingFlags.DeclaredOnly)
            
        Dim result As Boolean = False
            
        ' loop over the properties
        For Each prop As Reflection.PropertyInfo In theseProperties
            Dim thatProp As Reflection.PropertyInfo = thatType.GetProperty(prop.Name)
            
            ' get this object's value and other object's value
            Dim thisVal As Object = prop.GetValue(Me, Nothing)
            Dim thatVal As Object = thatProp.GetValue(obj, Nothing)
            
            If Not thisVal Is Nothing And Not thatVal Is Nothing Then
                ' Each value is compared with its own Equals, so strings match only on exact
                ' content, including case.
                result = thisVal.Equals(thatVal)
                
                If Not result Then
                    Return False
                End If
                
            ElseIf thisVal Is Nothing And thatVal Is Nothing Then
                ' this instance is equal in this prop
                result = True
                
            Else
                ' one is nothing, the other is not
                Return False
            End If
        Next
        
        Return result
    End Function

    ''' <summary>
    ''' The hash of an object is the hash of all the properties XORed together.
    ''' Rather than writing the code for each and every class, we'll just
    ''' create the code using a T4 template. If you need to modify this, edit
    ''' the template and regnerate the classes.
    ''' </summary>
    ''' <returns>Integer</returns>
    Public Overrides Function GetHashCode() As Integer
        ' The hash is the XOR of every column value, so equal strings in two fields cancel out.
        ' With witness1 and witness2 both "A", those two fields add nothing to the hash. Swapping
        ' values between fields also leaves the hash unchanged: codeA "X" with codeB "Y" hashes
        ' the same as codeA "Y" with codeB "X". Any property change alters the hash, so an Injury
        ' should not be edited while it is a key in a hashed collection.
        Return  id.GetHashCode() Xor
                occurrenceDate.GetHashCode() Xor
                deathDate.GetHashCode() Xor
                reportedDate.GetHashCode() Xor
                workDate.GetHashCode() Xor
                type.GetHashCode() Xor
                codeA.GetHashCode() Xor
                codeB.GetHashCode() Xor
                codeC.GetHashCode() Xor
                source.GetHashCode() Xor
                incapacityDay1.GetHashCode() Xor
                incapacityDay5.GetHashCode() Xor
                parts.GetHashCode() Xor
                partsCodeA.GetHashCode() Xor
                partsCodeB.GetHashCode() Xor
                partsCodeC.GetHashCode() Xor
                witness1.GetHashCode() Xor
                witness2.GetHashCode() Xor
                witness3.GetHashCode() Xor
                witness4.GetHashCode() Xor
                returnedDate.GetHashCode() Xor
                returned.GetHashCode()
    End Function
    
    ''' <summary>
    ''' Default for something like a Typed Collection.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Lists that display Injury objects show the Type value. An empty type shows as a blank
        ' entry.
        Return type
    End Function
    
    ''' <summary>
    ''' Delete ourself from the database.
    ''' </summary>
    Public Sub Delete() Implements ICommonDB.Delete
        
        ' make sure we're connected
        TL2Database.dbConnect()
        
        Using ts As New TransactionScope()
        
            ' sql command for deletion
            Using cmd As Common.DbCommand = TL2Database.NewCommand( _
                "DELETE FROM [IJInfo] WHERE " & _
                "id=" & id)
            
                Try
                    ' Deleting an id that has no row affects zero rows and raises no error. The
                    ' object keeps its id and values after its row is gone.
                    cmd.ExecuteNonQuery()
                    
                Catch exp As Exception
                    My.Application.Log.WriteException(exp)
                    Throw New DataException(My.Application.Info.ProductName & " could not delete this item. " & _
                        "The command was:" & ControlChars.NewLine & cmd.CommandText & _
                        ControlChars.NewLine & "and the error was: " & exp.Message, exp)
                    
                End Try
            End Using
            
            ' Complete is reached only if the delete ran without error. Otherwise disposing the
            ' scope rolls the delete back, and dbDisconnect below is not reached.
            ts.Complete()
            
        End Using
    
        ' all done with the database for now
        TL2Database.dbDisconnect()
            
    End Sub
    
    ''' <summary>
    ''' Save this object to the database.
    ''' </summary>
    Public Sub Save() Implements ICommonDB.Save
        
        ' make sure we're connected
        TL2Database.dbConnect()

        ' When the connection did not open, Save writes nothing and raises no error, but it still
        ' calls dbDisconnect.
        If TL2Database.ConnectionState = ConnectionState.Open Then
            ' If any command throws, Complete is never called and disposing the scope rolls the
            ' transaction back. The exception also passes over the dbDisconnect call at the end.
            Using ts As New TransactionScope()
            
                ' check whether we have an existing item
                Dim exists As Boolean
                ' An unsaved Injury has id 0, so this finds a row only when a row with that id
                ' already exists. Otherwise Save falls through to an insert.
                Using cmd As Common.DbCommand = TL2Database.NewCommand( _
                    "SELECT id FROM [IJInfo] WHERE " & _
                    "id=" & id)
                
                    Try                    
                        Using reader = cmd.ExecuteReader()
                            exists = reader.HasRows
                            reader.Close()
                        End Using
                        
                    Catch exp As Exception
                        My.Application.Log.WriteException(exp)
                        Throw New DataException("Error checking for existing entry: " & _
                            exp.Message, exp)
                    End Try
                End Using
                
                ' if we have an existing item, update it
                If exists Then
                    Using cmd As Common.DbCommand = TL2Database.NewCommand(MakeUpdateQuery())
                        Try
                            cmd.ExecuteNonQuery()
                            
                        Catch exp As Exception
                            My.Application.Log.WriteException(exp)
                            Throw New DataException( _
                                My.Application.Info.ProductName & " could not save this item. " & _
                                "The command was:" & ControlChars.NewLine & cmd.CommandText & _
                                ControlChars.NewLine & "and the error was: " & exp.Message, exp)
                        End Try
                    End Using
                Else
                
                    ' either save as new or existing failed
                    Using cmd As Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery())
                        Try
                            cmd.ExecuteNonQuery()
                            
                        Catch exp As Exception
                            My.Application.Log.WriteException(exp)
                            Throw New DataException( _
                                My.Application.Info.ProductName & " could not save this item. " & _
                                "The command was:" & ControlChars.NewLine & cmd.CommandText & _
                                ControlChars.NewLine & "and the error was: " & exp.Message, exp)
                        End Try
                    End Using

                    ' get the ID
                    Using cmd As Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                        ' This read depends on running right after the insert above, before any
                        ' other insert. The two steps must stay together and in this order.
                        Try
                            ' Assigning id raises PropertyChanged and sets hasChanged True. A
                            ' just-saved item therefore still reports changed until the caller
                            ' clears the flag.
                            id = cmd.ExecuteScalar()

                        Catch exp As Exception
                            My.Application.Log.WriteException(exp)
                            Throw New DataException("Error reading ID of newly-saved item: " & _
                                exp.Message, exp)
                        End Try
                    End Using
                End If

                ' Complete is reached only after the existence check and either the update or the
                ' insert plus id read have all succeeded.
                ts.Complete()
            
            End Using
        End If
        
        ' all done with the database for now
        TL2Database.dbDisconnect()
            
    End Sub
    
    ''' <summary>
    ''' Save this object to the database as a whole new entry.
    ''' </summary>
    Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew
        
        ' make sure we're connected
        TL2Database.dbConnect()

        If TL2Database.ConnectionState = ConnectionState.Open Then
            ' SaveAsNew inserts whether or not a row with this id already exists. It then replaces
            ' id with the new row's id, so afterwards this object refers to the new row and the
            ' earlier row is left as it was.
            Using ts As New TransactionScope()
            
                ' always save as new
                Using cmd As Common.DbCommand = TL2Database.NewCommand(MakeInsertQuery())
                    Try
                        cmd.ExecuteNonQuery()

                    Catch exp As Exception
                        My.Application.Log.WriteException(exp)
                        Throw New DataException( _
                            My.Application.Info.ProductName & " could not save this item. " & _
                            "The command was:" & ControlChars.NewLine & cmd.CommandText & _
                            ControlChars.NewLine & "and the error was: " & exp.Message, exp)
                    End Try
                End Using

                ' get the ID
                Using cmd As Common.DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
                    Try
                        ' As in Save, assigning the new id marks this item changed again.
                        id = cmd.ExecuteScalar()
                    Catch exp As Exception
                        My.Application.Log.WriteException(exp)
                        Throw New DataException("Error reading ID of newly-saved item: " & _
                            exp.Message, exp)
                    End Try
                End Using

                ts.Complete()
            
            End Using
        End If
        
        ' all done with the database for now
        TL2Database.dbDisconnect()
            
    End Sub
    
    ' INotifyPropertyChanged stuff
    Public Event PropertyChanged(obj As Object, e As PropertyChangedEventArgs) Implements _
        INotifyPropertyChanged.PropertyChanged
        
    Private Sub NotifyPropertyChanged(propertyName As String)
        ' The event is raised before hasChanged is set, so a handler that reads hasChanged still
        ' sees the value from before this change. Assigning a property the value it already holds
        ' still raises the event and marks the item changed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        hasChanged = True
    End Sub

    ' save as a new item
    Private Function MakeInsertQuery() As String
        ' id is left out so the database assigns it. The column list and the value list must stay
        ' in the same order, with 21 entries each. Every value, empty ones included, is written as
        ' a quoted string.
        Return "INSERT INTO [IJInfo] (OccurrenceDate, DeathDate, ReportedDate, WorkDate, Type, CodeA, CodeB, CodeC, Source, IncapacityDay1, IncapacityDay5, Parts, PartsCodeA, PartsCodeB, PartsCodeC, Witness1, Witness2, Witness3, Witness4, ReturnedDate, Returned) VALUES (" & _
            TL2Database.QuoteStringSQL(occurrenceDate) & ", " & _
            TL2Database.QuoteStringSQL(deathDate) & ", " & _
            TL2Database.QuoteStringSQL(reportedDate) & ", " & _
            TL2Database.QuoteStringSQL(workDate) & ", " & _
            TL2Database.QuoteStringSQL(type) & ", " & _
            TL2Database.QuoteStringSQL(codeA) & ", " & _
            TL2Database.QuoteStringSQL(codeB) & ", " & _
            TL2Database.QuoteStringSQL(codeC) & ", " & _
            TL2Database.QuoteStringSQL(source) & ", " & _
            TL2Database.QuoteStringSQL(incapacityDay1) & ", " & _
            TL2Database.QuoteStringSQL(incapacityDay5) & ", " & _
            TL2Database.QuoteStringSQL(parts) & ", " & _
            TL2Database.QuoteStringSQL(partsCodeA) & ", " & _
            TL2Database.QuoteStringSQL(partsCodeB) & ", " & _
            TL2Database.QuoteStringSQL(partsCodeC) & ", " & _
            TL2Database.QuoteStringSQL(witness1) & ", " & _
            TL2Database.QuoteStringSQL(witness2) & ", " & _
            TL2Database.QuoteStringSQL(witness3) & ", " & _
            TL2Database.QuoteStringSQL(witness4) & ", " & _
            TL2Database.QuoteStringSQL(returnedDate) & ", " & _
            TL2Database.QuoteStringSQL(returned) & ")"
    End Function

    ' update 
    Private Function MakeUpdateQuery() As String
        ' Every column is overwritten, so empty properties replace whatever the row held. The
        ' WHERE clause limits the change to the row with this id.
        Return "UPDATE [IJInfo] SET " & _
            "OccurrenceDate=" & TL2Database.QuoteStringSQL(occurrenceDate) & ", " & _
            "DeathDate=" & TL2Database.QuoteStringSQL(deathDate) & ", " & _
            "ReportedDate=" & TL2Database.QuoteStringSQL(reportedDate) & ", " & _
            "WorkDate=" & TL2Database.QuoteStringSQL(workDate) & ", " & _
            "Type=" & TL2Database.QuoteStringSQL(type) & ", " & _
            "CodeA=" & TL2Database.QuoteStringSQL(codeA) & ", " & _
            "CodeB=" & TL2Database.QuoteStringSQL(codeB) & ", " & _
            "CodeC=" & TL2Database.QuoteStringSQL(codeC) & ", " & _
            "Source=" & TL2Database.QuoteStringSQL(source) & ", " & _
            "IncapacityDay1=" & TL2Database.QuoteStringSQL(incapacityDay1) & ", " & _
            "IncapacityDay5=" & TL2Database.QuoteStringSQL(incapacityDay5) & ", " & _
            "Parts=" & TL2Database.QuoteStringSQL(parts) & ", " & _
            "PartsCodeA=" & TL2Database.QuoteStringSQL(partsCodeA) & ", " & _
            "PartsCodeB=" & TL2Database.QuoteStringSQL(partsCodeB) & ", " & _
            "PartsCodeC=" & TL2Database.QuoteStringSQL(partsCodeC) & ", " & _
            "Witness1=" & TL2Database.QuoteStringSQL(witness1) & ", " & _
            "Witness2=" & TL2Database.QuoteStringSQL(witness2) & ", " & _
            "Witness3=" & TL2Database.QuoteStringSQL(witness3) & ", " & _
            "Witness4=" & TL2Database.QuoteStringSQL(witness4) & ", " & _
            "ReturnedDate=" & TL2Database.QuoteStringSQL(returnedDate) & ", " & _
            "Returned=" & TL2Database.QuoteStringSQL(returned) & _
            " WHERE id=" & id
    End Function
    
    ''' <summary>
    ''' Handle loading data from the database. Data should be in the form
    ''' of a DbDataReader.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1304:SpecifyCultureInfo", MessageId:="System.Convert.ToInt64(System.String)")> _
    Private Shared Function LoadData(ByRef theData As Common.DbDataReader) As Injury
        Dim temp As New Injury
        With temp
            ' A DBNull column skips the assignment and keeps the default: 0 for id and
            ' String.Empty for the text fields. The reader value is converted to Long or String
            ' implicitly on assignment.
            If Not IsDBNull( theData.Item("id")) Then
                ' Each assignment here goes through the property setter. A freshly loaded Injury
                ' therefore has hasChanged True and has raised one PropertyChanged per non-null
                ' column. Callers that track edits need to reset hasChanged after loading.
                .id = theData.Item("id")
            End If
            If Not IsDBNull( theData.Item("OccurrenceDate")) Then
                .occurrenceDate = theData.Item("OccurrenceDate")
            End If
            If Not IsDBNull( theData.Item("DeathDate")) Then
                .deathDate = theData.Item("DeathDate")
            End If
            If Not IsDBNull( theData.Item("ReportedDate")) Then
                .reportedDate = theData.Item("ReportedDate")
            End If
            If Not IsDBNull( theData.Item("WorkDate")) Then
                .workDate = theData.Item("WorkDate")
            End If
            If Not IsDBNull( theData.Item("Type")) Then
                .type = theData.Item("Type")
            End If
            If Not IsDBNull( theData.Item("CodeA")) Then
                .codeA = theData.Item("CodeA")
            End If
            If Not IsDBNull( theData.Item("CodeB")) Then
                .codeB = theData.Item("CodeB")
            End If
            If Not IsDBNull( theData.Item("CodeC")) Then
                .codeC = theData.Item("CodeC")
            End If
            If Not IsDBNull( theData.Item("Source")) Then
                .source = theData.Item("Source")
            End If
            If Not IsDBNull( theData.Item("IncapacityDay1")) Then
                .incapacityDay1 = theData.Item("IncapacityDay1")
            End If
            If Not IsDBNull( theData.Item("IncapacityDay5")) Then
                .incapacityDay5 = theData.Item("IncapacityDay5")
            End If
            If Not IsDBNull( theData.Item("Parts")) Then
                .parts = theData.Item("Parts")
            End If
            If Not IsDBNull( theData.Item("PartsCodeA")) Then
                .partsCodeA = theData.Item("PartsCodeA")
            End If
            If Not IsDBNull( theData.Item("PartsCodeB")) Then
                .partsCodeB = theData.Item("PartsCodeB")
            End If
            If Not IsDBNull( theData.Item("PartsCodeC")) Then
                .partsCodeC = theData.Item("PartsCodeC")
            End If
            If Not IsDBNull( theData.Item("Witness1")) Then
                .witness1 = theData.Item("Witness1")
            End If
            If Not IsDBNull( theData.Item("Witness2")) Then
                .witness2 = theData.Item("Witness2")
            End If
            If Not IsDBNull( theData.Item("Witness3")) Then
                .witness3 = theData.Item("Witness3")
            End If
            If Not IsDBNull( theData.Item("Witness4")) Then
                .witness4 = theData.Item("Witness4")
            End If
            If Not IsDBNull( theData.Item("ReturnedDate")) Then
                .returnedDate = theData.Item("ReturnedDate")
            End If
            If Not IsDBNull( theData.Item("Returned")) Then
                .returned = theData.Item("Returned")
            End If

        End With
        
        Return temp
    End Function

    ''' <summary>
    ''' Get a Injury object from its ID.
    ''' </summary>
    Public Shared Function GetInjury( _
            theID As String  _
        ) As Injury
        
        ' A non-numeric ID, an ID with no matching row and a connection that did not open all
        ' return this blank Injury with id 0. The result alone does not tell these cases apart.
        Dim temp As New Injury
        
        ' check that input will turn into an ID
        If Not IsNumeric(theID) OrElse theID.Length = 0 Then Return temp
        
        ' connect to db
        TL2Database.dbConnect()
        
        If TL2Database.ConnectionState = ConnectionState.Open Then

            ' build text ID
            Using cmd As Common.DbCommand = TL2Database.NewCommand("SELECT * FROM [IJInfo] WHERE " & _
                "id=" & theID)

                Try
                    Using reader = cmd.ExecuteReader()
                        If reader.HasRows Then
                            ' Only the first matching row is loaded.
                            reader.Read()
                            temp = LoadData(reader)
                        End If
                    
                        reader.Close()
                    End Using
                    
                Catch exp As Exception
                    My.Application.Log.WriteException(exp)
                    ' A failure while reading is logged first and then rethrown wrapped in a
                    ' DataException. In that case no blank Injury is returned and dbDisconnect is
                    ' not reached.
                    Throw New DataException("Error getting Injury: " & _
                            exp.Message, exp)
                End Try
            End Using
        End If
        
        ' disconnect from db
        TL2Database.dbDisconnect()
        
        Return temp
        
    End Function

End Class

End Namespace
