Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Runs MoveBranoBex.exe in an application domain of its own (so the program is the entry
''' assembly and reads its own config) while a thread works through the steps on the command line,
''' as a user would, printing what it sees:
'''   click:Name                 click a button of the wizard (btnBack, btnNext, btnCancel, btnFinish too)
'''   browse:ButtonEditName=path press the editor's Browse button and type the path into the file
'''                              dialog (an empty path cancels it)
'''   page:PageName              wait until the wizard shows that page
'''   state                      print the page and whether Back and Next are enabled
'''   message:Button             wait for a message box, print it and press the button of that caption
'''   form:Name                  wait for that form and print its labels and text boxes
'''   press:Form.Control         click a button, link or check box of a form
'''   key:Key                    press a key on the wizard (its KeyUp, as KeyPreview passes it)
'''   throw:text                 raise an exception on the wizard's thread
''' When the program ends the robot prints "exit" and its exit code.
''' </summary>
Public Module Robot
    Function Main(ByVal args As String()) As Integer
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim setup As New AppDomainSetup With {.ApplicationBase = folder, .ConfigurationFile = Path.Combine(folder, "MoveBranoBex.exe.config")}
        Dim domain As AppDomain = AppDomain.CreateDomain("MoveBranoBex", Nothing, setup)
        Dim steps = CType(domain.CreateInstanceAndUnwrap(GetType(Steps).Assembly.FullName, GetType(Steps).FullName), Steps)
        steps.Start(args)
        Dim code As Integer = domain.ExecuteAssembly(Path.Combine(folder, "MoveBranoBex.exe"), New String() {})
        Console.WriteLine("exit " & code)
        Return If(steps.Failed, 3, 0)
    End Function
End Module

Public Class Steps
    Inherits MarshalByRefObject

    Private Const TimeoutMs As Integer = 60000
    Public Failed As Boolean

    Public Sub Start(ByVal args As String())
        Dim t As New Thread(Sub() Run(args)) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Run(ByVal args As String())
        For Each stepText As String In args
            Dim colon As Integer = stepText.IndexOf(":"c)
            Dim verb As String = If(colon < 0, stepText, stepText.Substring(0, colon))
            Dim arg As String = If(colon < 0, String.Empty, stepText.Substring(colon + 1))
            Try
                DoStep(verb, arg)
            Catch ex As ThreadAbortException
                ' The program ended while this step waited.
                Return
            Catch ex As Exception
                Console.WriteLine("failed " & stepText & ": " & ex.Message)
                Console.Out.Flush()
                Failed = True
                Environment.Exit(3)
            End Try
        Next
    End Sub

    Private Sub DoStep(ByVal verb As String, ByVal arg As String)
        Select Case verb
            Case "click"
                Dim form = MainForm
                Dim b = CType(FindControl(form, arg), ButtonBase)
                form.BeginInvoke(New MethodInvoker(AddressOf CType(b, Button).PerformClick))
                ' Queued behind the click, so it returns once the click has been handled. The form is
                ' taken before the click, which may close it.
                Sync(form)
            Case "browse"
                Dim parts = arg.Split(New Char() {"="c}, 2)
                Dim form = MainForm
                Dim editor = FindControl(form, parts(0))
                Dim browse = Descendants(editor).OfType(Of Button).First
                ' Set once the editor's handler has returned, that is after the dialog has closed and
                ' the wizard has taken the file (or the cancel).
                Dim handled As New ManualResetEventSlim
                form.BeginInvoke(New MethodInvoker(Sub()
                                                       browse.PerformClick()
                                                       handled.Set()
                                                   End Sub))
                ' Mono's file dialog is a form holding the CommonDialog that shows it; its file name box
                ' and Save/Open button are fields of that dialog.
                Dim dialog = WaitFor(Function(f) f.GetType.Name = "DialogForm")
                Thread.Sleep(500)
                Dim owner = dialog.GetType.GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog)
                Dim field = Function(name As String) GetType(FileDialog).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(owner)
                If parts(1).Length = 0 Then
                    dialog.BeginInvoke(New MethodInvoker(Sub() dialog.Close()))
                Else
                    Dim fileName = CType(field("fileNameComboBox"), ComboBox)
                    Dim accept = CType(field("openSaveButton"), Button)
                    dialog.BeginInvoke(New MethodInvoker(Sub()
                                                             fileName.Text = parts(1)
                                                             accept.PerformClick()
                                                         End Sub))
                End If
                WaitUntil(Function() handled.IsSet)
            Case "page"
                Dim form = MainForm
                WaitUntil(Function() CStr(OnUi(form, Function() SelectedPage(form).Name)) = arg)
                Console.WriteLine("page " & arg)
            Case "state"
                Dim form = MainForm
                Console.WriteLine(OnUi(form, Function() "state " & SelectedPage(form).Name & " back=" & FindControl(form, "btnBack").Enabled & " next=" & FindControl(form, "btnNext").Enabled))
            Case "message"
                Dim box = WaitFor(Function(f) f.GetType.Name = "MessageBoxForm")
                Thread.Sleep(300)
                Dim text = box.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)
                Console.WriteLine("message " & box.Text & ": " & CStr(text).Replace(vbCr, "").Replace(vbLf, " "))
                Dim buttons = CType(box.GetType.GetField("buttons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box), Button())
                Dim target = buttons.First(Function(b) b IsNot Nothing AndAlso String.Equals(b.Text.Replace("&", ""), arg, StringComparison.OrdinalIgnoreCase))
                box.BeginInvoke(New MethodInvoker(AddressOf target.PerformClick))
                WaitUntil(Function() Not Application.OpenForms.Cast(Of Form).Contains(box))
                Thread.Sleep(300)
            Case "form"
                Dim form = WaitFor(Function(f) f.Name = arg AndAlso f.Visible)
                Thread.Sleep(300)
                Console.WriteLine("form " & arg & ": " & CStr(OnUi(form, Function() String.Join(" | ", Descendants(form).Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBox).Select(Function(c) c.Text.Replace(vbCr, "").Replace(vbLf, " "))))))
            Case "press"
                Dim names = arg.Split("."c)
                Dim form = WaitFor(Function(f) f.Name = names(0) AndAlso f.Visible)
                Dim target = FindControl(form, names(1))
                form.BeginInvoke(New MethodInvoker(Sub() Press(target)))
                Thread.Sleep(300)
            Case "key"
                Dim key = New KeyEventArgs(CType([Enum].Parse(GetType(Keys), arg), Keys))
                Dim onKeyUp = GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic)
                Dim form = MainForm
                form.BeginInvoke(New MethodInvoker(Sub() onKeyUp.Invoke(form, New Object() {key})))
            Case "throw"
                ' From a timer's Tick, so the exception leaves an event handler of the message loop.
                MainForm.BeginInvoke(New MethodInvoker(Sub()
                                                           Dim timer As New System.Windows.Forms.Timer With {.Interval = 10}
                                                           AddHandler timer.Tick, Sub()
                                                                                      timer.Stop()
                                                                                      Throw New InvalidOperationException(arg)
                                                                                  End Sub
                                                           timer.Start()
                                                       End Sub))
            Case Else
                Throw New ArgumentException("unknown step " & verb)
        End Select
        Console.Out.Flush()
    End Sub

    Private Shared Sub Press(ByVal target As Control)
        If TypeOf target Is CheckBox Then
            Dim box = CType(target, CheckBox)
            box.Checked = Not box.Checked
        ElseIf TypeOf target Is LinkLabel Then
            Dim link = CType(target, LinkLabel)
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Else
            CType(target, Button).PerformClick()
        End If
    End Sub

    Private ReadOnly Property MainForm As Form
        Get
            ' Shown and its handlers have run once a call through the form's queue comes back.
            Dim form = WaitFor(Function(f) f.Name = "frmMain" AndAlso f.IsHandleCreated AndAlso f.Visible)
            Sync(form)
            Return form
        End Get
    End Property

    Private Shared Function SelectedPage(ByVal form As Form) As Control
        Dim wizard As Object = FindControl(form, "myWizardControl")
        Return CType(wizard.Pages(wizard.SelectedPageIndex), Control)
    End Function

    ''' <summary>
    ''' Returns once everything queued to the form before it has run; a form that has closed
    ''' meanwhile has nothing left to run.
    ''' </summary>
    Private Shared Sub Sync(ByVal form As Form)
        Try
            OnUi(form, Function() Nothing)
        Catch ex As InvalidOperationException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Shared Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(Descendants(c))
        Next
        Return all
    End Function

    Private Shared Function FindControl(ByVal parent As Control, ByVal name As String) As Control
        Dim found = Descendants(parent).FirstOrDefault(Function(c) c.Name = name)
        If found Is Nothing Then Throw New ArgumentException("no control " & name & " on " & parent.Name)
        Return found
    End Function

    ''' <summary>
    ''' Runs the work through the form's queue and waits for it. Under Mono, Invoke from this thread
    ''' now and then ran the work before what was queued ahead of it, so it is queued here instead.
    ''' </summary>
    Private Shared Function OnUi(ByVal form As Form, ByVal work As Func(Of Object)) As Object
        Return form.EndInvoke(form.BeginInvoke(work))
    End Function

    Private Shared Function WaitFor(ByVal match As Func(Of Form, Boolean)) As Form
        Dim found As Form = Nothing
        WaitUntil(Function()
                      found = Application.OpenForms.Cast(Of Form).ToArray.FirstOrDefault(match)
                      Return found IsNot Nothing
                  End Function)
        Return found
    End Function

    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean))
        Dim waited As Integer = 0
        Do
            Try
                If condition() Then Return
            Catch ex As InvalidOperationException
                ' The list of open forms changed while it was read; look again.
            End Try
            Thread.Sleep(100)
            waited += 100
        Loop While waited < TimeoutMs
        Throw New TimeoutException("gave up waiting")
    End Sub
End Class
