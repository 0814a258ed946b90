Imports Xunit

Public Class FirmAndConsultationTests
    Inherits TempDatabase

    <Fact>
    Public Sub FirmInfo_SavesOneRecord_AndNotifiesChanges()
        ' GetFirm returns an object even when no firm is stored. After Delete its name may be
        ' Nothing, hence the concatenation with an empty string at the end.
        Dim firm = FirmInfo.GetFirm()
        Dim changed As New List(Of String)
        ' Each assignment raises one event with its property name, and Save and SaveAsNew raise
        ' none.
        AddHandler firm.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        firm.name = "Lee & Park"
        firm.phone = "555-0100"
        firm.Save()
        ' Save clears hasChanged.
        Assert.False(firm.hasChanged)
        firm.city = "Providence"
        firm.SaveAsNew()
        Assert.Equal({"name", "phone", "city"}, changed.ToArray)
        Dim stored = FirmInfo.GetFirm()
        Assert.Equal("Lee & Park", stored.name)
        Assert.Equal("Providence", stored.city)
        Assert.False(stored.hasChanged)
        stored.Delete()
        Assert.Equal(String.Empty, FirmInfo.GetFirm().name & "")
    End Sub

    <Fact>
    Public Sub ConsultationData_SaveListGetDelete()
        Dim consult As New ConsultationData With {.name = "Walk In", .ssn = "222-33-4444"}
        consult.Save()
        Assert.Equal("222-33-4444", ConsultationData.GetConsultationData(consult.id).ssn)
        consult.name = "Walk-in Client"
        ' The second Save updates the same row by id, so the listing holds one consultation with
        ' the new name.
        consult.Save()
        Assert.Equal({"Walk-in Client"}, ConsultationData.GetConsultations().Cast(Of ConsultationData).Select(Function(c) c.name).ToArray)
        consult.Delete()
        Assert.Empty(ConsultationData.GetConsultations())
    End Sub
End Class
