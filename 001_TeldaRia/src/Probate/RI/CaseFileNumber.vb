' Loads, saves and deletes case file number records (an id, a fileNum and a cRef) in the
' CaseFileNumbers table through the shared TL2Database helper. The property setters flag unsaved
' edits and raise PropertyChanged. LoadData fills an instance from a reader row and then clears
' that flag. Each database method calls dbConnect, does its work inside a TransactionScope and
' ends with dbDisconnect. SQL is built by string concatenation: text values go through
' QuoteStringSQL, and numeric ids are appended directly.
Imports System.Data.Common
Imports System.ComponentModel
Imports System.Transactions


Namespace Probate.RI
Public Class CaseFileNumber : Implements ICommonDB, INotifyPropertyChanged

#Region "Instance Variables and Properties"

  ''' <summary>
  ''' Set by any setter whose new value differs from the old one, and cleared only by LoadData or by
  ''' callers. Save and SaveAsNew leave it as it is.
  ''' </summary>
  Private m_hasChanged As Boolean
  Public Property hasChanged() As Boolean
    Get
      Return m_hasChanged
    End Get
    Set(ByVal value As Boolean)
      m_hasChanged = value
    End Set
  End Property

  Private m_id As Long
  Public Property id() As Long
    Get
      Return m_id
    End Get
    Set(ByVal value As Long)
      ' The comparison runs before the assignment, so the flag marks only a real change.
      ' PropertyChanged is raised even when the value is the same.
      If m_id <> value Then hasChanged = True
      m_id = value
      NotifyPropertyChanged("id")
    End Set
  End Property
  Private m_cRef As String
  Public Property cRef As String
    Get
      Return m_cRef
    End Get
    Set(value As String)
      ' VB string inequality treats Nothing and "" as equal, so changing Nothing to "" does not
      ' set hasChanged.
      If m_cRef <> value Then hasChanged = True
      m_cRef = value
      NotifyPropertyChanged("cRef")
    End Set
  End Property

  Private m_fileNum As String
  Public Property fileNum As String
    Get
      Return m_fileNum
    End Get
    Set(value As String)
      If m_fileNum <> value Then hasChanged = True
      m_fileNum = value
      NotifyPropertyChanged("fileNum")
    End Set
  End Property


#End Region

#Region "Save/Delete/Duplicate"

  ''' <summary>
  ''' MemberwiseClone copies every field, including m_hasChanged and the PropertyChanged handler
  ''' list, so the copy notifies the same subscribers.
  ''' </summary>
  Public Function ShallowCopy() As CaseFileNumber
    Return DirectCast(Me.MemberwiseClone(), CaseFileNumber)
  End Function

  ''' <summary>
  ''' Rejects a different runtime type or a different hash first, then compares every public
  ''' instance property this class declares. hasChanged is one of those properties, so a loaded
  ''' record (hasChanged False) and a hand-built one with the same id, fileNum and cRef (hasChanged
  ''' True) are not equal.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
      Return False
    End If
    If Not (Me.GetHashCode().Equals(obj.GetHashCode())) Then
      Return False
    End If
    Dim t1 As Type = Me.GetType()
    Dim t2 As Type = obj.GetType()

    Dim p1 As System.Reflection.PropertyInfo() = t1.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
    Dim res As Boolean = False
    For Each prop1 In p1
      Dim prop2 As System.Reflection.PropertyInfo = t2.GetProperty(prop1.Name)
      Dim v1 As Object = prop1.GetValue(Me, Nothing)
      Dim v2 As Object = prop2.GetValue(obj, Nothing)
      ' Two Nothing values count as a match, one Nothing against a value is a mismatch, and the
      ' loop stops at the first mismatch.
      If v1 IsNot Nothing And v2 IsNot Nothing Then
        res = v1.Equals(v2)
      ElseIf v1 Is Nothing And v2 Is Nothing Then
        res = True
      Else
        res = False
      End If
      If Not res Then Exit For
    Next
    Return res
  End Function

  Public Overrides Function GetHashCode() As Integer
    ' A missing fileNum or cRef hashes the same as an empty string.
    Return id.GetHashCode Xor If(fileNum, "").GetHashCode Xor If(cRef, "").GetHashCode
  End Function

  ''' <summary>
  ''' A ToString-based display shows the file number, or nothing when fileNum is unset.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return Me.fileNum
  End Function

  ''' <summary>
  ''' Removes the row by id without checking the connection state. On failure the error is logged
  ''' and rethrown as a DataException that carries the SQL, and scope.Complete is skipped so the
  ''' transaction does not commit.
  ''' </summary>
  Public Sub Delete() Implements ICommonDB.Delete

    TL2Database.dbConnect()

    Using scope As New TransactionScope
      Using cmd As DbCommand = TL2Database.NewCommand("DELETE FROM [CaseFileNumbers] WHERE id=" & Me.id.ToString)
        Try
          cmd.ExecuteNonQuery()
        Catch ex As Exception
          My.Application.Log.WriteException(ex)
          Throw New DataException(My.Application.Info.ProductName & " could not delete this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
        End Try
      End Using
      scope.Complete()
    End Using

    TL2Database.dbDisconnect()

  End Sub

  ''' <summary>
  ''' When the connection is not open, nothing is written and no error is raised; only dbDisconnect
  ''' runs.
  ''' </summary>
  Public Sub Save() Implements ICommonDB.Save

    TL2Database.dbConnect()

    If TL2Database.ConnectionState = ConnectionState.Open Then
      Using scope As New TransactionScope

        ' first, we'll check to see if this case is already in the database.
        Dim recExists As Boolean

        ' A new instance has id 0, so it takes the insert path unless a row with id 0 exists.
        Using cmd As DbCommand = TL2Database.NewCommand("SELECT id FROM [CaseFileNumbers] WHERE id=" & Me.id.ToString)
          Try
            Using reader As DbDataReader = cmd.ExecuteReader()
              recExists = reader.HasRows
              reader.Close()
            End Using
          Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New DataException("Error checking for existing entry: " & ex.Message, ex)
          End Try
        End Using

        ' if so, we need to update
        If recExists Then
          Using cmd As DbCommand = TL2Database.NewCommand(MakeUpdateQuery)
            Try
              cmd.ExecuteNonQuery()
            Catch ex As Exception
              My.Application.Log.WriteException(ex)
              Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
            End Try
          End Using
        Else

          ' need to insert. set ID to new row value
          Using cmd As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
            Try
              cmd.ExecuteNonQuery()
            Catch ex As Exception
              My.Application.Log.WriteException(ex)
              Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
            End Try
          End Using

          ' The id is read inside the same transaction as the insert. Assigning it converts the
          ' scalar to Long, sets hasChanged and raises PropertyChanged("id").
          Using cmd As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
            Try
              Me.id = cmd.ExecuteScalar
            Catch ex As Exception
              My.Application.Log.WriteException(ex)
              Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
            End Try
          End Using
        End If

        scope.Complete()
      End Using
    End If

    TL2Database.dbDisconnect()
  End Sub

  ''' <summary>
  ''' Always inserts, whatever the current id, and then replaces id with the new row's id. Saving an
  ''' existing record this way creates a second row with the same fileNum and cRef.
  ''' </summary>
  Public Sub SaveAsNew() Implements ICommonDB.SaveAsNew

    TL2Database.dbConnect()
    If TL2Database.ConnectionState = ConnectionState.Open Then
      Using scope As New TransactionScope

        Using cmd As DbCommand = TL2Database.NewCommand(MakeInsertQuery)
          Try
            cmd.ExecuteNonQuery()
          Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New DataException(My.Application.Info.ProductName & " could not save this item. The command was:" & vbCrLf & cmd.CommandText & vbCrLf & "and the error was: " & ex.Message, ex)
          End Try
        End Using

        Using cmd As DbCommand = TL2Database.NewCommand(TL2Database.GetLastRowIDQueryText)
          Try
            Me.id = cmd.ExecuteScalar
          Catch ex As Exception
            My.Application.Log.WriteException(ex)
            Throw New DataException("Error reading ID of newly-saved item: " & ex.Message, ex)
          End Try
        End Using

        scope.Complete()
      End Using
    End If

    TL2Database.dbDisconnect()

  End Sub

#Region "Property Changer"
  Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
  Private Sub NotifyPropertyChanged(ByVal propertyName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
  End Sub

#End Region

#End Region

#Region "Private"


  ''' <summary>
  ''' id is left out, so the database assigns it; Save and SaveAsNew read it back afterwards.
  ''' </summary>
  Private Function MakeInsertQuery() As String
    Return "INSERT INTO [CaseFileNumbers] (fileNum, cRef) VALUES (" & _
      TL2Database.QuoteStringSQL(Me.fileNum) & ", " & _
      TL2Database.QuoteStringSQL(Me.cRef) & ")"
  End Function

  Private Function MakeUpdateQuery() As String
    Return "UPDATE [CaseFileNumbers] SET fileNum=" & TL2Database.QuoteStringSQL(Me.fileNum) & ", cRef=" & TL2Database.QuoteStringSQL(Me.cRef) & " WHERE id=" & Me.id.ToString
  End Function

  ''' <summary>
  ''' Reads the reader's current row, so the caller must already have called Read. DBNull columns
  ''' keep the defaults of 0 and Nothing. The setters flag hasChanged while filling, so the flag is
  ''' reset at the end to mark the instance as matching the database.
  ''' </summary>
  Private Shared Function LoadData(ByRef theData As DbDataReader) As CaseFileNumber
    Dim FN As New CaseFileNumber
    With FN
      If Not IsDBNull(theData.Item("id")) Then .id = theData.Item("id")
      If Not IsDBNull(theData.Item("fileNum")) Then .fileNum = theData.Item("fileNum")
      If Not IsDBNull(theData.Item("cRef")) Then .cRef = theData.Item("cRef")
    End With
    FN.hasChanged = False
    Return FN
  End Function

#End Region

#Region "Public"

  ''' <summary>
  ''' Returns every row whose cRef equals the given case id, converted to text and quoted. For
  ''' example, case 42 selects rows with cRef "42". The result is an untyped ArrayList of
  ''' CaseFileNumber.
  ''' </summary>
  Public Shared Function GetCaseFileNumbers(ByVal theCaseID As Long) As ArrayList
    Dim RetVal As New ArrayList

    TL2Database.dbConnect()

    ' Nothing compared with a Long means 0, so a case id of 0 returns an empty list without
    ' querying.
    If theCaseID = Nothing Then Return RetVal

    If TL2Database.ConnectionState = ConnectionState.Open Then
      Using cmd As DbCommand = TL2Database.NewCommand("SELECT * FROM [CaseFileNumbers] WHERE cRef=" & TL2Database.QuoteStringSQL(theCaseID))
        Try
          Using reader As DbDataReader = cmd.ExecuteReader()
            ' No matching rows leaves RetVal empty rather than Nothing.
            If reader.HasRows Then
              Do While reader.Read
                Dim row As CaseFileNumber = CaseFileNumber.LoadData(reader)
                RetVal.Add(row)
              Loop
            End If
            reader.Close()
          End Using
        Catch ex As Exception
          My.Application.Log.WriteException(ex)
          Throw New DataException("Error getting case file number: " & ex.Message, ex)
        End Try
      End Using
    End If

    TL2Database.dbDisconnect()

    Return RetVal
  End Function

  ''' <summary>
  ''' Returns a fresh instance with id 0 when the id is not numeric or no row matches, so callers
  ''' tell "not found" apart by id.
  ''' </summary>
  Public Shared Function GetCaseFileNumber(ByVal theID As String) As CaseFileNumber
    Dim retVal As New CaseFileNumber

    ' IsNumeric already rejects an empty string; the length test compares against Nothing, which
    ' here means 0.
    If Not IsNumeric(theID) OrElse (theID.Length = Nothing) Then Return retVal

    TL2Database.dbConnect()

    If TL2Database.ConnectionState = ConnectionState.Open Then
      ' theID has passed IsNumeric, so it is appended unquoted as a number.
      Using cmd As DbCommand = TL2Database.NewCommand("SELECT * FROM [CaseFileNumbers] WHERE id=" & theID)
        Try
          Using reader As DbDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
              reader.Read()
              retVal = LoadData(reader)
            End If
            reader.Close()
          End Using
        Catch ex As Exception
          My.Application.Log.WriteException(ex)
          Throw New DataException("Error getting single case file number: " & ex.Message, ex)
        End Try
      End Using
    End If

    TL2Database.dbDisconnect()

    Return retVal

  End Function

#End Region

End Class
End Namespace
