Imports System.Data.Common
Imports System.Text

''' <summary>
''' An attorney of the firm itself, one row of AttorneyInfo. The firm's attorneys are entered in the
''' product's main program; this library only reads them, for the display names of cases and
''' parties.
''' </summary>
Public Class Attorney
    Public Property id As Long
    Public Property fullName As String = String.Empty
    Public Property firstName As String = String.Empty
    Public Property middleName As String = String.Empty
    Public Property lastName As String = String.Empty
    Public Property bboNum As String = String.Empty
    Public Property address1 As String = String.Empty
    Public Property address2 As String = String.Empty
    Public Property city As String = String.Empty
    Public Property state As String = String.Empty
    Public Property stateFull As String = String.Empty
    Public Property zip As String = String.Empty
    Public Property phone As String = String.Empty
    Public Property fax As String = String.Empty
    Public Property email As String = String.Empty

    ''' <summary>
    ''' One-line form with empty parts skipped, as in "12 Main St, Boston, MA 02108".
    ''' </summary>
    Public ReadOnly Property AddressString() As String
        Get
            Dim stAddress As New StringBuilder
            For Each part As String In New String() {address1, address2, city, state}
                If Not String.IsNullOrEmpty(part) Then
                    If stAddress.Length > 0 Then stAddress.Append(", ")
                    stAddress.Append(part)
                End If
            Next
            If Not String.IsNullOrEmpty(zip) Then
                If stAddress.Length > 0 Then stAddress.Append(" ")
                stAddress.Append(zip)
            End If
            Return stAddress.ToString
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return fullName
    End Function

    Private Shared Function LoadData(ByRef theData As DbDataReader) As Attorney
        Dim retAttorney As New Attorney
        With retAttorney
            If Not IsDBNull(theData("id")) Then .id = CLng(theData("id"))
            If Not IsDBNull(theData("FullName")) Then .fullName = CStr(theData("FullName"))
            If Not IsDBNull(theData("FirstName")) Then .firstName = CStr(theData("FirstName"))
            If Not IsDBNull(theData("MiddleName")) Then .middleName = CStr(theData("MiddleName"))
            If Not IsDBNull(theData("LastName")) Then .lastName = CStr(theData("LastName"))
            If Not IsDBNull(theData("BBONum")) Then .bboNum = CStr(theData("BBONum"))
            If Not IsDBNull(theData("Address1")) Then .address1 = CStr(theData("Address1"))
            If Not IsDBNull(theData("Address2")) Then .address2 = CStr(theData("Address2"))
            If Not IsDBNull(theData("City")) Then .city = CStr(theData("City"))
            If Not IsDBNull(theData("State")) Then .state = CStr(theData("State"))
            If Not IsDBNull(theData("StateFull")) Then .stateFull = CStr(theData("StateFull"))
            If Not IsDBNull(theData("Zip")) Then .zip = CStr(theData("Zip"))
            If Not IsDBNull(theData("Phone")) Then .phone = CStr(theData("Phone"))
            If Not IsDBNull(theData("Fax")) Then .fax = CStr(theData("Fax"))
            If Not IsDBNull(theData("email")) Then .email = CStr(theData("email"))
        End With
        Return retAttorney
    End Function

    ''' <summary>
    ''' A non-numeric id, or one with no row, gives a blank Attorney with id 0.
    ''' </summary>
    Public Shared Function GetAttorney(ByVal theID As String) As Attorney
        Dim retAttorney As New Attorney
        If String.IsNullOrEmpty(theID) OrElse Not IsNumeric(theID) Then Return retAttorney
        dbConnect()
        If TL2Database.ConnectionState = ConnectionState.Open Then
            Using readCMD As DbCommand = NewCommand("SELECT * FROM [AttorneyInfo] WHERE id=" & CLng(theID))
                Try
                    Using reader As DbDataReader = readCMD.ExecuteReader
                        If reader.HasRows Then
                            reader.Read()
                            retAttorney = LoadData(reader)
                        End If
                        reader.Close()
                    End Using
                Catch ex As Exception
                    My.Application.Log.WriteException(ex)
                    Throw New DataException("Error getting the firm's attorney: " & ex.Message, ex)
                End Try
            End Using
        End If
        dbDisconnect()
        Return retAttorney
    End Function

    ''' <summary>
    ''' True when the id names a row of AttorneyInfo, the firm's own attorneys.
    ''' </summary>
    Public Shared Function IsAttorneyInMyFirm(ByVal theID As String) As Boolean
        Return GetAttorney(theID).id <> 0
    End Function
End Class
