Imports Xunit

Public Class CaseTests
    Inherits TempDatabase

    <Fact>
    Public Sub GetCases_ListsActiveOrAll_WithCriteria()
        ' One active MA case and one inactive RI case, so each GetCases call below can be told
        ' apart by the names it returns.
        Dim open As New TLCase With {.caseName = "Open matter", .state = "MA", .active = True}
        open.Save()
        Dim closed As New TLCase With {.caseName = "Closed matter", .state = "RI", .active = False}
        closed.Save()

        Assert.Equal({"Open matter"}, TLCase.GetCases().Cast(Of TLCase).Select(Function(c) c.caseName).ToArray)
        ' With no argument only active cases are listed. Passing True lists both, and the second
        ' argument filters on state.
        Assert.Equal(2, TLCase.GetCases(True).Count)
        Assert.Equal({"Closed matter"}, TLCase.GetCases(True, "state='RI'").Cast(Of TLCase).Select(Function(c) c.caseName).ToArray)
        ' With False the filter applies to active cases only, and the sole RI case is inactive.
        Assert.Empty(TLCase.GetCases(False, "state='RI'"))
    End Sub

    <Fact>
    Public Sub DisplayNames_ComeFromTheFirmsAttorneyOrOpposingCounsel()
        AddFirmAttorney(DatabasePath, "Ada Firm", "ada@firm.example")
        Dim theCase As New TLCase With {.caseName = "Doe v. Doe", .aReference = "1", .active = True}
        theCase.Save()
        Assert.Equal("Ada Firm", TLCase.GetCase(theCase.index).AttorneyDisplayName)
        ' In the fresh database this first case gets index 1.
        Assert.Equal(1, theCase.index)

        ' The party is never saved; its display fields are resolved through caseReference and
        ' custom5.
        Dim ours As New Divorce.Common.Party With {.caseReference = theCase.index, .firstName = "Jane", .custom5 = "1"}
        Assert.Equal("Ada Firm", ours.AttorneyDisplayName)
        Assert.Equal("ada@firm.example", ours.AttorneyDisplayEmail)

        ' Not one of the firm's attorneys: the case's opposing counsel is found through ocReference.
        Dim counsel As New Divorce.Common.OpposingCounsel With {.fullName = "Otto Counsel", .phone = "555-0101"}
        ' Saving another counsel first keeps Otto's id from being the first one, so the match must
        ' come through ocReference.
        Call New Divorce.Common.OpposingCounsel With {.fullName = "First Counsel"}.Save()
        counsel.Save()
        theCase.ocReference = CStr(counsel.id)
        theCase.Save()
        Dim theirs As New Divorce.Common.Party With {.caseReference = theCase.index, .firstName = "John", .custom5 = "99"}
        Assert.Equal("Otto Counsel", theirs.AttorneyDisplayName)
        ' Reading the display name replaced the 99 in custom5 with the counsel's id.
        Assert.Equal(CStr(counsel.id), theirs.custom5)
        Assert.Equal("555-0101", theirs.AttorneyDisplayPhone)
    End Sub
End Class
