''' <summary>
''' Converts a Date to a 14-digit string laid out by dFormat and back again, and shifts digits and
''' letters within the 62-character set 0-9, A-Z, a-z. StringToDate reads each input character at
''' the position of its letter in dFormat, so it relies on the same constant as dateToString.
''' stringDecode applies the opposite shift with the same position step, so it undoes stringEncode.
''' </summary>
Public Class c_StringDate
    Private Const dFormat As String = "yyyyddMMssHHmm"
    Public Shared Function dateToString(ByVal d As Date) As String
        dateToString = d.ToString(dFormat)
    End Function
    Public Shared Function StringToDate(ByVal s As String) As Date
        Try

            Dim y As String
            Dim mo As String
            Dim d As String
            Dim h As String
            Dim mi As String
            Dim sec As String
            ' Characters 1-4 become the year, 5-6 the day, 7-8 the month, 9-10 the seconds, 11-12
            ' the hours and 13-14 the minutes. A short or invalid input makes the Date constructor
            ' fail, and Nothing is returned.
            For i = 1 To c_StringDate.dFormat.Length
                Select Case c_StringDate.dFormat.Chars(i - 1)
                    Case "y" : y += Mid(s, i, 1)
                    Case "M" : mo += Mid(s, i, 1)
                    Case "d" : d += Mid(s, i, 1)
                    Case "h", "H" : h += Mid(s, i, 1)
                    Case "m" : mi += Mid(s, i, 1)
                    Case "s" : sec += Mid(s, i, 1)
                End Select
            Next
            StringToDate = New Date(y, mo, d, h, mi, sec)
        Catch ex As Exception
            StringToDate = Nothing
        End Try
    End Function
    Public Shared Function stringEncode(ByVal value As String) As String
        ' merely shifts ascii a bit
        stringEncode = c_StringDate.ascShift(value, 2, 1)
    End Function
    Public Shared Function stringDecode(ByVal value As String) As String
        stringDecode = c_StringDate.ascShift(value, -2, 1)
    End Function
    Friend Shared Function ascShift(ByVal value As String, Optional ByVal shift As Integer = 0, Optional ByVal nonConstant As Integer = 0) As String
        'shift each char in value by shift positions, nonConstant*n positions
        Dim acceptedVals As String = String.Empty
        Dim pos As Integer
        Dim ch As Char()
        Dim newPos As Integer
        For i = Asc("0") To Asc("9")
            acceptedVals = acceptedVals + CStr(Chr(i))
        Next
        For i = Asc("A") To Asc("Z")
            acceptedVals = acceptedVals + CStr(Chr(i))
        Next
        For i = Asc("a") To Asc("z")
            acceptedVals = acceptedVals + CStr(Chr(i))
        Next

        If shift = 0 Then shift = acceptedVals.Length / 2
        If value = Nothing Then
            ascShift = ""
        Else
            ch = value.ToCharArray
            For k = 0 To ch.Length - 1
                ' Characters outside the set make InStr return 0, so they are copied unchanged.
                pos = InStr(acceptedVals, CStr(ch(k)))
                If pos > 0 Then
                    ' new lazy modulo function to deal with negative numbers
                    newPos = (pos + shift + Math.Sign(shift) * k * Math.Abs(nonConstant)) Mod (Len(acceptedVals))
                    ' VB Mod keeps the sign of the dividend, so 0 and negative results are moved
                    ' back into 1-62. Encoding z at k=0 gives 64 Mod 62 = 2, which is 1. Decoding
                    ' 1 gives 0, which is restored to 62, which is z.
                    If newPos < 1 Then newPos = Len(acceptedVals) + newPos
                    ch(k) = Mid(acceptedVals, newPos, 1)
                End If
            Next
            ascShift = New String(ch)
        End If
    End Function


End Class
