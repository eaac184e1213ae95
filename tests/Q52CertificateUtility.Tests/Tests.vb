' Runs the jobs through FormTerminal's own code, as the program joins it, with the ComPort
' replacement and the instrument stand-in at the far end of socat links. Dialogs and message
' boxes are answered by a timer here. Prints "N passed, N failed".
Imports System.Reflection
Imports Winsoft.ComPort

''' <summary>
''' Runs ten checks in a fixed order against one shared FormTerminal window: StartTest creates it,
''' later tests depend on the certificate and settings that earlier ones leave behind, and ExitTest
''' closes it last. Each check drives buttons and the device combo box, then polls the log text or
''' counters through WaitFor, which pumps the message loop so that the port's timers and the
''' dialog-answering timers can run. Private members of the form and port are reached by reflection
''' with the Hidden flags. A failure is caught per check and counted, and the exit code is 1 when
''' any check failed.
''' </summary>
Module Tests

    ''' <summary>
    ''' These links must appear in the port list, since StartTest expects Instrument there; Missing
    ''' and Passing only appear while their tests create them.
    ''' </summary>
    Private Const Instrument As String = "/dev/ttyUSB90"
    Private Const Silent As String = "/dev/ttyUSB91"
    Private Const Missing As String = "/dev/ttyUSB92"
    Private Const Passing As String = "/dev/ttyACM90"
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private form As Q52CertificateUtility.FormTerminal
    ''' <summary>
    ''' The folder name carries the process id, and the trailing slash lets file names be joined
    ''' with plain concatenation.
    ''' </summary>
    Private ReadOnly folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "q52-tests-" & Process.GetCurrentProcess().Id)).FullName & "/"
    ''' <summary>
    ''' The two certificates differ, so a read-back shows whether the instrument still holds its
    ''' first one or the uploaded one.
    ''' </summary>
    Private ReadOnly held As Byte() = Pem("instrument")
    Private ReadOnly sent As Byte() = Pem("a different certificate")
    ''' <summary>
    ''' Holds the text of the last dialog that Answer handled; Answer resets it to Nothing.
    ''' </summary>
    Private shown As String
    Private passed, failed As Integer

    Sub Main()
        ' Links left over from an earlier run are deleted so that socat can create them again.
        For Each name In {Instrument, Silent, Missing, Passing}
            IO.File.Delete(name)
        Next
        IO.File.WriteAllBytes(folder & "held.pem", held)
        IO.File.WriteAllBytes(folder & "new.pem", sent)
        ' The Instrument link answers certificate commands from held.pem; the Silent link swallows
        ' every byte and never replies.
        Dim links As New List(Of Process) From {
            Link(Instrument, "mono " & AppDomain.CurrentDomain.BaseDirectory & "Instrument.exe " & folder & "held.pem"),
            Link(Silent, "cat >/dev/null")}

        Run("start lists the ports and zero counts", AddressOf StartTest)
        Run("read certificate", AddressOf ReadTest)
        Run("save certificate", AddressOf SaveTest)
        Run("update certificate", AddressOf UpdateTest)
        Run("port that cannot be opened", AddressOf NotFoundTest)
        Run("port where nothing answers, then a read", AddressOf TimeoutTest)
        Run("ports that come and go", AddressOf ComeAndGoTest)
        Run("line errors shown", AddressOf LineErrorTest)
        Run("copy the log", AddressOf CopyTest)
        Run("exit asks first", AddressOf ExitTest)

        For Each p In links
            p.Kill()
        Next
        For Each name In {Instrument, Silent, Missing, Passing}
            IO.File.Delete(name)
        Next
        IO.Directory.Delete(folder, True)
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Environment.Exit(If(failed = 0, 0, 1))
    End Sub

    Sub StartTest()
        form = New Q52CertificateUtility.FormTerminal()
        form.Show()
        Dim ports As String() = IO.Ports.SerialPort.GetPortNames()
        Array.Sort(ports)
        ' The combo box must list exactly the sorted port names, so a missing or extra entry fails
        ' the check.
        Expect(Combo.Items.Cast(Of String).SequenceEqual(ports) AndAlso ports.Contains(Instrument), "port list " & String.Join(" ", Combo.Items.Cast(Of String)))
        Expect(Find("lblStatusRead").Text = "Read bytes: 0" AndAlso Find("lblStatusWrite").Text = "Write bytes: 0", "counters")
        Expect(Not Find("btnSaveCert").Enabled AndAlso Find("btnRead").Enabled AndAlso Find("BtnWrite").Enabled, "buttons")
        Expect(form.Icon IsNot Nothing AndAlso Find("PictureBox1").BackgroundImage IsNot Nothing, "art")
    End Sub

    Sub ReadTest()
        Combo.SelectedItem = Instrument
        Click("btnRead")
        Expect(WaitFor(Function() Log.Contains("Read Certificate Success"), 30), "no success: " & Log)
        Expect(Find("btnSaveCert").Enabled, "Save stays disabled")
        ' The stored read includes the trailing Ctrl+Z (26) that the instrument sends after the
        ' certificate.
        Expect(ReadFileBytes().SequenceEqual(held.Concat({26})), "read bytes")
        Expect(Log.Contains("Certificate Read = " & held.Length & " bytes"), "count")
        ' Each command frame is STX, five letters and CR, which is 7 bytes. Pem("instrument") is
        ' 355 bytes, so the read counter is 7 for the reply frame plus 355 plus 1 for the EOF
        ' byte, which gives 363.
        Expect(Find("lblStatusRead").Text = "Read bytes: " & (7 + held.Length + 1) AndAlso Find("lblStatusWrite").Text = "Write bytes: 7", "byte counters")
        Expect(Find("btnRead").Enabled AndAlso Combo.Enabled, "port left open")
    End Sub

    Sub SaveTest()
        ' The dialogs open in ReportsPath; left empty, Mono's dialog may start in a folder that is gone.
        Dim settings As Object = form.GetType().Assembly.GetType("Q52CertificateUtility.My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings.ReportsPath = IO.Path.GetTempPath()
        Answer("Save", folder & "saved.pem")
        Click("btnSaveCert")
        Expect(IO.File.ReadAllBytes(folder & "saved.pem").SequenceEqual(held), "saved file")
        ' After saving, ReportsPath must be the chosen file's folder with its trailing slash.
        Expect(CStr(settings.ReportsPath) = folder, "ReportsPath " & CStr(settings.ReportsPath))
    End Sub

    Sub UpdateTest()
        ' An empty file must send nothing: the write counter stays at 0 and Read stays enabled.
        IO.File.WriteAllText(folder & "empty.pem", "")
        Answer("Open", folder & "empty.pem")
        Click("BtnWrite")
        Expect(Find("lblStatusWrite").Text = "Write bytes: 0" AndAlso Find("btnRead").Enabled, "an empty file was sent")
        Answer("Open", folder & "new.pem")
        Click("BtnWrite")
        ' The wait ends on success or on either failure text, so a failure shows the log instead
        ' of the full 90 seconds passing.
        Expect(WaitFor(Function() Log.Contains("UPDATE CERTIFICATE SUCCESS") OrElse Log.Contains("FAILURE") OrElse Log.Contains("Failed"), 90), "no end: " & Log)
        Expect(Log.Contains("Cert Download Complete") AndAlso Log.Contains("UPDATE CERTIFICATE SUCCESS"), Log)
        ' The instrument answers M0010i0 only when the bytes it received match the length
        ' announced after C0011i, and a later read then returns the new file.
        Expect(ReadFileBytes().SequenceEqual(sent.Concat({26})), "read-back is not the new certificate")
    End Sub

    Sub NotFoundTest()
        ' The dangling symbolic link is listed as a port, but opening it fails.
        Process.Start("ln", "-s " & folder & "none " & Missing).WaitForExit()
        Expect(WaitFor(Function() Combo.Items.Contains(Missing), 10), "dangling port not listed")
        Combo.SelectedItem = Missing
        Answer("OK")
        Click("btnRead")
        Expect(shown = "Com Port Not Found", "box said " & shown)
        Expect(Find("btnRead").Enabled, "Read disabled")
    End Sub

    Sub TimeoutTest()
        Combo.SelectedItem = Silent
        Click("btnRead")
        Expect(WaitFor(Function() Log.Contains("Read Certificate Timeout1 Error"), 20), "no timeout: " & Log)
        Expect(Find("btnRead").Enabled AndAlso Not Find("btnSaveCert").Enabled, "buttons after timeout")
        Answer("Open", folder & "new.pem")
        Click("BtnWrite")
        Expect(WaitFor(Function() Log.Contains("Timeout No Response"), 25), "no update timeout: " & Log)
        ' A read from the answering port must still succeed after the update has timed out.
        Combo.SelectedItem = Instrument
        Click("btnRead")
        Expect(WaitFor(Function() Log.Contains("Read Certificate Success") OrElse Log.Contains("Error"), 30) AndAlso Log.Contains("Success"), "read after an update timeout: " & Log)
    End Sub

    Sub ComeAndGoTest()
        Combo.SelectedItem = Instrument
        ' The port scan runs once a second, so arrival and removal are each given 10 seconds.
        Dim p As Process = Link(Passing, "cat >/dev/null")
        Expect(WaitFor(Function() Combo.Items.Contains(Passing), 10), "arrival not listed")
        Expect(CStr(Combo.SelectedItem) = Instrument, "choice lost on arrival")
        p.Kill()
        IO.File.Delete(Passing)
        Expect(WaitFor(Function() Not Combo.Items.Contains(Passing), 10), "removal still listed")
        Expect(CStr(Combo.SelectedItem) = Instrument AndAlso Find("btnRead").Enabled, "choice lost on removal")
        p = Link(Passing, "cat >/dev/null")
        Expect(WaitFor(Function() Combo.Items.Contains(Passing), 10), "second arrival not listed")
        Combo.SelectedItem = Passing
        ' The port is removed while it is in use, so the form should report that removal in a
        ' message box.
        Click("btnRead")
        Answer("OK")
        p.Kill()
        IO.File.Delete(Passing)
        Expect(WaitFor(Function() shown IsNot Nothing, 10) AndAlso shown.Contains("in-use by this application was removed"), "box said " & shown)
    End Sub

    Sub LineErrorTest()
        ' The port never raises LineError itself, so the event's backing field is fetched and its
        ' handlers are called directly.
        Dim port As ComPort = CType(form.GetType().GetProperty("ComPort", Hidden).GetValue(form), ComPort)
        Dim raise = CType(GetType(ComPort).GetField("LineErrorEvent", Hidden).GetValue(port), [Delegate])
        ' Flags 2 and 8 are the Win32 overrun and framing errors. Two events give an overrun count
        ' of 2, a framing count of 1, and no break.
        raise.DynamicInvoke(port, New LineErrorEventArgs(2 Or 8))
        raise.DynamicInvoke(port, New LineErrorEventArgs(2))
        Expect(Log.Contains("RxOverrun: 2") AndAlso Log.Contains("RxFrame: 1") AndAlso Not Log.Contains("Break"), Log)
    End Sub

    Sub CopyTest()
        ' A label has no PerformClick, so its protected OnClick is invoked through reflection.
        GetType(Control).GetMethod("OnClick", Hidden).Invoke(Find("lblStatusCopyText"), {EventArgs.Empty})
        Expect(Log <> "" AndAlso Clipboard.GetText() = Log, "clipboard " & Clipboard.GetText())
    End Sub

    Sub ExitTest()
        Answer("No")
        form.Close()
        ' Answering No must leave the window shown and not disposed.
        Expect(shown = "Are you sure to exit?" AndAlso form.Visible AndAlso Not form.IsDisposed, "No closed it")
        Answer("Yes")
        form.Close()
        Expect(form.IsDisposed, "Yes kept it")
    End Sub

    Function Pem(subject As String) As Byte()
        Dim body = Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(String.Concat(Enumerable.Repeat(subject & " ", 20))))
        ' The Base64 text is cut into lines of 64 characters; 296 characters give five lines, the
        ' last one 40 characters long.
        Dim lines = Enumerable.Range(0, (body.Length + 63) \ 64).Select(Function(i) body.Substring(i * 64, Math.Min(64, body.Length - i * 64)))
        Return Text.Encoding.ASCII.GetBytes("-----BEGIN CERTIFICATE-----" & vbLf & String.Join(vbLf, lines) & vbLf & "-----END CERTIFICATE-----" & vbLf)
    End Function

    Function Link(name As String, command As String) As Process
        ' socat makes a raw pseudo-terminal with echo off, links it under the given name, and runs
        ' the command with the terminal as its input and output.
        Dim p = Process.Start("socat", "pty,raw,echo=0,link=" & name & " SYSTEM:""" & command & """")
        WaitFor(Function() IO.File.Exists(name), 10)
        Return p
    End Function

    Function Find(name As String) As Control
        ' A name that does not exist throws, which fails the current check.
        Return form.Controls.Find(name, True)(0)
    End Function

    Function Combo() As ComboBox
        Return CType(Find("ComboBoxDeviceName"), ComboBox)
    End Function

    Function Log() As String
        Return Find("txtCom").Text
    End Function

    Function ReadFileBytes() As Byte()
        Return CType(form.GetType().GetField("ReadFileBytes", Hidden).GetValue(form), Byte())
    End Function

    Sub Click(name As String)
        CType(Find(name), Button).PerformClick()
    End Sub

    ''' <summary>Answers the next dialog over the window: types the file name, if any, and clicks the button.</summary>
    Sub Answer(button As String, Optional fileName As String = Nothing)
        shown = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' Any open form other than the main window is taken to be the dialog.
                Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot form)
                If dialog Is Nothing Then Return
                ' The timer is disposed on the first dialog it finds, so each call answers only
                ' one dialog.
                timer.Dispose()
                Dim controls = dialog.Controls.Cast(Of Control)
                If fileName IsNot Nothing Then controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                ' Message boxes keep their text in the private msgbox_text field; for other
                ' dialogs the window title is recorded.
                Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", Hidden)
                shown = If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog)))
                controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' DoEvents keeps the window's timers and the Answer timers running while the loop waits.
    ''' </summary>
    Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    Sub Expect(condition As Boolean, what As String)
        If Not condition Then Throw New Exception(what)
    End Sub

    ''' <summary>
    ''' A thrown exception marks only this check as failed, and the remaining checks still run.
    ''' </summary>
    Sub Run(name As String, test As Action)
        Try
            test()
            passed += 1
            Console.WriteLine("PASS " & name)
        Catch ex As Exception
            failed += 1
            Console.WriteLine("FAIL " & name & ": " & ex.ToString())
        End Try
    End Sub

End Module
