' Stand-in for Winsoft.ComPort, the commercial serial-port component, which no registry serves.
' It holds only the members that FormTerminal calls. Mono's SerialPort cannot open a
' pseudo-terminal, so the device file is opened through libc and polled from a Windows Forms
' timer, which raises every event on the window's thread.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Winsoft.ComPort

    Public Enum Parity
        None
    End Enum

    Public Enum DataBits
        db8 = 8
    End Enum

    Public Enum StopBits
        One
    End Enum

    ''' <summary>Modem lines, valued as the Linux TIOCM bits.</summary>
    <Flags()> Public Enum Modem
        Cts = &H20
        Carrier = &H40
        Ring = &H80
        Dsr = &H100
    End Enum

    Public Class ReadWriteEventArgs
        Inherits EventArgs
        Public ReadOnly Value As Byte()
        Public Sub New(bytes As Byte())
            Value = bytes
        End Sub
    End Class

    Public Class DeviceArrivalEventArgs
        Inherits EventArgs
    End Class

    Public Class DeviceRemovedEventArgs
        Inherits EventArgs
    End Class

    Public Class LineErrorEventArgs
        Inherits EventArgs
        ''' <summary>The Win32 CE_ line error flags.</summary>
        Public ReadOnly LineErrors As Integer
        Public Sub New(errors As Integer)
            LineErrors = errors
        End Sub
    End Class

    Public Class ComException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ComBufferSizes
        Public Property Input As Integer
    End Class

    Public Class ComCharacters
        Public Property Eof As Byte
    End Class

    Public Class ComPort
        Inherits Component
        Implements ISupportInitialize

        Private Const OpenFlags As Integer = 2 Or 256 Or 2048 ' O_RDWR | O_NOCTTY | O_NONBLOCK
        Private Const EAGAIN As Integer = 11
        Private Const TIOCMGET As Integer = &H5415

        <DllImport("libc", EntryPoint:="open", SetLastError:=True)>
        Private Shared Function SysOpen(path As String, flags As Integer) As Integer
        End Function
        <DllImport("libc", EntryPoint:="read", SetLastError:=True)>
        Private Shared Function SysRead(fd As Integer, buffer As Byte(), count As IntPtr) As IntPtr
        End Function
        <DllImport("libc", EntryPoint:="write", SetLastError:=True)>
        Private Shared Function SysWrite(fd As Integer, buffer As Byte(), count As IntPtr) As IntPtr
        End Function
        <DllImport("libc", EntryPoint:="close")>
        Private Shared Function SysClose(fd As Integer) As Integer
        End Function
        <DllImport("libc", EntryPoint:="ioctl")>
        Private Shared Function SysIoctl(fd As Integer, request As IntPtr, ByRef value As Integer) As Integer
        End Function

        Private fd As Integer = -1
        Private ReadOnly received As New List(Of Byte)
        Private WithEvents PollTimer As New System.Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
        ' The port list changes seldom, so it is scanned once a second, not on every read poll.
        Private WithEvents PortTimer As New System.Windows.Forms.Timer With {.Interval = 1000, .Enabled = True}
        Private knownPorts As String() = EnumComDevicesFromRegistry()

        Public Event Opened As EventHandler
        Public Event Closed As EventHandler
        Public Event RxChar As EventHandler
        Public Event Written As EventHandler(Of ReadWriteEventArgs)
        Public Event DeviceArrival As EventHandler(Of DeviceArrivalEventArgs)
        Public Event DeviceRemoved As EventHandler(Of DeviceRemovedEventArgs)
        ''' <summary>A pseudo-terminal reports no line errors, so nothing here raises it.</summary>
        Public Event LineError As EventHandler(Of LineErrorEventArgs)

        ' The line settings are kept as set; a pseudo-terminal has none to apply them to.
        Public Property BaudRate As Integer
        Public Property DataBits As DataBits
        Public Property Parity As Parity
        Public Property StopBits As StopBits
        Public ReadOnly Property BufferSizes As New ComBufferSizes
        Public ReadOnly Property Characters As New ComCharacters
        ''' <summary>A Win32 device path such as "\\.\/dev/ttyUSB0"; the "\\.\" prefix is dropped on open.</summary>
        Public Property DeviceName As String = ""

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Active As Boolean
            Get
                Return fd >= 0
            End Get
            Set(value As Boolean)
                If value = Active Then Return
                If value Then
                    Dim path As String = If(DeviceName.StartsWith("\\.\"), DeviceName.Substring(4), DeviceName)
                    Dim opened As Integer = SysOpen(path, OpenFlags)
                    If opened < 0 Then Throw New ComException("Cannot open " & path & ": errno " & Marshal.GetLastWin32Error())
                    fd = opened
                    RaiseEvent Opened(Me, EventArgs.Empty)
                Else
                    SysClose(fd)
                    fd = -1
                    received.Clear()
                    RaiseEvent Closed(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public ReadOnly Property InputCount As Integer
            Get
                Return received.Count
            End Get
        End Property

        Public ReadOnly Property ModemStatus As Modem
            Get
                Dim lines As Integer
                If SysIoctl(fd, New IntPtr(TIOCMGET), lines) < 0 Then Return 0
                Return CType(lines And (Modem.Cts Or Modem.Carrier Or Modem.Ring Or Modem.Dsr), Modem)
            End Get
        End Property

        Public Function EnumComDevicesFromRegistry() As String()
            Return System.IO.Ports.SerialPort.GetPortNames()
        End Function

        Public Function ReadBytes(count As Integer) As Byte()
            Dim bytes As Byte() = received.Take(count).ToArray()
            received.RemoveRange(0, bytes.Length)
            Return bytes
        End Function

        Public Sub WriteBytes(bytes As Byte())
            If fd < 0 Then Throw New ComException("Port " & DeviceName & " is not open")
            Dim done As Integer = 0
            Do While done < bytes.Length
                Dim rest As Byte() = bytes.Skip(done).ToArray()
                Dim count As Integer = SysWrite(fd, rest, New IntPtr(rest.Length)).ToInt32()
                If count > 0 Then
                    done += count
                ElseIf Marshal.GetLastWin32Error() = EAGAIN Then
                    Threading.Thread.Sleep(10)
                Else
                    Throw New ComException("Write to " & DeviceName & " failed: errno " & Marshal.GetLastWin32Error())
                End If
            Loop
            RaiseEvent Written(Me, New ReadWriteEventArgs(bytes))
        End Sub

        ''' <summary>A pseudo-terminal keeps no line error state, so there is nothing to clear.</summary>
        Public Sub ClearLineErrors()
        End Sub

        Private Sub PollTimer_Tick(sender As Object, e As EventArgs) Handles PollTimer.Tick
            If fd >= 0 Then
                Dim buffer(4095) As Byte
                Dim count As Integer = SysRead(fd, buffer, New IntPtr(buffer.Length)).ToInt32()
                Do While count > 0
                    received.AddRange(buffer.Take(count))
                    count = SysRead(fd, buffer, New IntPtr(buffer.Length)).ToInt32()
                Loop
                If received.Count > 0 Then RaiseEvent RxChar(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub PortTimer_Tick(sender As Object, e As EventArgs) Handles PortTimer.Tick
            ' The list is stored before the events, so a message box that a handler opens (and the
            ' ticks that run under it) does not raise the same change twice.
            Dim ports As String() = EnumComDevicesFromRegistry()
            Dim before As String() = knownPorts
            knownPorts = ports
            If ports.Except(before).Any() Then RaiseEvent DeviceArrival(Me, New DeviceArrivalEventArgs)
            If before.Except(ports).Any() Then RaiseEvent DeviceRemoved(Me, New DeviceRemovedEventArgs)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                PollTimer.Dispose()
                PortTimer.Dispose()
                If fd >= 0 Then SysClose(fd)
                fd = -1
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
