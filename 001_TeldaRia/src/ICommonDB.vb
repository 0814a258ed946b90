''' <summary>
''' Declares three parameterless members: Save, SaveAsNew and Delete, each with no result.
''' </summary>
Public Interface ICommonDB
    Sub Save()
    Sub SaveAsNew()
    Sub Delete()
End Interface
