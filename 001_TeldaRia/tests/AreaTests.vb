Imports Xunit

Public Class AreaTests
    Inherits TempDatabase

    <Fact>
    Public Sub Divorce_PartyChildOpposingCounsel()
        ' Each loader gets the id back from RoundTrip and converts it with CStr, because these
        ' areas look records up by a string id.
        RoundTrip(New Divorce.Common.Party, Function(id) Divorce.Common.Party.GetParty(CStr(id)))
        RoundTrip(New Divorce.Common.OpposingCounsel, Function(id) Divorce.Common.OpposingCounsel.GetOpposingCounsel(CStr(id)))
        ' Child has no lookup by id here, so the loader scans GetChildren for the matching id and
        ' falls back to a new Child instead of Nothing; caseReference is set to 3 before the trip.
        RoundTrip(New Divorce.Common.Child With {.caseReference = 3}, Function(id) If(Divorce.Common.Child.GetChildren().Cast(Of Divorce.Common.Child).FirstOrDefault(Function(c) c.id = CLng(id)), New Divorce.Common.Child))

        ' A state with no city starts its own line, and the age goes up only on the birthday.
        Dim party As New Divorce.Common.Party With {.address1 = "12 Main St", .state = "MA", .dob = Date.Today.AddYears(-40).AddDays(5).ToShortDateString}
        ' AddressBlock joins its lines with vbVerticalTab. With address1 and state set and no
        ' city, the result is the street, one vertical tab, then the state.
        Assert.Equal("12 Main St" & vbVerticalTab & "MA", party.AddressBlock)
        ' The birth date is 40 years back plus 5 days, so the 40th birthday is still 5 days away
        ' and age reads 39.
        Assert.Equal("39", party.age)
    End Sub

    <Fact>
    Public Sub Criminal_PersonAttorney()
        RoundTrip(New Criminal.MA.Person, Function(id) Criminal.MA.Person.GetPerson(CStr(id)))
        ' Besides being stored and reloaded, the attorney returned by RoundTrip must report no
        ' pending changes.
        Assert.False(RoundTrip(New Criminal.MA.Attorney, Function(id) Criminal.MA.Attorney.GetAttorney(CStr(id))).hasChanged)
    End Sub

    <Fact>
    Public Sub GenLit_PersonAttorney()
        RoundTrip(New GenLit.MA.Person, Function(id) GenLit.MA.Person.GetPerson(CStr(id)))
        RoundTrip(New GenLit.MA.Attorney, Function(id) GenLit.MA.Attorney.GetAttorney(CStr(id)))
    End Sub

    <Fact>
    Public Sub PersonalInjury_PersonAttorney()
        RoundTrip(New PersonalInjury.MA.Person, Function(id) PersonalInjury.MA.Person.GetPerson(CStr(id)))
        RoundTrip(New PersonalInjury.MA.Attorney, Function(id) PersonalInjury.MA.Attorney.GetAttorney(CStr(id)))
    End Sub

    <Fact>
    Public Sub Probate_PersonAttorneyCaseFileNumber()
        RoundTrip(New Probate.Common.Person, Function(id) Probate.Common.Person.GetPerson(CStr(id)))
        RoundTrip(New Probate.Common.Attorney, Function(id) Probate.Common.Attorney.GetAttorney(CStr(id)))
        ' The case file number type sits under Probate.RI, not under Probate.Common like the
        ' person and attorney.
        RoundTrip(New Probate.RI.CaseFileNumber, Function(id) Probate.RI.CaseFileNumber.GetCaseFileNumber(CStr(id)))

        ' An old misspelled party type is put right.
        Dim heir As New Probate.Common.Person With {.firstName = "Hal", .pType = "Decedent's Heir"}
        ' The heir is saved with the old spelling first so the fix runs over a stored row. The
        ' check reloads by id instead of reading the in-memory heir.
        heir.Save()
        TL2Database.FixProbateDecedentPTypes()
        Assert.Equal("Decedent Heir", Probate.Common.Person.GetPerson(CStr(heir.id)).pType)

        ' Clearing the flag first means only the email setter can turn hasChanged back on.
        heir.hasChanged = False
        heir.email = "hal@heirs.example"
        Assert.True(heir.hasChanged)
    End Sub

    <Fact>
    Public Sub RealEstate_PersonAttorneyDeedProperty()
        RoundTrip(New RealEstate.Common.Person, Function(id) RealEstate.Common.Person.GetPerson(CStr(id)))
        RoundTrip(New RealEstate.Common.Attorney, Function(id) RealEstate.Common.Attorney.GetAttorney(CStr(id)))
        RoundTrip(New RealEstate.Common.PropertyInfo, Function(id) RealEstate.Common.PropertyInfo.GetProperty(CStr(id)))
    End Sub

    <Fact>
    Public Sub WorkersComp_Records()
        RoundTrip(New WorkersComp.MA.Employee, Function(id) WorkersComp.MA.Employee.GetPerson(CStr(id)))
        RoundTrip(New WorkersComp.MA.Employer, Function(id) WorkersComp.MA.Employer.GetPerson(CStr(id)))
        RoundTrip(New WorkersComp.MA.Insurer, Function(id) WorkersComp.MA.Insurer.GetInsurer(CStr(id)))
        RoundTrip(New WorkersComp.MA.ThirdParty, Function(id) WorkersComp.MA.ThirdParty.GetParty(CStr(id)))
        RoundTrip(New WorkersComp.MA.ThirdPartyInsurer, Function(id) WorkersComp.MA.ThirdPartyInsurer.GetInsurer(CStr(id)))
        RoundTrip(New WorkersComp.MA.Injury, Function(id) WorkersComp.MA.Injury.GetInjury(CStr(id)))
        RoundTrip(New WorkersComp.MA.MedicalTreatment, Function(id) WorkersComp.MA.MedicalTreatment.GetMedicalTreatment(CStr(id)))
        RoundTrip(New WorkersComp.MA.VocationalRehabilitation, Function(id) WorkersComp.MA.VocationalRehabilitation.GetVRInfo(CStr(id)))
        RoundTrip(New WorkersComp.MA.DIA, Function(id) WorkersComp.MA.DIA.GetDIA(CStr(id)))
    End Sub

    <Fact>
    Public Sub Corporate_CorporationParty()
        RoundTrip(New Corporate.MA.Corporation, Function(id) Corporate.MA.Corporation.GetCorporation(CStr(id)))
        RoundTrip(New Corporate.MA.Party, Function(id) Corporate.MA.Party.GetParty(CStr(id)))
        ' A Nothing id gives back a party with id 0, not Nothing or an exception.
        Assert.Equal(0L, Corporate.MA.Party.GetParty(Nothing).id)
    End Sub

    <Fact>
    Public Sub Cases()
        ' Cases are keyed by index, which the third argument names. GetCase takes a number, so the
        ' loader uses CLng.
        RoundTrip(New TLCase With {.active = True}, Function(id) TLCase.GetCase(CLng(id)), "index")
    End Sub
End Class
