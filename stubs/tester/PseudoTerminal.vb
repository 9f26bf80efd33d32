' Stand-in for a serial port (COMn) on Linux: a pseudo-terminal whose other end is linked as COMn
' in the working directory, where Mono's SerialPort opens "COMn" as a path. This end plays the
' device; the link's end is the port the program opens.
Imports System.Runtime.InteropServices

Public Class PseudoTerminal
    Implements IDisposable

    Private Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Private Declare Ansi Function open Lib "libc" (ByVal path As String, ByVal flags As Integer) As Integer
    Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function tcgetattr Lib "libc" (ByVal fd As Integer, ByVal termios() As Byte) As Integer
    Private Declare Function tcsetattr Lib "libc" (ByVal fd As Integer, ByVal action As Integer, ByVal termios() As Byte) As Integer
    Private Declare Sub cfmakeraw Lib "libc" (ByVal termios() As Byte)
    Private Declare Ansi Function symlink Lib "libc" (ByVal target As String, ByVal linkPath As String) As Integer
    Private Declare Function poll Lib "libc" (ByVal fds() As Integer, ByVal count As Integer, ByVal timeout As Integer) As Integer
    Private Declare Function read Lib "libc" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal count As IntPtr) As IntPtr
    Private Declare Function write Lib "libc" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal count As IntPtr) As IntPtr

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const POLLIN As Integer = 1

    Private ReadOnly master As Integer
    Private ReadOnly slave As Integer
    Public ReadOnly LinkPath As String

    ''' <summary>
    ''' Opens a pseudo-terminal in raw mode and links its port end as COM + portNumber in the
    ''' working directory. The port end stays open here too, so the program may close and open it.
    ''' </summary>
    Public Sub New(ByVal portNumber As Integer)
        master = posix_openpt(O_RDWR Or O_NOCTTY)
        If master < 0 OrElse grantpt(master) <> 0 OrElse unlockpt(master) <> 0 Then Throw New IO.IOException("no pseudo-terminal")
        Dim slavePath As String = Marshal.PtrToStringAnsi(ptsname(master))
        slave = open(slavePath, O_RDWR Or O_NOCTTY)
        Dim termios(255) As Byte
        tcgetattr(slave, termios)
        cfmakeraw(termios)
        tcsetattr(slave, 0, termios)
        LinkPath = IO.Path.Combine(Environment.CurrentDirectory, "COM" & portNumber)
        IO.File.Delete(LinkPath)
        If symlink(slavePath, LinkPath) <> 0 Then Throw New IO.IOException("cannot link " & LinkPath)
    End Sub

    ''' <summary>
    ''' The next byte that the program sent, or -1 when none comes within timeout ms (-1 waits).
    ''' </summary>
    Public Function ReadByte(ByVal timeout As Integer) As Integer
        Dim fds() As Integer = {master, POLLIN}
        If poll(fds, 1, timeout) <= 0 Then Return -1
        Dim buffer(0) As Byte
        If read(master, buffer, New IntPtr(1)).ToInt32() <> 1 Then Return -1
        Return buffer(0)
    End Function

    Public Sub Write(ByVal ParamArray data() As Byte)
        SyncLock Me
            write(master, data, New IntPtr(data.Length))
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(LinkPath)
        close(slave)
        close(master)
    End Sub
End Class
