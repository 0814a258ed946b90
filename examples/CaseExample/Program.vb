Imports TeldaRia

' The README's example: a caller of the library.
Module Program
    Sub Main(ByVal args As String())
        ' A GUID in the name keeps runs from sharing a file, and the file is deleted at the end.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "example-" & Guid.NewGuid.ToString("N") & ".db3")
        TL2Database.CreateNewDatabase(file)
        ' The database is opened right after it is created and before any Save, the same order the
        ' installer stub uses.
        TL2Database.OpenDatabase(file)

        Dim theCase As New TLCase With {.caseName = "Smith v. Smith", .state = "MA", .aop = "Divorce", .active = True}
        theCase.Save()
        ' caseReference takes theCase.index, which is read after theCase.Save() has run.
        Dim client As New Divorce.Common.Party With {.caseReference = theCase.index, .firstName = "Pat", .lastName = "Smith", .ssn = "111-22-3333"}
        client.Save()

        For Each c As TLCase In TLCase.GetCases()
            Console.WriteLine("Case " & c.index & ": " & c.caseName)
            For Each p As Divorce.Common.Party In Divorce.Common.Party.GetParties(c.index)
                Console.WriteLine("  Party: " & p.fullName)
            Next
        Next
        ' A new client with the same SSN, on another case, is a conflict.
        For Each conflict As String In TL2Database.CheckForConflictsOfInterest("111-22-3333", "Pat Smith", 0)
            Console.WriteLine("Conflict: " & conflict)
        Next
        ' The database is closed before its file is deleted.
        TL2Database.ForceCloseDatabase()
        IO.File.Delete(file)
    End Sub
End Module
