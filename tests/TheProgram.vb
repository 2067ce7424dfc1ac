Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports TCPIP.My
Imports Xunit
Imports Xunit.Abstractions
Imports Xunit.Sdk

''' <summary>
''' Runs the program's forms on one UI thread for the whole test run, as TCPIP.exe runs them. Visual
''' Basic's default form instances are per thread, so every step that names them goes through Ui, and
''' the Host clicked once keeps port 2303 until the run ends.
''' </summary>
Friend Module TheProgram
    Private uiThread As Thread
    Private ReadOnly target As Control = StartUiThread()

    ' The new thread touches no field of this module: it would wait for this very initializer.
    Private Function StartUiThread() As Control
        Dim created As New ManualResetEventSlim()
        Dim marshal As Control = Nothing
        uiThread = New Thread(Sub()
                                  marshal = New Control()
                                  marshal.Handle.ToString()
                                  created.Set()
                                  System.Windows.Forms.Application.Run()
                              End Sub)
        uiThread.IsBackground = True
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.Start()
        created.Wait()
        Return marshal
    End Function

    Function Ui(Of T)(stepOnUi As Func(Of T)) As T
        Dim pending = target.BeginInvoke(stepOnUi)
        Assert.True(pending.AsyncWaitHandle.WaitOne(10000), "The UI thread does not answer.")
        Return CType(target.EndInvoke(pending), T)
    End Function

    Sub Ui(stepOnUi As Action)
        Ui(Function()
               stepOnUi()
               Return True
           End Function)
    End Sub

    ''' <summary>True once the UI thread's message loop has ended, as the program does when it exits.</summary>
    Function Ended() As Boolean
        Return uiThread.Join(5000)
    End Function

    ''' <summary>Waits up to five seconds for a condition checked on the UI thread.</summary>
    Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do
            If Ui(condition) Then Return True
            Thread.Sleep(20)
        Loop While watch.ElapsedMilliseconds < 5000
        Return False
    End Function

    ''' <summary>Clicks Host on the menu, unless the Host window is open already.</summary>
    Sub StartHost()
        Ui(Sub()
               If Forms.Host.Visible Then Exit Sub
               Forms.Menu.Show()
               Forms.Menu.btnHost.PerformClick()
           End Sub)
    End Sub

    ''' <summary>Starts the Host, joins as bob and waits until the host knows bob.</summary>
    Sub JoinAsBob()
        StartHost()
        ClickJoinAsBob()
        Assert.True(WaitFor(Function() Forms.Host.GetClientByName("bob") IsNot Nothing))
    End Sub

    ''' <summary>Clicks Join on the menu and answers the name prompt with bob, unless the Client
    ''' window is open already.</summary>
    Sub ClickJoinAsBob()
        Ui(Sub()
               If Forms.Join.Visible Then Exit Sub
               Dim answer As New Windows.Forms.Timer() With {.Interval = 50}
               AddHandler answer.Tick, Sub()
                                           Dim prompt = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.AcceptButton IsNot Nothing)
                                           If prompt Is Nothing Then Exit Sub
                                           answer.Dispose()
                                           prompt.Controls.OfType(Of TextBox)().Single().Text = "bob"
                                           prompt.AcceptButton.PerformClick()
                                       End Sub
               answer.Start()
               Forms.Menu.Show()
               Forms.Menu.btnJoin.PerformClick()
           End Sub)
    End Sub

    ''' <summary>Types a line into a text box and presses Enter, which raises the box's KeyUp.</summary>
    Sub EnterLine(box As TextBox, line As String)
        box.Text = line
        Raise(box, "OnKeyUp", New KeyEventArgs(Keys.Enter))
    End Sub

    ''' <summary>Presses Enter on the empty box, then enters a line; returns what the list adds.</summary>
    Function EnterEmptyThenLine(box As Func(Of TextBox), list As Func(Of ListBox), line As String) As String()
        Dim before = Ui(Function() list().Items.Count)
        Ui(Sub()
               EnterLine(box(), "")
               EnterLine(box(), line)
           End Sub)
        Return AddedTo(list, before)
    End Function

    ''' <summary>Calls a control's protected On... method, as the window system does.</summary>
    Sub Raise(control As Control, onEvent As String, e As EventArgs)
        control.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    ''' <summary>Waits for a list to grow past the count it had, then returns the items added.</summary>
    Function AddedTo(list As Func(Of ListBox), countBefore As Integer) As String()
        WaitFor(Function() list().Items.Count > countBefore)
        Return Ui(Function() list().Items.Cast(Of String)().Skip(countBefore).ToArray())
    End Function

    Sub Send(peer As TcpClient, line As String)
        Dim bytes = Text.Encoding.UTF8.GetBytes(line)
        peer.GetStream().Write(bytes, 0, bytes.Length)
    End Sub
End Module

''' <summary>Runs a class's tests in the order they are written, since closing the Host ends the program.</summary>
Public Class WrittenOrder
    Implements ITestCaseOrderer

    Public Function OrderTestCases(Of TTestCase As ITestCase)(testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements ITestCaseOrderer.OrderTestCases
        Return testCases.OrderBy(Function(c) c.TestMethod.Method.ToRuntimeMethod().MetadataToken)
    End Function
End Class
