' Stand-in for the Windows Scripting runtime's FileSystemObject, which ElmeTro makes with
' CreateObject("Scripting.FileSystemObject") to read a drive's serial number. Here a "drive" is
' the mounted file system holding a path, found in /proc/self/mountinfo. Its serial number is
' taken from the file system's UUID (/dev/disk/by-uuid) where there is one, else from a hash of
' its source, type and device number, so it stays the same from run to run.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    ''' <summary>The mount point of the file system that holds path ("" when none does).</summary>
    Public Function GetDriveName(path As String) As String
        Dim mount = Mounts.Find(path)
        Return If(mount Is Nothing, "", mount.MountPoint)
    End Function

    ''' <summary>The file system mounted at (or holding) driveSpec.</summary>
    Public Function GetDrive(driveSpec As String) As Drive
        Dim mount = Mounts.Find(driveSpec)
        If mount Is Nothing Then Throw New IOException("No file system holds " & driveSpec & ".")
        Return New Drive(mount)
    End Function
End Class

Public Class Drive
    Private ReadOnly mount As Mounts.Mount

    Friend Sub New(mount As Mounts.Mount)
        Me.mount = mount
    End Sub

    Public ReadOnly Property IsReady As Boolean
        Get
            Return Directory.Exists(mount.MountPoint)
        End Get
    End Property

    ''' <summary>A number (0 to 2^31 - 1) naming the file system, the same on every call and run.</summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            Dim uuid = Mounts.UuidOf(mount.Device)
            If uuid <> "" Then Return CInt(Convert.ToUInt32(uuid.Substring(0, 8), 16) And &H7FFFFFFFUI)
            Dim hash As UInteger = 2166136261UI              ' FNV-1a over the identity text
            For Each b In Encoding.UTF8.GetBytes(mount.Source & "|" & mount.FileSystemType & "|" & mount.Device)
                hash = CUInt((CULng(hash Xor b) * 16777619UL) And &HFFFFFFFFUL)
            Next
            Return CInt(hash And &H7FFFFFFFUI)
        End Get
    End Property
End Class

''' <summary>Reads the mount table of this process.</summary>
Friend Module Mounts
    Friend Class Mount
        Public MountPoint As String
        Public Device As String          ' "major:minor"
        Public FileSystemType As String
        Public Source As String
    End Class

    ''' <summary>The mount whose mount point is the longest one holding path (the last such mount wins).</summary>
    Function Find(path As String) As Mount
        If String.IsNullOrEmpty(path) Then Return Nothing
        Dim full = IO.Path.GetFullPath(path).TrimEnd("/"c)
        Dim best As Mount = Nothing
        For Each line In File.ReadAllLines("/proc/self/mountinfo")
            ' id parent major:minor root mountpoint options [optional...] - type source superoptions
            Dim fields = line.Split(" "c)
            Dim dash = Array.IndexOf(fields, "-")
            If fields.Length < 5 OrElse dash < 0 OrElse dash + 2 >= fields.Length Then Continue For
            Dim point = Unescape(fields(4))
            Dim root = point.TrimEnd("/"c)
            If Not (full = root OrElse full.StartsWith(root & "/", StringComparison.Ordinal)) Then Continue For
            If best Is Nothing OrElse point.Length >= best.MountPoint.Length Then
                best = New Mount With {.MountPoint = point, .Device = fields(2),
                                       .FileSystemType = fields(dash + 1), .Source = Unescape(fields(dash + 2))}
            End If
        Next
        Return best
    End Function

    ' mountinfo writes space, tab, newline and backslash as \ooo (octal).
    Private Function Unescape(field As String) As String
        Dim text As New StringBuilder()
        Dim i = 0
        While i < field.Length
            If field(i) = "\"c AndAlso i + 3 < field.Length AndAlso field.Substring(i + 1, 3).All(Function(c) c >= "0"c AndAlso c <= "7"c) Then
                text.Append(ChrW(Convert.ToInt32(field.Substring(i + 1, 3), 8)))
                i += 4
            Else
                text.Append(field(i))
                i += 1
            End If
        End While
        Return text.ToString()
    End Function

    ''' <summary>The UUID (hex digits only) of the block device "major:minor", or "" when none is listed.</summary>
    Function UuidOf(device As String) As String
        Const byUuid = "/dev/disk/by-uuid"
        If Not Directory.Exists(byUuid) Then Return ""
        For Each link In Directory.GetFiles(byUuid)
            Dim target = ReadLink(link)
            If target = "" Then Continue For
            Dim devFile = "/sys/class/block/" & IO.Path.GetFileName(target) & "/dev"
            If File.Exists(devFile) AndAlso File.ReadAllText(devFile).Trim() = device Then
                Dim hex = IO.Path.GetFileName(link).Replace("-", "")
                If hex.Length >= 8 AndAlso hex.Take(8).All(AddressOf Uri.IsHexDigit) Then Return hex
            End If
        Next
        Return ""
    End Function

    <DllImport("libc", EntryPoint:="readlink", SetLastError:=True)>
    Private Function NativeReadLink(path As String, buffer As Byte(), size As IntPtr) As IntPtr
    End Function

    Private Function ReadLink(path As String) As String
        Dim buffer(4095) As Byte
        Dim length = NativeReadLink(path, buffer, New IntPtr(buffer.Length)).ToInt64()
        If length <= 0 Then Return ""
        Return Encoding.UTF8.GetString(buffer, 0, CInt(length))
    End Function
End Module
