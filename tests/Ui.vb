Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

' The tests share one UI thread, the stand-ins and the program's saved settings, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: every test body runs on one long-lived UI thread, and modal forms (message boxes
''' and dialogs) that open meanwhile are handed to a responder that closes them.
''' </summary>
Friend Module Ui

    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly Worker As Thread = StartWorker()

    Private Declare Function XOpenDisplay Lib "libX11" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11" (ByVal display As IntPtr) As Integer

    Private Function StartWorker() As Thread
        ' Mono opens the X display once for the process, and if that one try fails every form after
        ' it fails too; a display that now and then refused the first connection failed whole runs.
        Dim display As IntPtr = IntPtr.Zero
        For i As Integer = 1 To 50
            display = XOpenDisplay(IntPtr.Zero)
            If display <> IntPtr.Zero Then Exit For
            Thread.Sleep(200)
        Next
        If display = IntPtr.Zero Then Throw New InvalidOperationException("X display " & Environment.GetEnvironmentVariable("DISPLAY") & " refuses connections; XAUTHORITY=" & Environment.GetEnvironmentVariable("XAUTHORITY") & "; /tmp/.X11-unix holds " & String.Join(" ", IO.Directory.GetFileSystemEntries("/tmp/.X11-unix")))
        XCloseDisplay(display)
        Dim t As New Thread(Sub()
                                For Each job As Action In Work.GetConsumingEnumerable()
                                    job()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs body on the UI thread and rethrows what it threw.</summary>
    Sub Run(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("UI test body did not finish")
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Runs body (on the UI thread); each modal form opened meanwhile is passed once to respond,
    ''' which must close it (or open another modal form first). Returns the titles of the modal
    ''' forms seen, in order; a message box's text is added after its title as "title: text".
    ''' </summary>
    Function WithModals(ByVal body As Action, ByVal respond As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of Form)
        Dim titles As New List(Of String)
        Dim candidate As Form = Nothing
        Using timer As New Windows.Forms.Timer With {.Interval = 50}
            ' Only the innermost modal form is answered, once it has stood for two ticks: a dialog
            ' whose Load shows a message box is answered after that box.
            AddHandler timer.Tick, Sub()
                                       Dim top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                       If top Is Nothing OrElse seen.Contains(top) Then Return
                                       If top IsNot candidate Then
                                           candidate = top
                                           Return
                                       End If
                                       seen.Add(top)
                                       titles.Add(Describe(top))
                                       top.BeginInvoke(Sub() respond(top))
                                   End Sub
            timer.Start()
            body()
            timer.Stop()
        End Using
        Return titles
    End Function

    ''' <summary>Closes every modal form with DialogResult Yes (message boxes of OK alone ignore it).</summary>
    Function WithModals(ByVal body As Action) As List(Of String)
        Return WithModals(body, Sub(f) Answer(f, DialogResult.Yes))
    End Function

    ''' <summary>Closes a message box or any other modal form with result.</summary>
    Sub Answer(ByVal f As Form, ByVal result As DialogResult)
        f.DialogResult = result
    End Sub

    Function IsMessageBox(ByVal f As Form) As Boolean
        Return f.GetType.Name = "MessageBoxForm"
    End Function

    Private Function Describe(ByVal f As Form) As String
        If Not IsMessageBox(f) Then Return f.Text
        Dim message As Object = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
        Return f.Text & ": " & CStr(message)
    End Function

    ''' <summary>Waits on the UI thread, keeping its messages flowing, until done returns True.</summary>
    Sub WaitUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until done()
            If Now > limit Then Throw New TimeoutException("condition not met in " & seconds & " s")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Calls a private or friend method of obj, as the program's own code calls it.</summary>
    Function Invoke(ByVal obj As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return obj.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(obj, args)
    End Function

    ''' <summary>Reads a private property or field of obj.</summary>
    Function GetMember(ByVal obj As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p As PropertyInfo = obj.GetType.GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(obj)
        Return obj.GetType.GetField(name, flags).GetValue(obj)
    End Function

End Module
