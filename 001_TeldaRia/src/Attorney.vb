Imports System.Data.Common

''' <summary>
''' An attorney of the firm itself, one row of AttorneyInfo. The firm's attorneys are entered in the
''' product's main program; this library only reads them, for the display names of cases and
''' parties.
''' </summary>
Public Class Attorney
    Public Property id As Long
    Public Property fullName As String = String.Empty
    Public Property email As String = String.Empty

    Private Shared Function LoadData(ByRef theData As DbDataReader) As Attorney
        Dim retAttorney As New Attorney
        With retAttorney
            If Not IsDBNull(theData("id")) Then .id = CLng(theData("id"))
            If Not IsDBNull(theData("FullName")) Then .fullName = CStr(theData("FullName"))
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
