''' <summary>
''' Declares one conversion member taking a target System.Type and returning an Object.
''' </summary>
Public Interface ICommonAttorney
    Function ConvertTo(theType As System.Type) As Object
End Interface
