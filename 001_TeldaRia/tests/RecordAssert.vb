Imports System.Reflection
Imports Xunit

''' <summary>
''' Saves a record through its own Save, reads it back through its class's getter and compares
''' every string property, then changes one, saves again (an update), and deletes it.
''' </summary>
Public Module RecordAssert

    Private Function StringProperties(ByVal record As Object) As PropertyInfo()
        Return record.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).
            Where(Function(p) p.PropertyType Is GetType(String) AndAlso p.CanWrite AndAlso p.CanRead AndAlso p.GetIndexParameters.Length = 0).ToArray
    End Function

    Private Function Snapshot(ByVal record As Object) As Dictionary(Of String, String)
        Return StringProperties(record).ToDictionary(Function(p) p.Name, Function(p) CStr(p.GetValue(record, Nothing)))
    End Function

    ''' <summary>
    ''' idName names the key property (id, or index for a case); getById reads one record back.
    ''' </summary>
    Public Function RoundTrip(Of T)(ByVal record As T, ByVal getById As Func(Of Object, T), Optional ByVal idName As String = "id") As T
        For Each p As PropertyInfo In StringProperties(record)
            p.SetValue(record, p.Name & "-" & p.Name.Length, Nothing)
        Next
        Dim expected = Snapshot(record)
        CallByName(record, "Save", CallType.Method)
        Dim id As Object = CallByName(record, idName, CallType.Get)
        Assert.NotEqual(0L, CLng(id))
        Dim loaded As T = getById(id)
        Dim actual = Snapshot(loaded)
        For Each entry In expected
            Assert.True(entry.Value = actual(entry.Key), record.GetType.FullName & "." & entry.Key & ": expected '" & entry.Value & "' but read '" & actual(entry.Key) & "'")
        Next

        ' Change a field and save again: an update of the same row.
        Dim changed As PropertyInfo = StringProperties(loaded).First(Function(p) expected(p.Name) = p.Name & "-" & p.Name.Length)
        changed.SetValue(loaded, "changed", Nothing)
        CallByName(loaded, "Save", CallType.Method)
        Assert.Equal(CLng(id), CLng(CallByName(loaded, idName, CallType.Get)))
        Assert.Equal("changed", CStr(changed.GetValue(getById(id), Nothing)))

        ' SaveAsNew writes a second row.
        CallByName(loaded, "SaveAsNew", CallType.Method)
        Dim newId As Long = CLng(CallByName(loaded, idName, CallType.Get))
        Assert.NotEqual(CLng(id), newId)

        CallByName(loaded, "Delete", CallType.Method)
        Assert.Equal(0L, CLng(CallByName(getById(newId), idName, CallType.Get)))
        Return getById(id)
    End Function
End Module
