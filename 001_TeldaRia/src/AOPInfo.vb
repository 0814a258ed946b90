''' <summary>
''' One state and area of practice pair that the documents database holds templates for.
''' </summary>
Public Class AOPInfo
    Public Property state As String = String.Empty
    Public Property aop As String = String.Empty
End Class
