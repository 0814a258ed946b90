' Stand-in for an installed copy of the case-management program (not in this repository), which
' the Migration Wizard moves to a new computer. For the current user it leaves what an
' installation leaves: the registry values the wizard reads, the folders they name, and a .db3
' database made through TeldaRia, holding the cases, user templates and favourites given on the
' command line.
'
' BranoBexInstall <folder> [case=<State>/<AOP>/<Name>[=<alternate folder>]]...
'                          [template=<State>/<AOP>/<FormType>/<File.ext>]...
'                          [favorite=<State>/<AOP>/<File.ext>]...
Imports System.IO
Imports TeldaRia

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: BranoBexInstall <folder> [case=State/AOP/Name[=alternate folder]]... [template=State/AOP/FormType/File.ext]... [favorite=State/AOP/File.ext]...")
            Return 2
        End If
        Dim folder As String = Path.GetFullPath(args(0))
        Dim casesPath As String = Path.Combine(folder, "Cases")
        Dim documentsPath As String = Path.Combine(folder, "Documents")
        Dim databaseFile As String = Path.Combine(folder, "branobex.db3")
        Dim templatesPath As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "BranoBex Document Software", "My Templates")
        ' The program's per-user folder, where it keeps favoritedocs.sqlite and usertemplates.sqlite.
        Dim userFolder As String = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
        For Each dir As String In New String() {casesPath, documentsPath, templatesPath, userFolder}
            Directory.CreateDirectory(dir)
        Next

        TL2Database.CreateNewDatabase(databaseFile)
        TL2Database.OpenDatabase(databaseFile)
        For Each arg As String In args.Skip(1)
            Dim kind As String = arg.Substring(0, Math.Max(0, arg.IndexOf("="c)))
            Dim value As String = arg.Substring(kind.Length + 1)
            Dim parts As String() = value.Split("/"c)
            Select Case kind
                Case "case"
                    Dim nameAndFolder As String() = String.Join("/", parts.Skip(2)).Split(New Char() {"="c}, 2)
                    Dim theCase As New TLCase With {.state = parts(0), .aop = parts(1), .caseName = nameAndFolder(0), .active = True, .custom1 = "0"}
                    If nameAndFolder.Length = 2 Then
                        ' The case keeps its files in an alternate folder, named by custom1.
                        theCase.custom1 = Path.GetFullPath(nameAndFolder(1))
                        Directory.CreateDirectory(theCase.custom1)
                        File.WriteAllText(Path.Combine(theCase.custom1, nameAndFolder(0) & " notes.txt"), "Notes of " & nameAndFolder(0))
                    End If
                    theCase.Save()
                    Console.WriteLine("case " & theCase.index & ": " & theCase.caseName & If(theCase.custom1 = "0", "", " (files in " & theCase.custom1 & ")"))
                Case "template"
                    Dim template As New UserTemplate With {.state = parts(0), .aop = parts(1), .formType = parts(2), .documentFileName = Path.GetFileNameWithoutExtension(parts(3)), .fileType = Path.GetExtension(parts(3)).TrimStart("."c)}
                    Dim templateFile As String = Path.Combine(templatesPath, parts(0), parts(1), parts(2), parts(3))
                    Directory.CreateDirectory(Path.GetDirectoryName(templateFile))
                    File.WriteAllText(templateFile, "Template " & parts(3))
                    template.Save()
                    Console.WriteLine("template: " & templateFile)
                Case "favorite"
                    FavoriteDocs.SaveToFavorites(New Document With {.state = parts(0), .aop = parts(1), .documentFileName = Path.GetFileNameWithoutExtension(parts(2)), .fileType = Path.GetExtension(parts(2)).TrimStart("."c)})
                    Console.WriteLine("favorite: " & value)
                Case Else
                    Console.Error.WriteLine("unknown argument: " & arg)
                    Return 2
            End Select
        Next
        TL2Database.ForceCloseDatabase()

        ' The settings the wizard reads, under the key its GetBranoBexUserRegistryKey names.
        Dim key As String = If(IntPtr.Size = 8, "HKEY_CURRENT_USER\Software\WOW6432Node\Evlabex\BranoBex", "HKEY_CURRENT_USER\Software\Evlabex\BranoBex")
        My.Computer.Registry.SetValue(key, "tlver", My.Application.Info.Version.ToString)
        My.Computer.Registry.SetValue(key, "CasesPath", casesPath)
        My.Computer.Registry.SetValue(key, "DocumentsPath", documentsPath)
        My.Computer.Registry.SetValue(key, "databaseFileName", databaseFile)
        Console.WriteLine("installed in " & folder & "; settings under " & key)
        Return 0
    End Function
End Module
