''' <summary>
''' Holds one filter choice, a string value tagged State, AOP or Other, and shows as that value; the
''' two-argument constructor converts its untyped arguments with CStr and CInt.
''' </summary>
Public Class FilterItem
    Public Enum FilterItemType
        State
        AOP
        Other
    End Enum

    Public Property value As String = String.Empty
    Public Property filterType As FilterItemType = FilterItemType.Other

    Public Sub New()
        Me.value = String.Empty
        Me.filterType = FilterItemType.Other
    End Sub

    Public Sub New(ByVal theValue, ByVal theFilterType)
        Me.value = CStr(theValue)
        Me.filterType = CInt(theFilterType)
    End Sub

    Public Overrides Function ToString() As String
        Return Me.value
    End Function
End Class
