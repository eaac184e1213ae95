' Runs a serial-port terminal that reads a certificate file back from a connected device, or
' writes one to it and then reads it back to verify. A read sends the framed command C0010 at 9600
' 8N1; TimerRead1 waits for the C0010 echo, then TimerRead2 gathers the body into ReadFileBytes
' until "<EOF>" appears. A write sends C0011i plus the file length; TimerUpdate1 waits for the
' C0011 echo; TimerUpdate2 and TimerUpdate3 add fixed pauses around SendFile; TimerUpdate4 polls
' M0010 until a success status arrives, and then starts the read with VerifyCert set. Every
' received chunk lands in the shared buffer sb through the RxChar handler, and the timers search
' it for markers and clear it between stages. The timers also share one elapsed counter,
' timerupdateelapsed, so only one timer stage should run at a time.
Imports System.Text
Imports System.IO
Imports System.IO.File
Imports Winsoft.ComPort
Public Class FormTerminal

#Region "Com Port Usage"

    ''' <summary>
    ''' Each member's value is the bit rate itself, so a member can be assigned straight to
    ''' ComPort.BaudRate; this form only ever passes i9600.
    ''' </summary>
    Public Enum Baud As Integer
        i110 = 110
        i300 = 300
        i1200 = 1200
        i2400 = 2400
        i4800 = 4800
        i9600 = 9600
        i19200 = 19200
        i38400 = 38400
        i57600 = 57600
        i115200 = 115200
        i230400 = 230400
        i460800 = 460800
        i921600 = 921600
    End Enum

    ''' <summary>
    ''' StartReadCert sets Read, and the write button sets Write once the C0011 command has gone
    ''' out.
    ''' </summary>
    Public Enum ReadWriteMode As Integer
        Read = 0
        Write = 1
        None = 2
    End Enum

#End Region

#Region "Options Dialogs"


#End Region

#Region "Modules"

#End Region

#Region "Form Variables"

    Dim RxText As String
    ''' <summary>
    ''' Holds the most recent chunk taken from the port by the RxChar handler. It stays Nothing
    ''' until the first chunk arrives and is not reset between transfers, so the timers' Nothing
    ''' checks only skip work before anything has been received.
    ''' </summary>
    Dim RxByte() As Byte
    ''' <summary>
    ''' Raw bytes captured while StartSavingByteFile is set. StartReadCert resets it to an empty
    ''' array, and the save button and the verify comparison both use it.
    ''' </summary>
    Dim ReadFileBytes() As Byte
    Dim LastByte As Byte
    ''' <summary>
    ''' Path of the file picked for writing; btnSaveCert_Click declares its own local of the same
    ''' name, so saving does not change this field.
    ''' </summary>
    Dim CertPath As String
    ''' <summary>
    ''' Received text built up since the last Clear; the timer stages look for protocol markers in
    ''' it with Contains, because one reply can be split across several RxChar chunks.
    ''' </summary>
    Dim sb As New StringBuilder
    ''' <summary>
    ''' Text of the current RxChar chunk only, rebuilt on every event.
    ''' </summary>
    Dim newb As New StringBuilder
    Dim ReadFileBytesCount As Integer
    Dim ByteCount As Integer
    Dim readCount As Integer
    Dim writeCount As Integer
    Dim PreviousReadCount As Integer
    ''' <summary>
    ''' Set after each transmission and cleared by the next RxChar event, which uses it to decide
    ''' whether the chunk text gets an "RX: " prefix.
    ''' </summary>
    Dim PrevWasTx As Boolean = False
    ''' <summary>
    ''' Set by TimerRead2 on every tick and cleared on "&lt;EOF&gt;" or timeout; while it is true,
    ''' RxChar appends each chunk to ReadFileBytes.
    ''' </summary>
    Dim StartSavingByteFile As Boolean = False
    ''' <summary>
    ''' In TimerUpdate4, true once an M0010 poll has been sent and the next tick should look at the
    ''' reply instead of sending again.
    ''' </summary>
    Dim TxSent As Boolean = False
    ''' <summary>
    ''' Text of the certificate being written; its length goes into the C0011 command, and SendFile
    ''' sends its content.
    ''' </summary>
    Dim certstr As String = ""
    ''' <summary>
    ''' Milliseconds counted by whichever timer stage is running, built up one Interval per tick and
    ''' reset to zero at every stage change or timeout.
    ''' </summary>
    Dim timerupdateelapsed As Integer = 0
    Dim commandstr As String
    Dim FirstCall As Boolean = False
    ''' <summary>
    ''' When true, the end of a read compares the received text with CertFileSent instead of
    ''' offering to save it.
    ''' </summary>
    Dim VerifyCert As Boolean = False
    Dim memorystream As New IO.MemoryStream
    ''' <summary>
    ''' Text form of the exact bytes SendFile put on the wire, including the trailing Ctrl+Z; the
    ''' verify step compares against it.
    ''' </summary>
    Dim CertFileSent As New StringBuilder
    ''' <summary>
    ''' Text form of the whole ReadFileBytes buffer, rebuilt after each captured chunk.
    ''' </summary>
    Dim readstr As New StringBuilder
    Dim ReadWriteAction As ReadWriteMode = ReadWriteMode.None
#End Region

#Region "Read Button Actions"


    Private Sub ButtonRead_Click(sender As Object, e As EventArgs) Handles btnRead.Click

        ' Saving stays off until this read finishes.
        btnSaveCert.Enabled = False

        Try
            ' Setting Active opens the port; if the device is missing, the exception ends the
            ' click before any read state is reset.
            ComPort.Active = True
        Catch ex As Exception
            MsgBox("Com Port Not Found", MsgBoxStyle.OkOnly, Application.ProductName)
            Exit Sub
        End Try

        txtCom.Text = ""   ' clear older comms
        ' A plain read, so TimerRead2 will offer to save the result rather than compare it.
        VerifyCert = False

        StartReadCert()

    End Sub

    ''' <summary>
    ''' Resets counters and buffers for a fresh read, sets 9600 8N1 and sends C0010. It is also
    ''' called from TimerUpdate4 after a successful write, and there VerifyCert is still true, so
    ''' the read-back gets verified.
    ''' </summary>
    Private Sub StartReadCert()
        sb.Clear()
        readCount = 0
        PreviousReadCount = 0
        writeCount = 0
        ByteCount = 0
        ' An empty array rather than Nothing, so the ReDim Preserve in RxChar can grow it from
        ' length 0.
        ReadFileBytes = {}
        lblStatusRead.Text = "Read bytes: 0"
        lblStatusWrite.Text = "Write bytes: 0"
        ReadWriteAction = ReadWriteMode.Read
        ClearComErrors()
        SetBaudRate(Baud.i9600)
        ComPort.ClearLineErrors()

        ' TimerRead1 waits for the header echo; TimerRead2 stays off until TimerRead1 sees it.
        TimerRead1.Enabled = True
        TimerRead2.Enabled = False
        commandstr = "C0010"
        ' SendCommand wraps the text in byte 2 and byte 13, which the log line shows as <STX> and
        ' <CR>.
        SendCommand(commandstr)
        AddTextToTextBox("TX -> <STX>" + commandstr + "<CR>")
        PrevWasTx = True
    End Sub

    Private Sub ButtonWrite_Click(sender As Object, e As EventArgs) Handles BtnWrite.Click

        btnSaveCert.Enabled = False
        ' Set before the file is chosen, so the read-back that TimerUpdate4 starts after a
        ' successful update compares instead of offering a save.
        VerifyCert = True
        sb.Clear()
        readCount = 0
        PreviousReadCount = 0
        writeCount = 0
        ByteCount = 0
        lblStatusRead.Text = "Read bytes: 0"
        lblStatusWrite.Text = "Write bytes: 0"

        ' An empty string means the dialog was cancelled or failed, and the click ends without
        ' opening the port.
        CertPath = GetOpenFilePath()

        If CertPath <> "" Then
            ' Read as text; SendFile later turns it back into UTF-8 bytes.
            certstr = File.ReadAllText(CertPath) ' open the file
            AddTextToTextBox("IO: File " + Path.GetFileName(CertPath) + " " + certstr.Length.ToString() + " bytes")
            If certstr.Length > 4096 Then

            End If

        Else
            sb.Clear()
            Exit Sub
        End If

        ' An empty file sends nothing and leaves the port closed.
        If certstr <> "" Then

            Try
                ComPort.Active = True
            Catch ex As Exception
                MsgBox("Com Port Not Found", MsgBoxStyle.OkOnly, Application.ProductName)
                Exit Sub
            End Try

            txtCom.Text = ""
            ClearComErrors()
            SetBaudRate(Baud.i9600)
            ComPort.ClearLineErrors()

            ' TimerUpdate1 begins the 15-second wait for the device to echo C0011.
            TimerUpdate1.Enabled = True
            TimerUpdate2.Enabled = False
            TimerUpdate3.Enabled = False
            timerupdateelapsed = 0

            ' The length is zero-padded to at least four digits; for example, 987 characters gives
            ' "C0011i0987" and 1234 gives "C0011i1234". Length counts characters, which for ASCII
            ' text such as PEM equals the bytes SendFile sends before its Ctrl+Z.
            commandstr = "C0011i" + certstr.Length.ToString("0000")
            SendCommand(commandstr)
            ReadWriteAction = ReadWriteMode.Write
            AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
            PrevWasTx = True
            FirstCall = True

        End If


    End Sub

#End Region

#Region "Start ComPort"

    Private Sub ComboBoxDeviceName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxDeviceName.SelectedIndexChanged
        ' The \\.\ prefix is the Windows device namespace, which lets port names such as COM10 and
        ' higher open.
        ComPort.DeviceName = "\\.\" & ComboBoxDeviceName.Text
    End Sub

    ''' <summary>
    ''' Opening and closing the port both go through UpdateInfo, so the read, write and device
    ''' controls stay disabled for as long as a transfer keeps the port open.
    ''' </summary>
    Private Sub ComPort_Opened(ByVal sender As Object, ByVal e As EventArgs) Handles ComPort.Opened
        UpdateInfo()
        cbxConnectedState.Checked = True
        cbxConnectedState.Visible = False   'set to false so we can turn it on for debug when needed
    End Sub

    Private Sub ComPort_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles ComPort.Closed
        UpdateInfo()
        cbxConnectedState.Checked = False
        cbxConnectedState.Visible = False   'set to false so we can turn it on for debug when needed
    End Sub

    Private Sub UpdateInfo()
        Dim iConnected As Boolean = ComPort.Active

        ' Each control is enabled exactly when the port is closed.
        btnRead.Enabled = Not iConnected
        BtnWrite.Enabled = Not iConnected
        ComboBoxDeviceName.Enabled = Not iConnected

    End Sub

#End Region

#Region "Byte Count Displays"

    ''' <summary>
    ''' Called with 0 just to refresh the label.
    ''' </summary>
    Private Sub AddReadBytes(ByVal value As Integer)
        readCount = readCount + value
        lblStatusRead.Text = "Read bytes: " & readCount.ToString
    End Sub

    Private Sub AddWriteBytes(ByVal value As Integer)
        writeCount = writeCount + value
        lblStatusWrite.Text = "Write bytes: " & writeCount.ToString
    End Sub


#End Region

#Region "Write Received Data"


    ''' <summary>
    ''' Counts every byte written, framing included; for example, the command C0010 adds 7 (STX,
    ''' five characters, CR).
    ''' </summary>
    Private Sub ComPort_Written(ByVal sender As Object, ByVal e As Winsoft.ComPort.ReadWriteEventArgs) Handles ComPort.Written
        AddWriteBytes(e.Value.Length)
    End Sub

    ''' <summary>
    ''' Takes everything buffered at the moment (InputCount), so one chunk may hold part of a reply
    ''' or several replies; this is why the timers search the cumulative sb rather than single
    ''' chunks.
    ''' </summary>
    Private Sub ComPort_RxChar(ByVal sender As Object, ByVal e As EventArgs) Handles ComPort.RxChar

        RxByte = ComPort.ReadBytes(ComPort.InputCount)
        newb.Clear()
        newb.Append(ByteToAscii(RxByte))  'newb is only new stuff
        sb.Append(ByteToAscii(RxByte))    ' sb is cumulative of all RxByte conversion to Ascii

        Dim s As String
        If PrevWasTx = True Then
            s = "RX: " + newb.ToString()
        Else
            s = newb.ToString()
        End If

        PrevWasTx = False
        Dim blnMessageComplete As Boolean = newb.ToString().EndsWith(ControlChars.Cr) Or newb.ToString().EndsWith(ControlChars.CrLf) Or newb.ToString().EndsWith(Chr(10)) Or newb.ToString.EndsWith(Chr(6))


        ' The read label counts every received byte, whether or not it is captured into
        ' ReadFileBytes.
        AddReadBytes(RxByte.Length)

        ' The array grows by the chunk length and the chunk is copied to its end. For example,
        ' with 10 bytes held and 4 arriving, the upper bound becomes 13 (length 14) and the copy
        ' starts at index 10.
        If StartSavingByteFile = True Then
            'We are getting file bytes to save (up to 4096 total)

            ReDim Preserve ReadFileBytes(ReadFileBytes.Length + RxByte.Length - 1)
            Array.Copy(RxByte, 0, ReadFileBytes, ReadFileBytes.Length - RxByte.Length, RxByte.Length)
            ' Rebuilt from the whole buffer each time, so readstr always matches ReadFileBytes.
            readstr.Clear()
            readstr.Append(ByteToAscii(ReadFileBytes))
        End If

    End Sub

#End Region
    'TimerRead1 and 2 are used to read all bytes from the device.
    '  Timer 1 is to send the command to start, then it looks for C0010 header.  Once C0010 header exist, Timer1 disables and Timer2 enables.
    '  Timer2 reads up to the <EOF> string found in the header
    '   the command is send by code
    Private Sub TimerRead1_Tick(sender As Object, e As EventArgs) Handles TimerRead1.Tick

        ' The counter grows by this timer's Interval each tick, so it tracks time in this stage;
        ' with a 100 ms interval, the 12000 limit trips on the 121st tick.
        timerupdateelapsed = timerupdateelapsed + TimerRead1.Interval
        AddTextToTextBox(".", False)
        ' The timeout closes the port, and the Closed handler then enables the buttons again.
        If timerupdateelapsed > 12000 Then
            ComPort.Active = False
            AddTextToTextBox("Read Certificate Timeout1 Error")
            TimerRead1.Enabled = False
            TimerRead2.Enabled = False
            sb.Clear()
            timerupdateelapsed = 0
            Exit Sub
        End If

        If IsNothing(RxByte) = False Then
            ' Once the header appears, the flow hands over to TimerRead2 with a fresh elapsed
            ' count.
            If sb.ToString().Contains("C0010") Then
                TimerRead1.Enabled = False
                TimerRead2.Enabled = True
                timerupdateelapsed = 0
                AddTextToTextBox("RX -> " + sb.ToString)
                ' Cleared so that the "<EOF>" search and the size report in TimerRead2 cover only
                ' text received after the header.
                sb.Clear()
            End If
        End If
    End Sub

    Private Sub TimerRead2_Tick(sender As Object, e As EventArgs) Handles TimerRead2.Tick
        timerupdateelapsed = timerupdateelapsed + TimerRead2.Interval
        AddTextToTextBox(".", False)
        StartSavingByteFile = True   ' only save the bytes when TimerRead2 is running
        ' The body stage allows 25 seconds from the header, roughly double the header stage.
        If timerupdateelapsed > 25000 Then
            ComPort.Active = False
            AddTextToTextBox("Read Certificate Timeout2 Error")
            StartSavingByteFile = False
            TimerRead1.Enabled = False
            TimerRead2.Enabled = False
            sb.Clear()
            timerupdateelapsed = 0
            Exit Sub
        End If

        If IsNothing(RxByte) = False Then ' RxByte is the latest byte group seen
            ' "<EOF>" is the text marker that ends the body; the capture stops here.
            If sb.ToString.Contains("<EOF>") = True Then 'special character to stop the read timer

                ' assume we have the whole file now (maybe)
                StartSavingByteFile = False
                TimerRead1.Enabled = False
                TimerRead2.Enabled = False

                timerupdateelapsed = 0

                AddTextToTextBox(sb.ToString)

                If sb.ToString().Contains("<EOF>") Then
                    ' Subtracts the 5 characters of "<EOF>"; for example, a buffer of 1205
                    ' characters reports 1200.
                    AddTextToTextBox("Certificate Read = " + (sb.ToString().Length - 5).ToString + " bytes")
                Else
                    AddTextToTextBox("Certificate Read = " + sb.ToString().Length.ToString + " bytes")
                End If

                ' VerifyCert decides whether this read was a user read, which offers a save, or
                ' the read-back after a write, which compares.
                If VerifyCert = False Then
                    ' we just do a read normally
                    AddTextToTextBox("Read Certificate Success")

                    If IsNothing(ReadFileBytes) Then
                        btnSaveCert.Enabled = False
                    Else
                        btnSaveCert.Enabled = True
                    End If

                Else
                    ' compare cert was called

                    AddTextToTextBox("Read Certificate Complete ... comparing files ...")

                    ' Cleared here so that a later manual read is not treated as verification.
                    VerifyCert = False  ' reset flag

                    If IsNothing(ReadFileBytes) = False Then
                        ' compare to the byte string just read

                        If String.Equals(readstr.ToString, CertFileSent.ToString) Then
                            AddTextToTextBox("Compare Certificate Complete")
                            AddTextToTextBox("UPDATE CERTIFICATE SUCCESS")
                        Else
                            '' update failed?
                            AddTextToTextBox("Verify Certificate MISMATCH FAILURE")
                        End If
                    End If
                    'done with readstr
                    readstr.Clear()
                End If
                readstr.Clear()

                TimerRead1.Enabled = False
                TimerRead2.Enabled = False
                'reset the send buffers for file here
                CertFileSent.Clear()
                sb.Clear()
                ' Closing the port fires the Closed event, which enables the buttons again.
                ComPort.Active = False

            End If
        End If
    End Sub


#Region "Timer Procedures"


    Private Sub SetModemStatus()
        If ComPort.Active Then
            Dim bVal As Modem = ComPort.ModemStatus
        End If
    End Sub

#End Region

#Region "Send Commands"

    ''' <summary>
    ''' The framing settings are applied only when the rate actually changes; because Load already
    ''' sets 9600, later calls with 9600 change nothing.
    ''' </summary>
    Private Sub SetBaudRate(BaudRate As Baud)
        If ComPort.BaudRate <> BaudRate Then
            ComPort.BaudRate = BaudRate
            ComPort.Parity = Winsoft.ComPort.Parity.None
            ComPort.DataBits = Winsoft.ComPort.DataBits.db8
            ComPort.StopBits = Winsoft.ComPort.StopBits.One
        End If
    End Sub

    ''' <summary>
    ''' Builds the frame byte 2, then the UTF-8 text, then byte 13; "C0010" becomes 7 bytes. Port
    ''' errors and stream errors each show a message, and the stream is closed either way.
    ''' </summary>
    Sub SendCommand(ByVal Data As String)
        Dim s As New IO.MemoryStream
        Dim sendbytes() As Byte

        Dim u8 As New UTF8Encoding()
        Dim buffer() As Byte

        buffer = u8.GetBytes(Data)

        Try
            s.WriteByte(2)
            s.Write(buffer, 0, buffer.Length)
            s.WriteByte(13)
            sendbytes = s.ToArray()
            Try
                ComPort.WriteBytes(sendbytes)   ' send the command byte array
            Catch ex As ComException
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            s.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sends the file body with no STX/CR framing, only the content followed by one Ctrl+Z byte
    ''' (26). CertFileSent is recorded before the write and cleared if the write throws, so a failed
    ''' send cannot pass verification.
    ''' </summary>
    Public Sub SendFile(ByVal Data As String)
        Dim s As New System.IO.MemoryStream
        Dim sendbytes() As Byte

        Dim u8 As New System.Text.UTF8Encoding()
        Dim filebytes() As Byte
        Dim comparebytes() As Byte
        filebytes = u8.GetBytes(Data)
        ' A separate array is built for the comparison copy, so extending it does not touch the
        ' bytes being sent.
        comparebytes = u8.GetBytes(Data)
        ' ReDim takes an upper bound, so comparebytes becomes one byte longer than filebytes. The
        ' extra last byte holds the same Ctrl+Z that is sent, so CertFileSent matches the exact
        ' bytes on the wire.
        ReDim Preserve comparebytes(filebytes.Length)
        comparebytes(comparebytes.Length - 1) = 26    'ctrl+z eof
        ' Cleared first, so the record holds only this send.
        CertFileSent.Clear()
        CertFileSent.Append(ByteToAscii(comparebytes))

        Try
            s.Write(filebytes, 0, filebytes.Length)
            s.WriteByte(26)
            sendbytes = s.ToArray()
            Try
                ComPort.WriteBytes(sendbytes)   ' send the command byte array
            Catch ex As ComException
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                CertFileSent.Clear()
            End Try

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            CertFileSent.Clear()
        Finally
            s.Close()
        End Try
    End Sub

#End Region
    'this handles when a new port is detected, updates selection of com ports and also sets the correct device name
    Private Sub ComPort_DeviceArrival(ByVal sender As Object, ByVal e As Winsoft.ComPort.DeviceArrivalEventArgs) Handles ComPort.DeviceArrival
        ' Rebuilds the port list, keeps the earlier choice if it still exists, and otherwise
        ' selects the first port.
        Dim PreviouslySelected As String = ComboBoxDeviceName.Text

        ComboBoxDeviceName.Items.Clear()
        ComboBoxDeviceName.Items.AddRange(ComPort.EnumComDevicesFromRegistry())

        If ComboBoxDeviceName.Items.Contains(PreviouslySelected) Then
            ComboBoxDeviceName.SelectedIndex = ComboBoxDeviceName.Items.IndexOf(PreviouslySelected)
        Else
            If ComboBoxDeviceName.Items.Count > 0 Then ComboBoxDeviceName.SelectedIndex = 0
        End If
        ComPort.DeviceName = "\\.\" & ComboBoxDeviceName.Text

        ' The buttons are turned on only when a port is selected and no read is waiting for its
        ' header.
        If ComboBoxDeviceName.SelectedIndex >= 0 And Not TimerRead1.Enabled Then
            btnRead.Enabled = True
            BtnWrite.Enabled = True
        Else
            btnRead.Enabled = False
            BtnWrite.Enabled = False
        End If

        AddReadBytes(0)
        AddWriteBytes(0)
        SetModemStatus()
        ' The end-of-file character is set to 26, the same Ctrl+Z byte SendFile appends.
        ComPort.Characters.Eof = Convert.ToByte(26)
    End Sub

    Private Sub ComPort_DeviceRemoved(ByVal sender As Object, ByVal e As DeviceRemovedEventArgs) Handles ComPort.DeviceRemoved
        ' The port is closed on any removal, before it is known which device left.
        ComPort.Active = False
        Dim PreviouslySelected As String = ComboBoxDeviceName.Text
        ComboBoxDeviceName.Items.Clear()
        ComboBoxDeviceName.Items.AddRange(ComPort.EnumComDevicesFromRegistry())
        If ComboBoxDeviceName.Items.Contains(PreviouslySelected) Then
            ComboBoxDeviceName.SelectedIndex = ComboBoxDeviceName.Items.IndexOf(PreviouslySelected)
        Else
            ' If the selected port vanished while a read was waiting for its header, the user is
            ' warned rather than moved to another port.
            If TimerRead1.Enabled Then
                ComPort.Active = False
                MsgBox("Error:  Com Port in-use by this application was removed!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            Else
                If ComboBoxDeviceName.Items.Count > 0 Then ComboBoxDeviceName.SelectedIndex = 0
            End If

        End If
        If ComboBoxDeviceName.SelectedIndex >= 0 And Not TimerRead1.Enabled Then
            btnRead.Enabled = True
            BtnWrite.Enabled = True
        Else
            btnRead.Enabled = False
            BtnWrite.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Any valid selection enables both buttons and points the port at that device.
    ''' </summary>
    Private Sub ComboBoxDeviceName_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxDeviceName.SelectedValueChanged
        If ComboBoxDeviceName.SelectedIndex >= 0 Then
            btnRead.Enabled = True
            BtnWrite.Enabled = True
            ComPort.DeviceName = "\\.\" & ComboBoxDeviceName.Text
        Else
            btnRead.Enabled = False
            BtnWrite.Enabled = False
        End If
    End Sub

#Region "Com Error Handlers"

    ''' <summary>
    ''' Line-error counts built up since the last ClearComErrors; ComPort_LineError updates them and
    ''' UpdateErrorDisplay prints them.
    ''' </summary>
    Dim ComErr_Break As UInt64
    Dim ComErr_LptDeviceNotSelected As UInt64
    Dim ComErr_RxFrame As UInt64
    Dim ComErr_LptIOError As UInt64
    Dim ComErr_UnsupportedMode As UInt64
    Dim ComErr_LptOutOfPaper As UInt64
    Dim ComErr_RxOverrun As UInt64
    Dim ComErr_LptTimeOut As UInt64
    Dim ComErr_RxOverflow As UInt64
    Dim ComErr_RxParity As UInt64
    Dim ComErr_TxFull As UInt64
    Dim RxReceiveErr As UInt64

    ''' <summary>
    ''' Called at the start of each transfer, so the counts cover only the current exchange.
    ''' </summary>
    Private Sub ClearComErrors()
        ComErr_Break = 0
        ComErr_LptDeviceNotSelected = 0
        ComErr_RxFrame = 0
        ComErr_LptIOError = 0
        ComErr_UnsupportedMode = 0
        ComErr_LptOutOfPaper = 0
        ComErr_RxOverrun = 0
        ComErr_LptTimeOut = 0
        ComErr_RxOverflow = 0
        ComErr_RxParity = 0
        ComErr_TxFull = 0
        RxReceiveErr = 0
        ComPort.ClearLineErrors()
    End Sub

    Private Sub UpdateErrorDisplay()
        ' names and counts are parallel arrays in the same order, so a new counter has to be added
        ' to both at the same index.
        Dim names() As String = {"Break", "LptDeviceNotSelected", "RxFrame", "LptIOError", "UnsupportedMode", "LptOutOfPaper", "RxOverrun", "LptTimeOut", "RxOverflow", "RxParity", "TxFull"}
        Dim counts() As UInt64 = {ComErr_Break, ComErr_LptDeviceNotSelected, ComErr_RxFrame, ComErr_LptIOError, ComErr_UnsupportedMode, ComErr_LptOutOfPaper, ComErr_RxOverrun, ComErr_LptTimeOut, ComErr_RxOverflow, ComErr_RxParity, ComErr_TxFull}
        For i As Integer = 0 To names.Length - 1
            ' Only nonzero counters are printed, and every line error prints all of them again as
            ' running totals.
            If counts(i) > 0 Then AddTextToTextBox("Line error " + names(i) + ": " + counts(i).ToString)
        Next
    End Sub

    ''' <summary>
    ''' Each flag bit raises its own counter, and one event can set several bits; for example,
    ''' LineErrors = 10 (8 + 2) raises both RxFrame and RxOverrun.
    ''' </summary>
    Private Sub ComPort_LineError(ByVal sender As Object, ByVal e As Winsoft.ComPort.LineErrorEventArgs) Handles ComPort.LineError
        'e is LineErrorEventArgs contains member LineErrors corresponding to line error flags
        If (e.LineErrors And 16) <> 0 Then ComErr_Break += 1
        If (e.LineErrors And 256) <> 0 Then ComErr_LptDeviceNotSelected += 1
        If (e.LineErrors And 8) <> 0 Then ComErr_RxFrame += 1
        If (e.LineErrors And 128) <> 0 Then ComErr_LptIOError += 1
        If (e.LineErrors And 1024) <> 0 Then ComErr_UnsupportedMode += 1
        If (e.LineErrors And 512) <> 0 Then ComErr_LptOutOfPaper += 1
        If (e.LineErrors And 2) <> 0 Then ComErr_RxOverrun += 1
        If (e.LineErrors And 64) <> 0 Then ComErr_LptTimeOut += 1
        If (e.LineErrors And 1) <> 0 Then ComErr_RxOverflow += 1
        If (e.LineErrors And 4) <> 0 Then ComErr_RxParity += 1
        If (e.LineErrors And 32) <> 0 Then ComErr_TxFull += 1
        UpdateErrorDisplay()
    End Sub

#End Region

#Region "Open or Save Files and Folder Get Paths"

    ''' <summary>
    ''' Returns the chosen path, or an empty string on cancel or on an exception, and remembers the
    ''' chosen folder in My.Settings.ReportsPath for the next dialog.
    ''' </summary>
    Private Function GetOpenFilePath() As String
        Dim path As String = ""
        Dim OpenFileDialog1 As New OpenFileDialog

        Dim defaultpath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\Northwind Labs\Certificate Files\"

        Try
            ' set the initial directory to the default directory
            If System.IO.Directory.Exists(My.Settings.ReportsPath) Then
                OpenFileDialog1.InitialDirectory = My.Settings.ReportsPath
            Else
                If System.IO.Directory.Exists(defaultpath) Then
                    OpenFileDialog1.InitialDirectory = defaultpath
                End If
            End If
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Filter = "PEM file (*.pem)|*.pem|All files (*.*)|*.*"

            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim PossiblePath As String = OpenFileDialog1.FileName
                ' LastIndexOf is zero-based, so adding 1 keeps the trailing separator. Example:
                ' "C:\certs\a.pem" gives 9 and stores "C:\certs\".
                Dim length As Integer = PossiblePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
                ' Mid$ is 1-based, so starting at 1 with that length keeps the folder path and its
                ' trailing separator.
                My.Settings.ReportsPath = Mid$(PossiblePath, 1, length)
                path = PossiblePath
            End If
        Catch ex As Exception
            MsgBox("Illegal File Path:  " & ex.Message, MsgBoxStyle.Critical, Application.ProductName)
        End Try

        Return path
    End Function


    ''' <summary>
    ''' Works the same way as GetOpenFilePath but with a save dialog; both share the remembered
    ''' folder setting.
    ''' </summary>
    Private Function GetSaveFilePath() As String
        Dim path As String = ""
        Dim SaveFileDialog1 As New SaveFileDialog

        Dim defaultpath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\Northwind Labs\Certificate Files\"

        Try

            If System.IO.Directory.Exists(My.Settings.ReportsPath) Then
                SaveFileDialog1.InitialDirectory = My.Settings.ReportsPath
            Else
                If System.IO.Directory.Exists(defaultpath) Then
                    SaveFileDialog1.InitialDirectory = defaultpath
                End If
            End If
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.Filter = "PEM file (*.pem)|*.pem|All files (*.*)|*.*"

            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim PossiblePath As String = SaveFileDialog1.FileName
                Dim length As Integer = PossiblePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
                My.Settings.ReportsPath = Mid$(PossiblePath, 1, length)
                path = PossiblePath
            End If
        Catch ex As Exception
            MsgBox("Illegal File Path:  " & ex.Message, MsgBoxStyle.Critical, Application.ProductName)
        End Try

        Return path
    End Function


#End Region

#Region "Form Load or Exit"

    Private Sub FormTerminal_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' If there are no ports, the buttons stay disabled until a DeviceArrival event fills the
        ' list.
        ComboBoxDeviceName.Items.AddRange(ComPort.EnumComDevicesFromRegistry())

        If ComboBoxDeviceName.Items.Count > 0 Then
            ComboBoxDeviceName.SelectedIndex = 0
        Else
            btnRead.Enabled = False
            BtnWrite.Enabled = False
        End If
        ' With an empty list, the text is empty and the device name is just the prefix.
        ComPort.DeviceName = "\\.\" & ComboBoxDeviceName.Text
        UpdateInfo()
        AddReadBytes(0)
        AddWriteBytes(0)
        SetModemStatus()
        ComPort.Characters.Eof = Convert.ToByte(26)
        ' Sets 9600 8N1 here, so that the SetBaudRate calls before each transfer find the rate
        ' already correct.
        SetBaudRate(Baud.i9600)
        btnSaveCert.Enabled = False
        txtCom.AutoSize = True
    End Sub

    Private Sub FormTerminal_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Only a Yes answer closes the port and the form; any error while closing the port is
        ' ignored so that exit can go ahead.
        If MessageBox.Show("Are you sure to exit?", "Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                ComPort.Active = False  ' close port on exit
            Catch ex As Exception
            End Try
        Else
            e.Cancel = True ' bypass closing form
        End If

    End Sub

    Private Sub LoadAllKnownCerts()

    End Sub

#End Region


    ''' <summary>
    ''' The first write stage waits up to 15 seconds for "C0011" in the received text.
    ''' </summary>
    Private Sub TimerUpdate1_Tick(sender As Object, e As EventArgs) Handles TimerUpdate1.Tick
        timerupdateelapsed = timerupdateelapsed + TimerUpdate1.Interval
        AddTextToTextBox(".", False)
        If timerupdateelapsed > 15000 Then ' 15 seconds timer
            AddTextToTextBox("Timeout No Response")
            TimerUpdate1.Enabled = False
            timerupdateelapsed = 0
            ComPort.Active = False
            Exit Sub
        End If

        If IsNothing(RxByte) = False Then
            ' Once the echo arrives, TimerUpdate2 takes over with a fresh elapsed count.
            If sb.ToString().Contains("C0011") Then
                ' end timer1 and go to next event
                TimerUpdate1.Enabled = False
                TimerUpdate2.Enabled = True
                timerupdateelapsed = 0
                AddTextToTextBox("RX-> " + sb.ToString())
                sb.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Waits about 2000 ms, with elapsed time counted in steps of TimerUpdate1's Interval, and then
    ''' sends the file body and starts TimerUpdate3.
    ''' </summary>
    Private Sub TimerUpdate2_Tick(sender As Object, e As EventArgs) Handles TimerUpdate2.Tick
        timerupdateelapsed = timerupdateelapsed + TimerUpdate1.Interval
        If timerupdateelapsed < 2000 Then
            AddTextToTextBox(".", False)
        Else
            ' stop all timers
            TimerUpdate1.Enabled = False
            TimerUpdate2.Enabled = False
            TimerUpdate3.Enabled = False
            TimerUpdate4.Enabled = False
            TimerUpdate5.Enabled = False
            timerupdateelapsed = 0
            ' Sends the certificate text from the write button, followed by Ctrl+Z.
            SendFile(certstr)   ' sends the cert file string
            ' Cleared so that TimerUpdate4 finds only replies to its own polls.
            sb.Clear()
            TimerUpdate3.Enabled = True
            timerupdateelapsed = 0
        End If
    End Sub

    ''' <summary>
    ''' A fixed 5-second pause after the file, with no look at received data, before polling begins
    ''' in TimerUpdate4.
    ''' </summary>
    Private Sub TimerUpdate3_Tick(sender As Object, e As EventArgs) Handles TimerUpdate3.Tick
        timerupdateelapsed = timerupdateelapsed + TimerUpdate1.Interval
        AddTextToTextBox(".", False)
        If timerupdateelapsed > 5000 Then ' 5 seconds timer
            TimerUpdate1.Enabled = False
            TimerUpdate2.Enabled = False
            TimerUpdate3.Enabled = False
            TimerUpdate4.Enabled = True
            TimerUpdate5.Enabled = False
            timerupdateelapsed = 0
        End If
    End Sub

    ''' <summary>
    ''' For the first 1000 ms it only shows dots. After that it sends M0010 once and looks at sb on
    ''' each later tick. Every reply except "M0010i0" is logged and M0010 is sent again, so polling
    ''' goes on until success or until 30000 ms in this stage, the first second included.
    ''' </summary>
    Private Sub TimerUpdate4_Tick(sender As Object, e As EventArgs) Handles TimerUpdate4.Tick
        timerupdateelapsed = timerupdateelapsed + TimerUpdate1.Interval
        If timerupdateelapsed < 1000 Then
            TxSent = False
            AddTextToTextBox(".", False)
        Else
            ' send another M command
            If timerupdateelapsed > 30000 Then  ' lets timeout after 30 seconds
                TimerUpdate1.Enabled = False
                TimerUpdate2.Enabled = False
                TimerUpdate3.Enabled = False
                TimerUpdate4.Enabled = False
                TimerUpdate5.Enabled = False
                timerupdateelapsed = 0
                AddTextToTextBox(sb.ToString())
                sb.Clear()
                TxSent = False
                ' timed out
                ComPort.Active = False
                AddTextToTextBox("Update Failed")
                Exit Sub
            End If

            ' TxSent is false only on the first tick past 1000 ms, so this branch sends the first
            ' poll.
            If TxSent = False Then
                ' send the M command
                commandstr = "M0010"
                SendCommand(commandstr)
                AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                TxSent = True
            Else
                ' look at result ... or wait for it
                If IsNothing(RxByte) = False Then
                    ' "M0010i0" is 7 characters, the length of a full status reply, so anything
                    ' shorter is treated as no answer yet.
                    If sb.Length >= 7 Then
                        If sb.ToString().Contains("M0010i0") Then
                            ' this is a successful cert download
                            TimerUpdate1.Enabled = False
                            TimerUpdate2.Enabled = False
                            TimerUpdate3.Enabled = False
                            TimerUpdate4.Enabled = False
                            TimerUpdate5.Enabled = False
                            timerupdateelapsed = 0
                            AddTextToTextBox("RX-> " + sb.ToString())

                            sb.Clear()
                            TxSent = False
                            AddTextToTextBox("Cert Download Complete")
                            ' Starts the read-back with VerifyCert still set from the write click;
                            ' the port stays open for it.
                            StartReadCert()

                        ElseIf sb.ToString().Contains("M0010i1") Then
                            'cert chain error
                            AddTextToTextBox("RX-> " + sb.ToString())

                            sb.Clear()
                            ' send the M command
                            commandstr = "M0010"
                            SendCommand(commandstr)
                            TxSent = True
                            AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                        ElseIf sb.ToString().Contains("M0010i2") Then
                            'SW fault(verify)
                            AddTextToTextBox("RX-> " + sb.ToString())

                            sb.Clear()
                            TxSent = True
                            ' send the M command
                            sb.Clear()
                            commandstr = "M0010"
                            SendCommand(commandstr)
                            TxSent = True
                            AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                        ElseIf sb.ToString().Contains("M0010i3") Then
                            'SW fault(expiration, freq)
                            AddTextToTextBox("RX-> " + sb.ToString())

                            sb.Clear()
                            TxSent = True
                            ' send the M command
                            sb.Clear()
                            commandstr = "M0010"
                            SendCommand(commandstr)
                            TxSent = True
                            AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                        ElseIf sb.ToString().Contains("M0010i8") Then
                            'SW fault(temp comp)
                            AddTextToTextBox("RX-> " + sb.ToString(), False)
                            sb.Clear()
                            AddTextToTextBox("  Error")
                            TxSent = True
                            ' send the M command
                            sb.Clear()
                            commandstr = "M0010"
                            SendCommand(commandstr)
                            TxSent = True
                            AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                        Else
                            'unknown response
                            AddTextToTextBox("RX-> " + sb.ToString(), False)

                            AddTextToTextBox("  Unknown")
                            sb.Clear()
                            ' send the M command
                            commandstr = "M0010"
                            SendCommand(commandstr)
                            TxSent = True
                            AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                        End If
                    Else
                        'probably no response
                        AddTextToTextBox("  No Answer")
                        ' With a short reply or an empty buffer, the poll is sent again on every
                        ' tick until a 7-character reply builds up.
                        AddTextToTextBox(sb.ToString())

                        sb.Clear()
                        ' send the M command
                        commandstr = "M0010"
                        SendCommand(commandstr)
                        TxSent = True
                        AddTextToTextBox("TX-> <STX>" + commandstr + "<CR>")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A "." joins the run of dots at the end of the log; if the log ends with a line break, that
    ''' break is trimmed and the run starts after a space. Any other text after dots first ends the
    ''' dot line. Example: "TX" then ".", "." then "RX" gives "TX ..", a new line, then "RX".
    ''' </summary>
    Public Sub AddTextToTextBox(ByVal NewString As String, Optional ByVal AddVbNewLineAfterNewString As Boolean = True)
        If NewString = "." Then

            If txtCom.Text.EndsWith(".") Then
                txtCom.AppendText(".")     ' add a dot to the previous dot
            Else
                If (txtCom.Text.EndsWith(ControlChars.CrLf)) Then
                    ' Trim also removes any leading whitespace of the whole log, not only the
                    ' trailing CrLf.
                    txtCom.Text = txtCom.Text.Trim ' remove extra CrLf
                    txtCom.AppendText(" .")  ' start a new dot
                Else
                    txtCom.AppendText(" .")  ' start a new dot
                End If
            End If
        Else
            ' check if the last char was a dot
            If txtCom.Text.EndsWith(".") Then
                ' if so, add a CrLf before this text goes in
                txtCom.AppendText(ControlChars.NewLine)
            End If
            ' if a new line flag is set, add a new line after the text
            If AddVbNewLineAfterNewString Then
                txtCom.AppendText(NewString + ControlChars.CrLf)
            Else
                txtCom.AppendText(NewString)   ' don't end with newline
            End If
        End If
    End Sub

    Private Sub btnSaveCert_Click(sender As Object, e As EventArgs) Handles btnSaveCert.Click
        ' save the cert bytes array to a disk file
        Dim StringData As String
        If IsNothing(ReadFileBytes) = False Then
            ' Fewer than 5 bytes is treated as no certificate, and nothing is saved.
            If ReadFileBytes.Length < 5 Then
                ' dont save it .. some sort of error no cert
            Else
                ' The captured bytes are decoded as ASCII before writing.
                StringData = System.Text.Encoding.ASCII.GetString(ReadFileBytes)
                StringData = StringData.Remove(StringData.Length - 1, 1) 'strip off <cr> from the cert for covert to PEM file

                ' get filename
                Dim CertPath As String = GetSaveFilePath()
                ' Cancelling the save dialog gives an empty path and nothing is written.
                If CertPath <> "" Then
                    WriteAllText(CertPath, StringData)
                End If
            End If
        End If
    End Sub

    Private Sub lblStatusCopyText_Click(sender As Object, e As EventArgs) Handles lblStatusCopyText.Click
        ' Skipped when the log is empty, because Clipboard.SetText rejects an empty string.
        If txtCom.Text <> "" Then Clipboard.SetText(txtCom.Text)
    End Sub
End Class
