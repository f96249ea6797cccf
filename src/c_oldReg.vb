Imports System.Runtime.InteropServices
Imports AlveNo.Main
Imports Microsoft.Win32


Public Class c_oldReg
    Public Sub New()

    End Sub

   

    ''' <summary>
    ''' Win32 volume query. pGetVolumeID uses only the serial written into VolumeSerialNumber.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True)>
Public Shared Function GetVolumeInformation(RootPathName As [String], VolumeNameBuffer As System.Text.StringBuilder, VolumeNameSize As [UInteger], ByRef VolumeSerialNumber As [UInteger], ByRef MaximumComponentLength As [UInteger], ByRef FileSystemFlags As [UInteger], FileSystemNameBuffer As System.Text.StringBuilder, FileSystemNameSize As [UInteger]) As [UInteger]
    End Function

    ''' <summary>
    ''' Builds a 12-character fingerprint of digits and capital letters from the Windows product ID,
    ''' the C: volume serial and appId.
    ''' </summary>
    Public Shared Function pgetFingerprint(ByVal appId As String) As String

        Return pgetFingerprint_extended(12, False, appId)

    End Function

    Private Shared Function pgetFingerprint_extended(Optional ByVal length As Integer = 4, Optional ByVal numonly As Boolean = True, Optional ByVal appId As String = "") As String
        If length < 2 Then length = 2
        Dim productId As String = ""
        Try
            ' A missing key or value leaves productId empty, so it adds nothing to the sums.
            productId = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion").GetValue("ProductID", "")
        Catch ex As Exception
        End Try

        Dim serialNumber As Double
        Try
            ' If the drive query throws, serialNumber stays 0, and its text "0" is merged instead.
            serialNumber = 0.0#
            Dim oFSO = CreateObject("Scripting.FileSystemObject")
            'get drive parameters
            With oFSO.GetDrive(oFSO.GetDriveName(oFSO.GetAbsolutePathName("C:")))
                serialNumber = CLng(.SerialNumber)
            End With
            If Err().Number Then
                serialNumber = pGetVolumeID()
            End If
        Catch ex As Exception

        End Try


        Dim fileSysId As String = ""
        ' The two empty strings add nothing, so only the product ID, the serial text and appId
        ' shape the result.
        Return (mergeStrings(length, numonly, productId, CStr(serialNumber), fileSysId, "", appId))


    End Function
    Private Shared Function pGetVolumeID() As Long
        Dim SNum As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim FileSystemFlags As UInteger
        Dim MaxFileLen As UInteger
        Dim VolID As UInteger
        Dim fsName As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim volSerial As Long
        volSerial = 1000
        Try
            Dim nRc = GetVolumeInformation("C:\", SNum, Len(SNum), VolID, MaxFileLen, FileSystemFlags, fsName, Len(fsName))
            volSerial = CInt(VolID)
        Catch ex As Exception
            ' Any failure of the call yields the fixed value 123456 in place of a serial.
            volSerial = 123456
        End Try
        pGetVolumeID = volSerial
    End Function
    '
    ' mergeStrings - Pack digital signature into 'length'
    ' characters. Loop so that each input character is executed
    ' on in the final 'length'-character output string *.
    '
    Private Shared Function mergeStrings(ByVal length As Integer, ByVal numonly As Boolean, ParamArray args() As String) As String
        On Error GoTo forceFingerPrint
        Dim k As Integer
        Dim tmp As String = ""
        Dim s As String
        ' Slots 1 to length hold sums of character codes. Index 0 is unused.
        Dim d(length) As Integer
        For k = 1 To length
            d(k) = 0
        Next
        'add together each ascii value for a character string in args into the 'length'-character output array
        For Each s In args
            tmp = Format(s, "")
            ' Each string is cut into chunks that are length characters wide, and character i is
            ' added to slot ((i-1) Mod length)+1. With length 12, a 25-character string adds
            ' characters 1-12 to slots 1-12, then 13-24 to slots 1-12 again, then 25 to slot 1.
            Dim num As Integer = Math.Ceiling(Len(tmp) / length)
            For j = 1 To num
                For k = 1 To length
                    ' The last chunk is usually partial, so positions past the end are skipped.
                    If (k + (j - 1) * length) > Len(tmp) Then GoTo nextk
                    d(k) = d(k) + Asc(Mid(tmp, k + (j - 1) * length, 1))
nextk:
                Next
            Next
        Next

        ' now convert outputs to alphanumeric characters

        tmp = ""   ' use this as the output string

        For k = 1 To length
            tmp = tmp + c_oldReg.toalphaNum(d(k), numonly)
        Next

        mergeStrings = tmp
        Exit Function
' On any error, converts whatever sums were gathered and pads a short result with x up to length.
forceFingerPrint:
        Err.Clear()
        On Error Resume Next
        tmp = ""   ' use this as the output string

        For k = 1 To length
            tmp = tmp + c_oldReg.toalphaNum(d(k), numonly)
        Next
        If Len(tmp) > length Then
            mergeStrings = Left(tmp, 12)
        Else
            mergeStrings = tmp + New String("x"c, length - Len(tmp))
        End If
        On Error GoTo 0
    End Function
    Private Shared Function toalphaNum(ByVal c As Integer, Optional ByVal numonly As Boolean = False) As String
        ' number to chr(48-57,A-Z)
        Dim n As Integer
        ' Digits-only mode maps to 9 values and the other mode to 35, so the digit 0 is never
        ' produced. A sum of 200 gives 200 Mod 35 = 25, which is Q, or 200 Mod 9 = 2, which is 3.
        If numonly Then
            n = c Mod 9
        Else
            n = c Mod 35
        End If
        ' Any n outside both cases, such as one from a negative sum, returns "1".
        toalphaNum = 1
        Select Case n
            Case 0 To 8
                toalphaNum = Chr(49 + n)
            Case 9 To 34
                toalphaNum = Chr(65 + n - 9)
        End Select
    End Function


End Class
