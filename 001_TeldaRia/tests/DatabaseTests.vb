Imports System.IO
Imports Xunit

Public Class DatabaseTests
    Inherits TempDatabase

    <Fact>
    Public Sub CreateNewDatabase_MakesEveryTableAndLoadsTheStates()
        For Each table As String In New String() {"AOP", "AttorneyInfo", "CaseInfo", "ChildInfo", "ClientInfo", "DocumentInfo", "reAttorneyInfo", "States", "UserTemplates", "dbversion", "CorporateParties"}
            Assert.True(TL2Database.TableExists(table), table)
        Next
        Assert.Equal("Massachusetts", TL2Database.GetFullStateName("MA"))
        Assert.Contains("RI", TL2Database.GetStateAbbreviations().Cast(Of String)())
    End Sub
End Class
