Imports Xunit

Public Class ConversionTests
    Inherits TempDatabase

    <Fact>
    Public Sub Party_ConvertsToAnotherArea_AndBackToItsSource()
        Dim source As New Criminal.MA.Person With {.cRef = "7", .firstName = "Ann", .lastName = "Lee", .ssn = "123-45-6789", .city = "Salem"}
        ' The common party keeps the very source object, not a copy, and builds nameFML from the
        ' first and last names.
        Dim common = CType(source.ConvertTo(GetType(TLCommon.CommonParty)), TLCommon.CommonParty)
        Assert.Same(source, common.SourceObject)
        Assert.Equal("Ann Lee", common.nameFML)

        ' A child made by a conversion can be stored and read back.
        Dim child = CType(common.ConvertTo(GetType(Divorce.Common.Child)), Divorce.Common.Child)
        ' Single needs exactly one stored child in case 7, and in the fresh database this is the
        ' only one.
        child.caseReference = 7
        child.Save()
        Dim stored = Divorce.Common.Child.GetChildren().Cast(Of Divorce.Common.Child).Single(Function(c) c.caseReference = 7)
        ' The child keeps a single fullName built from the converted first and last names.
        Assert.Equal("Ann Lee", stored.fullName)
        Assert.Equal("123-45-6789", stored.ssn)

        common.city = "Boston"
        ' UpdateSource writes the common party's edits back into the in-memory source.
        common.UpdateSource()
        Assert.Equal("Boston", source.city)

        Dim fromChild = CType(stored.ConvertTo(GetType(TLCommon.CommonParty)), TLCommon.CommonParty)
        fromChild.lastName = "Park"
        fromChild.UpdateSource()
        ' Changing the last name on the common copy rebuilds the child's fullName when
        ' UpdateSource runs.
        Assert.Equal("Ann Park", stored.fullName)
        ' A target type with no conversion throws InvalidCastException.
        Assert.Throws(Of InvalidCastException)(Function() stored.ConvertTo(GetType(String)))

        ' An edited email goes back to a source that carries one; edits to a clone reach no
        ' handler of the original.
        Dim spouse As New Divorce.Common.Party With {.firstName = "Sam", .email = "sam@old.example"}
        Dim fromSpouse = CType(spouse.ConvertTo(GetType(TLCommon.CommonParty)), TLCommon.CommonParty)
        Dim heard As New List(Of String)
        AddHandler fromSpouse.PropertyChanged, Sub(s, e) heard.Add(e.PropertyName)
        ' The clone does not carry the original's PropertyChanged handlers, so heard stays empty.
        CType(fromSpouse.Clone(), TLCommon.CommonParty).city = "Lynn"
        Assert.Empty(heard)
        fromSpouse.email = "sam@new.example"
        fromSpouse.UpdateSource()
        Assert.Equal("sam@new.example", spouse.email)
    End Sub

    <Fact>
    Public Sub Attorney_ConvertsToAnotherArea_AndBackToItsSource()
        Dim source As New Probate.Common.Attorney With {.fullName = "Ray Q Law", .bboNum = "555", .email = "ray@law.example"}
        ' The BBO number and fullName carry across areas. The common attorney then splits the
        ' fullName, so the middle name reads Q.
        Dim realEstate = CType(source.ConvertTo(GetType(RealEstate.Common.Attorney)), RealEstate.Common.Attorney)
        Assert.Equal("555", realEstate.bboNum)
        Dim common = CType(realEstate.ConvertTo(GetType(TLCommon.CommonAttorney)), TLCommon.CommonAttorney)
        Assert.Equal("Q", common.middleName)
        common.email = "ray@new.example"
        common.UpdateSource()
        Assert.Equal("ray@new.example", realEstate.email)
        ' Converting back to Probate joins the name parts into the original fullName again.
        Dim back = CType(realEstate.ConvertTo(GetType(Probate.Common.Attorney)), Probate.Common.Attorney)
        Assert.Equal("Ray Q Law", back.fullName)
    End Sub
End Class
