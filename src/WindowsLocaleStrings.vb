Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Button texts as the system shows them in its own language.
''' </summary>
Friend Module WindowsLocaleStrings

    ''' <summary>
    ''' Ids of the button texts in user32's string table.
    ''' </summary>
    Friend Enum SystemStringId As UInteger
        OK = 800
        Cancel = 801
    End Enum

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
    Private Function GetModuleHandle(moduleName As String) As IntPtr
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Private Function LoadString(hInstance As IntPtr, uID As UInteger, lpBuffer As StringBuilder, nBufferMax As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns the system's text for id, or defaultString where the system gives none (as without
    ''' user32).
    ''' </summary>
    Friend Function getLocaleSystemString(id As SystemStringId, defaultString As String) As String
        Try
            Dim buffer As New StringBuilder(256)
            If LoadString(GetModuleHandle("user32.dll"), id, buffer, buffer.Capacity) > 0 Then
                Return buffer.ToString()
            End If
        Catch ex As Exception
        End Try
        Return defaultString
    End Function
End Module
