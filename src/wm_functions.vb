''' <summary>
''' Cipher and maths helpers for c_WMReg.
''' </summary>
Friend Module wm_functions

    ''' <summary>
    ''' Swaps each digit and letter for the one half the alphabet away, so applying it twice gives
    ''' the value back. Digits become letters, so an encrypted number is no longer numeric.
    ''' </summary>
    Friend Function wm_crypt(ByVal value As String) As String
        Return c_StringDate.ascShift(value)
    End Function

    ''' <summary>
    ''' For the INI store the encrypted value is also put into the form that INI lines hold.
    ''' </summary>
    Friend Function wm_encrypt(ByVal value As String, Optional ByVal forIni As Boolean = False) As String
        wm_encrypt = wm_crypt(value)
        If forIni Then
            wm_encrypt = New c_wmINI().ini_encode(wm_encrypt)
        End If
    End Function

    Friend Function wm_decrypt(ByVal value As String, ByVal forIni As Boolean) As String
        If forIni Then
            value = New c_wmINI().ini_decode(value)
        End If
        Return wm_crypt(value)
    End Function

    Friend Function Sqr(ByVal x As Double) As Double
        Return Math.Sqrt(x)
    End Function
End Module
