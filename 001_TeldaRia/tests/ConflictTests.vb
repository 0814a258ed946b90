Imports Xunit

Public Class ConflictTests
    Inherits TempDatabase

    <Fact>
    Public Sub CheckForConflictsOfInterest_FindsPartiesBySsnOrName_InOtherCases()
        ' The other case holds a party with an SSN and a child with none. The consultation list
        ' holds only a name with a blank SSN.
        Dim other As New TLCase With {.caseName = "Smith v. Smith", .active = True}
        other.Save()
        Dim current As New TLCase With {.caseName = "New matter", .active = True}
        current.Save()
        Dim party As New Divorce.Common.Party With {.caseReference = other.index, .firstName = "Pat", .lastName = "Smith", .ssn = "111-22-3333"}
        party.Save()
        Dim child As New Divorce.Common.Child With {.caseReference = other.index, .firstName = "Kim", .lastName = "Smith"}
        child.Save()
        Dim consult As New ConsultationData With {.name = "Pat Smith", .ssn = ""}
        consult.Save()

        ' An SSN match is found even though the name differs. Each hit reads as the case name
        ' followed by the person's full name in parentheses.
        Dim bySsn = TL2Database.CheckForConflictsOfInterest("111-22-3333", "Someone Else", current.index)
        Assert.Equal({"Smith v. Smith (Pat Smith)"}, bySsn.Cast(Of String).ToArray)

        ' With a blank SSN the name alone matches, and children are searched as well as parties.
        Dim byName = TL2Database.CheckForConflictsOfInterest("", "Kim Smith", current.index)
        Assert.Equal({"Smith v. Smith (Kim Smith)"}, byName.Cast(Of String).ToArray)

        ' A different SSN never matches, and the current case is left out.
        Assert.Empty(TL2Database.CheckForConflictsOfInterest("999-99-9999", "Pat Smith", other.index).Cast(Of String).Where(Function(s) Not s.StartsWith("*")))
        ' Consultation list hits are prefixed with an asterisk, which is why the check above
        ' filters those out.
        Assert.Contains("*Consultation List (Pat Smith)", TL2Database.CheckForConflictsOfInterest("", "Pat Smith", current.index).Cast(Of String))
        ' Two blank inputs match nothing, not even the consultation entry with its blank SSN.
        Assert.Empty(TL2Database.CheckForConflictsOfInterest("", "", current.index))
        ' An unfilled SSN mask is blank too, so it does not match the unnamed party below.
        Call New Divorce.Common.Party With {.caseReference = other.index}.Save()
        Assert.Empty(TL2Database.CheckForConflictsOfInterest("___-__-____", "", current.index))
    End Sub

    <Fact>
    Public Sub GetAllPartiesAndAttorneys_GatherEveryArea()
        ' One record of each kind is saved. GetAllParties wraps each one as a CommonParty whose
        ' SourceObject is the original record.
        Call New Divorce.Common.Child With {.caseReference = 1, .firstName = "Kim"}.Save()
        Call New GenLit.MA.Person With {.cReference = "1", .firstName = "Gil"}.Save()
        Call New RealEstate.Common.Attorney With {.fullName = "Rea Torney"}.Save()
        Call New WorkersComp.MA.Employee With {.nameFML = "Emp Loyee", .aFullName = "Wes Comp"}.Save()

        Dim parties = TL2Database.GetAllParties().Cast(Of TLCommon.CommonParty).ToList
        Assert.Contains(parties, Function(p) TypeOf p.SourceObject Is Divorce.Common.Child AndAlso p.nameFML = "Kim")
        Assert.Contains(parties, Function(p) TypeOf p.SourceObject Is GenLit.MA.Person)
        Dim attorneys = TL2Database.GetAllAttorneys().Cast(Of TLCommon.CommonAttorney).Select(Function(a) a.nameFML).ToList
        Assert.Contains("Rea Torney", attorneys)
        ' The employee's aFullName is listed among the attorneys, so attorney names are also
        ' gathered from fields on other kinds of records.
        Assert.Contains("Wes Comp", attorneys)
    End Sub
End Class
