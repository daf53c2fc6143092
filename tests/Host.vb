' Test helper: a Form hosting wcPortfolioSet set up by the example host's own SetUp, against the
' stand-in quote server, with the control's events recorded and the user's mouse and keys
' raised on the editors the control exposes.
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Host
    Implements IDisposable

    Public Shared ReadOnly QuotesFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "quotes.txt")
    Private Shared strServerUrl As String

    Public ReadOnly Form As Form
    Public ReadOnly Control As wcPortfolioSet
    Public ReadOnly Events As New List(Of String)
    Public ReadOnly Folder As String

    ''' <summary>
    ''' The stand-in quote server, started once on a free port of 127.0.0.1.
    ''' </summary>
    Public Shared Function ServerUrl() As String
        ' The URL is cached in a shared field, so the server is started at most once per test
        ' process and then reused by every Host built without a Url. Nothing stops it between
        ' tests.
        If strServerUrl Is Nothing Then
            Dim intPort As Integer = FreePort()
            QuoteServer.Start(intPort, QuotesFile)
            strServerUrl = "http://127.0.0.1:" & intPort & "/"
        End If
        Return strServerUrl
    End Function

    ''' <summary>
    ''' Binding to port 0 lets the OS pick an unused loopback port. The listener is stopped straight
    ''' away, which frees the port for QuoteServer.Start to bind.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        ' Assigning to the function name sets the return value, and execution still goes on to
        ' Stop the listener.
        FreePort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' <summary>
    ''' Url Nothing means the shared quote server. Load False skips LoadControl. A SymbolList given
    ''' here is set before LoadControl runs, which is the order
    ''' Job11_SavedPortfolioLoadsBeforeLoadControl checks.
    ''' </summary>
    Public Sub New(Optional ByVal Url As String = Nothing, Optional ByVal Load As Boolean = True, Optional ByVal SymbolList As String = Nothing)
        ' InvokeAsync captures the current SynchronizationContext, so ReturnValueCompleted is
        ' posted back to this thread as a window message. It only runs while Pump, WaitFor or
        ' Raise call DoEvents. Without this line the completion would run on a pool thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' Each Host gets its own empty folder, named with a fresh GUID, and passes it to SetUp.
        ' Job15 expects Temp.html to appear in it.
        Folder = Path.Combine(Path.GetTempPath(), "wcp" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        ' The form's size fixes the grid's layout, and Mouse turns cells into pixel positions
        ' through that layout.
        Form = New Form With {.Width = 1100, .Height = 500}
        Control = New wcPortfolioSet With {.Dock = DockStyle.Fill}
        Form.Controls.Add(Control)
        Example.Program.SetUp(Control, If(Url, ServerUrl()), 5, Folder)
        ' Each handler records one string: the event name, then the chosen arguments joined by
        ' '|'. The tests compare against these exact strings. SendErrorMsg trims its name,
        ' ItemChange drops its first argument, AlertSetting drops its last, and RemoveAlert keeps
        ' only symbol and operator.
        AddHandler Control.SendErrorMsg, Sub(n, m) Events.Add("SendErrorMsg " & n.Trim() & ": " & m)
        AddHandler Control.ItemChange, Sub(p, i, s, pr, q, sp, sq, lo, up, v, c) Events.Add("ItemChange " & String.Join("|", i, s, pr, q, sp, sq, lo, up, v, c))
        AddHandler Control.AlertSetting, Sub(i, r, s, p, o, v, m) Events.Add("AlertSetting " & String.Join("|", i, r, s, p, o, v))
        AddHandler Control.RemoveAlert, Sub(s, p, o, v, m) Events.Add("RemoveAlert " & String.Join("|", s, o))
        AddHandler Control.StartGetWs, Sub(s, t) Events.Add("StartGetWs " & s)
        AddHandler Control.LoadComplete, Sub(s, t) Events.Add("LoadComplete")
        AddHandler Control.OpenWith, Sub(s) Events.Add("OpenWith " & s)
        AddHandler Control.Drag, Sub(s, c) Events.Add("Drag " & s)
        AddHandler Control.DoubleClickColumn, Sub(s, r, c) Events.Add("DoubleClickColumn " & String.Join("|", s, r, c))
        AddHandler Control.Activated, Sub() Events.Add("Activated")
        AddHandler Control.MouseOverColumn, Sub(s) Events.Add("MouseOverColumn " & s)
        AddHandler Control.MouseLeaveColumn, Sub(b) Events.Add("MouseLeaveColumn")
        ' The form is shown before LoadControl, so the control already has a window handle and its
        ' docked size when it loads.
        Form.Show()
        If SymbolList IsNot Nothing Then Control.SymbolList = SymbolList
        If Load Then Control.LoadControl()
        ' Lets the messages queued during loading run before the constructor returns.
        Pump()
    End Sub

    ''' <summary>
    ''' Row 1 is the header row. Data rows start at 2, and columns 1 to 11 follow the header order
    ''' checked in Job01.
    ''' </summary>
    Public Function Cell(ByVal Row As Integer, ByVal Col As Integer) As String
        Return Control.oGridlist.TextMatrix(Row, Col)
    End Function

    ''' <summary>
    ''' Prefix match: "StartGetWs" counts requests for any symbol, while "StartGetWs PTT" counts
    ''' only PTT's.
    ''' </summary>
    Public Function Count(ByVal Prefix As String) As Integer
        Return Events.Where(Function(e) e.StartsWith(Prefix)).Count()
    End Function

    Public Function Editor(ByVal Name As String) As TextBox
        ' First throws InvalidOperationException when no editor has that name.
        Return Control.TextBoxes.First(Function(t) t.Name = Name)
    End Function

    Public Function Tool(ByVal Name As String) As ToolStripTextBox
        Return Control.ToolStripTextBoxes.First(Function(t) t.Name = Name)
    End Function

    ''' <summary>
    ''' Runs the message loop for the given time. The loop is post-tested, so at least one DoEvents
    ''' happens even for 0.
    ''' </summary>
    Public Shared Sub Pump(Optional ByVal Milliseconds As Integer = 50)
        Dim oUntil As Date = Now.AddMilliseconds(Milliseconds)
        Do
            Application.DoEvents()
            Thread.Sleep(5)
        Loop While Now < oUntil
    End Sub

    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Milliseconds As Integer = 10000) As Boolean
        Dim oUntil As Date = Now.AddMilliseconds(Milliseconds)
        ' Polls the condition between DoEvents calls. On timeout it returns False rather than
        ' throwing, so callers wrap it in Assert.True when the wait matters.
        While Not Condition()
            If Now > oUntil Then Return False
            Application.DoEvents()
            Thread.Sleep(5)
        End While
        ' After success it pumps another 50 ms, so messages posted alongside the awaited one, such
        ' as total updates, are handled too.
        Pump()
        Return True
    End Function

    ''' <summary>
    ''' Raises one of the control's protected On... handlers, as Windows does for a user's input.
    ''' </summary>
    Public Shared Sub Raise(ByVal Target As Object, ByVal Method As String, ByVal e As EventArgs)
        ' The overload is chosen by e's runtime type, so a MouseEventArgs picks
        ' OnMouseDown(MouseEventArgs) and not another overload. If no method matches, oMethod is
        ' Nothing and the Invoke fails. Exceptions thrown inside the handler arrive wrapped in
        ' TargetInvocationException.
        Dim oMethod As MethodInfo = Target.GetType().GetMethod(Method, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing)
        oMethod.Invoke(Target, New Object() {e})
        ' Handles anything the handler posted before the caller checks results.
        Application.DoEvents()
    End Sub

    Public Sub Mouse(ByVal Kind As String, ByVal Row As Integer, ByVal Col As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left, Optional ByVal Clicks As Integer = 1)
        ' Three pixels in from the cell's top-left corner, so a hit-test on the PictureBox falls
        ' inside (Row, Col) and not on its edge.
        Dim x As Integer = Control.oGridlist.GetCellLeft(Row, Col) + 3
        Dim y As Integer = Control.oGridlist.GetCellTop(Row, Col) + 3
        Raise(Control.PictureBox, "On" & Kind, New MouseEventArgs(Button, Clicks, x, y, 0))
    End Sub

    Public Sub Click(ByVal Row As Integer, ByVal Col As Integer)
        ' Only down and up are raised, with no OnClick. Job16 raises OnClick on its own.
        Mouse("MouseDown", Row, Col)
        Mouse("MouseUp", Row, Col)
    End Sub

    ''' <summary>
    ''' Types Text into an editor and presses Enter.
    ''' </summary>
    Public Shared Sub Type(ByVal Box As Object, ByVal Text As String)
        ' Box is late bound, so TextBox, ToolStripTextBox and ComboBox all work. Text is set
        ' directly without key events, then character 13 is raised through OnKeyPress as the Enter
        ' that commits it.
        Box.Text = Text
        Raise(Box, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
    End Sub

    ''' <summary>
    ''' Clicks the row's symbol cell, types Symbol and Enter, and waits for the quote.
    ''' </summary>
    Public Sub EnterSymbol(ByVal Row As Integer, ByVal Symbol As String)
        ' The LoadComplete count is taken before acting, so the wait ends on the next LoadComplete
        ' and not on one from earlier. When none arrives, as for an unknown or empty symbol,
        ' WaitFor gives up after its 10-second default and this returns anyway.
        Dim intDone As Integer = Count("LoadComplete")
        Click(Row, 1)
        Control.ComBoBox.Text = Symbol
        ' The symbol editor is committed with Enter through OnKeyDown. Type's OnKeyPress route is
        ' used for it only with AutoComplete off.
        Raise(Control.ComBoBox, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        WaitFor(Function() Count("LoadComplete") > intDone)
    End Sub

    ''' <summary>
    ''' A row of Symbol bought at Price for Qty, through the editors.
    ''' </summary>
    Public Sub Buy(ByVal Row As Integer, ByVal Symbol As String, ByVal Price As String, ByVal Qty As String)
        ' Order matters: the price editor opens once the quote has arrived (Job02), and the
        ' quantity editor opens after the price's Enter (Job03).
        EnterSymbol(Row, Symbol)
        Type(Editor("tbPrice"), Price)
        Type(Editor("tbQty"), Qty)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form disposes the control it holds. The pump then lets pending messages
        ' drain before the next test.
        Form.Dispose()
        Pump()
    End Sub
End Class

''' <summary>
''' An HTTP peer on 127.0.0.1 that records each request it gets and answers it with a SOAP reply
''' holding Result, in the SOAP version of the request; a silent one never answers.
''' </summary>
Public Class Recorder
    Implements IDisposable

    Public ReadOnly Port As Integer
    ''' <summary>
    ''' A concurrent queue, because the Serve thread adds requests while the test thread counts and
    ''' reads them.
    ''' </summary>
    Public ReadOnly Requests As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly oListener As TcpListener

    Public Sub New(ByVal Result As String, Optional ByVal Silent As Boolean = False)
        ' The listener starts in the constructor, before the worker thread. Port is then valid at
        ' once, and early connections wait in the backlog until Serve accepts them.
        oListener = New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Port = CType(oListener.LocalEndpoint, IPEndPoint).Port
        Dim oWorker As New Thread(Sub() Serve(Result, Silent))
        ' A background thread does not keep the test process alive after the run.
        oWorker.IsBackground = True
        oWorker.Start()
    End Sub

    ''' <summary>
    ''' Serves one request per connection, one connection at a time. It reads byte by byte and
    ''' decodes the whole buffer each time to find the blank line that ends the headers.
    ''' </summary>
    Private Sub Serve(ByVal Result As String, ByVal Silent As Boolean)
        Try
            Do
                Dim oClient As TcpClient = oListener.AcceptTcpClient()
                Dim oStream As NetworkStream = oClient.GetStream()
                Dim oBytes As New List(Of Byte)
                Dim strText As String = ""
                Do
                    Dim intByte As Integer = oStream.ReadByte()
                    If intByte < 0 Then Exit Do
                    oBytes.Add(CByte(intByte))
                    strText = Text.Encoding.UTF8.GetString(oBytes.ToArray())
                    Dim intHead As Integer = strText.IndexOf(vbCrLf & vbCrLf)
                    If intHead > 0 Then
                        Dim oLength As Match = Regex.Match(strText, "Content-Length: *(\d+)", RegexOptions.IgnoreCase)
                        ' The header's byte length plus Content-Length gives the full request
                        ' size. For example, a 200-byte head and "Content-Length: 300" stop
                        ' reading at 500 bytes.
                        If oBytes.Count >= Text.Encoding.UTF8.GetByteCount(strText.Substring(0, intHead + 4)) + CInt(oLength.Groups(1).Value) Then Exit Do
                    End If
                Loop
                ' The request is recorded before any reply, so it is seen even when Silent.
                Requests.Enqueue(strText)
                ' A silent recorder neither answers nor closes the connection, so the client waits
                ' until its own timeout fires.
                If Silent Then Continue Do
                ' SOAP 1.2 requests carry application/soap+xml, while SOAP 1.1 uses text/xml. The
                ' reply's envelope namespace and content type follow the request, so either client
                ' version can parse it.
                Dim bSoap12 As Boolean = strText.Contains("application/soap+xml")
                Dim strEnvelope As String = If(bSoap12, "http://www.w3.org/2003/05/soap-envelope", "http://schemas.xmlsoap.org/soap/envelope/")
                Dim arrBody() As Byte = QuoteServer.Reply(strEnvelope, Result)
                ' Content-Length is the body's byte count. "Connection: close" and closing the
                ' socket make every request arrive on a new connection.
                Dim strHead As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: " & If(bSoap12, "application/soap+xml", "text/xml") & "; charset=utf-8" & vbCrLf & "Content-Length: " & arrBody.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                Dim arrHead() As Byte = Text.Encoding.ASCII.GetBytes(strHead)
                oStream.Write(arrHead, 0, arrHead.Length)
                oStream.Write(arrBody, 0, arrBody.Length)
                oClient.Close()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the blocked AcceptTcpClient throw, and Serve's empty Catch
        ' ends the worker thread.
        oListener.Stop()
    End Sub
End Class

''' <summary>
''' Closes each message box shown while it runs, keeping the text of its fields.
''' </summary>
Public Class MessageBoxCloser
    Implements IDisposable

    ''' <summary>
    ''' One entry per closed box, in the order they were closed: the caption, then the box's
    ''' non-null string fields joined by spaces.
    ''' </summary>
    Public ReadOnly Texts As New List(Of String)
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread whenever messages are pumped, including inside a
    ''' modal message box's own loop. That lets it close the box while the test's call is still
    ''' blocked in it. It is enabled from construction.
    ''' </summary>
    Private WithEvents oTimer As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}

    Private Sub oTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles oTimer.Tick
        ' The open forms are copied to a list first, because closing a form changes
        ' Application.OpenForms while it is being walked.
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If oForm.GetType().Name.Contains("MessageBox") Then
                Dim oFields = oForm.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
                Texts.Add(oForm.Text & ": " & String.Join(" ", oFields.Select(Function(f) TryCast(f.GetValue(oForm), String)).Where(Function(t) t IsNot Nothing)))
                oForm.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Dispose()
    End Sub
End Class
