' Stand-in for the Windows component Scripting.FileSystemObject, which Mono doesn't have: only the
' members that AlveNo.Secure calls. CreateObject("Scripting.FileSystemObject") finds it by its
' ProgId when this assembly lies in the program's folder.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    Private Shared Function hasDriveLetter(path As String) As Boolean
        Return path IsNot Nothing AndAlso path.Length >= 2 AndAlso Char.IsLetter(path(0)) AndAlso path(1) = ":"c
    End Function

    Public Function GetAbsolutePathName(path As String) As String
        If hasDriveLetter(path) Then Return path
        Return IO.Path.GetFullPath(IO.Path.Combine(Environment.CurrentDirectory, path))
    End Function

    ''' <summary>
    ''' The drive letter of the path, or the root that the path lies on; a path with no drive lies
    ''' on the root of the current directory.
    ''' </summary>
    Public Function GetDriveName(path As String) As String
        If hasDriveLetter(path) Then Return path.Substring(0, 2)
        Return IO.Path.GetPathRoot(IO.Path.Combine(Environment.CurrentDirectory, path))
    End Function

    Public Function GetDrive(driveName As String) As Drive
        Return New Drive(driveName)
    End Function
End Class

Public Class Drive
    Private ReadOnly p_name As String

    Friend Sub New(name As String)
        p_name = name
    End Sub

    ''' <summary>
    ''' A drive letter is read as its root folder (MONO_IOMAP=all maps "C:\" to "/").
    ''' </summary>
    Public ReadOnly Property IsReady As Boolean
        Get
            Return Directory.Exists(If(p_name.EndsWith(":"), p_name & "\", p_name))
        End Get
    End Property

    ''' <summary>
    ''' A 32-bit number computed from this machine's id and the drive name.
    ''' </summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            Dim machineId As String = Environment.MachineName
            If File.Exists("/etc/machine-id") Then machineId = File.ReadAllText("/etc/machine-id").Trim()
            Using md5 As MD5 = MD5.Create()
                Return BitConverter.ToInt32(md5.ComputeHash(Encoding.UTF8.GetBytes(machineId & "|" & p_name.ToUpperInvariant())), 0)
            End Using
        End Get
    End Property
End Class
