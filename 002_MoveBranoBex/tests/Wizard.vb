Imports System.Diagnostics
Imports System.IO
Imports Xunit

''' <summary>
''' A temporary user (HOME) for one test: the product stand-in installs into it, and the wizard
''' runs as its own process under it, driven by WizardRobot. The registry (~/.mono), the per-user
''' folders and the event log all live in that HOME.
''' </summary>
Public Class Wizard
    Implements IDisposable

    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "wizard-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Install As String

    Public Sub New()
        Directory.CreateDirectory(Home)
        Install = Path.Combine(Home, "BranoBex")
    End Sub

    Public ReadOnly Property UserFolder As String
        Get
            Return Path.Combine(Home, ".config", "Promethean Software Corporation", "BranoBex", "2.8.0.0")
        End Get
    End Property

    Public ReadOnly Property TemplatesFolder As String
        Get
            Return Path.Combine(Home, "BranoBex Document Software", "My Templates")
        End Get
    End Property

    Public Function Start(ByVal program As String, ByVal ParamArray args As String()) As Process
        Dim info As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program)}.Concat(args).Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("HOME") = Home
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(Home, "eventlog")
        Return Process.Start(info)
    End Function

    Public Function Run(ByVal program As String, ByVal ParamArray args As String()) As String
        Using p As Process = Start(program, args)
            Dim output = p.StandardOutput.ReadToEndAsync()
            Dim errors = p.StandardError.ReadToEndAsync()
            If Not p.WaitForExit(180000) Then
                Try
                    p.Kill()
                Catch ex As InvalidOperationException
                End Try
                Throw New TimeoutException(program & " did not finish")
            End If
            ' What the robot saw is on standard output; standard error holds Mono's and X's own notes.
            Return output.Result
        End Using
    End Function

    ''' <summary>
    ''' Installs the product stand-in into Install, as the program's installation would be.
    ''' </summary>
    Public Sub InstallProduct(ByVal ParamArray args As String())
        Dim output = Run("BranoBexInstall.exe", {Install}.Concat(args).ToArray)
        Assert.Contains("installed in", output)
    End Sub

    ''' <summary>
    ''' Runs the wizard through the robot's steps and returns what the robot saw.
    ''' </summary>
    Public Function Steps(ByVal ParamArray robotSteps As String()) As String
        Dim seen As String = Run("WizardRobot.exe", robotSteps)
        ' What follows the program's end ("exit N") is the robot process shutting down, where Mono
        ' now and then prints a crash report of its own.
        Dim ending As Integer = seen.IndexOf(vbLf & "exit ")
        If ending >= 0 AndAlso seen.IndexOf(vbLf, ending + 1) > 0 Then seen = seen.Substring(0, seen.IndexOf(vbLf, ending + 1) + 1)
        Return seen
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Home, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
