Imports System.IO

''' <summary>
''' Internet registration. The file INTERNET_REGFILE in the registration folder names the address
''' of the vendor's licence service on its first line. The service confirms a fingerprint by
''' answering CONFIRMATION_PREFIX followed by that fingerprint.
''' </summary>
Public Class c_wmVCheck
    Private Const INTERNET_REGFILE As String = "wwwReg.inf"
    Private Const CONFIRMATION_PREFIX As String = "OK:"
    Private ReadOnly wmr As New c_WMReg

    Public Function checkInternetRegistrationFile(folder As String) As Boolean
        Return File.Exists(Path.Combine(folder, INTERNET_REGFILE))
    End Function

    Public Function checkInternetRegistrationWebAccess() As Boolean
        Return serviceAnswer(wmr.basepath(), "") <> ""
    End Function

    Public Function checkInternetRegistration(fingerprint As String, folder As String) As Boolean
        Return serviceAnswer(folder, "?fingerprint=" & Uri.EscapeDataString(fingerprint)).Trim() = CONFIRMATION_PREFIX & fingerprint
    End Function

    ''' <summary>
    ''' The answer of the service named in folder to the query; "" without file, address or answer.
    ''' </summary>
    Private Function serviceAnswer(folder As String, query As String) As String
        Try
            Dim address As String
            Using sr As New StreamReader(Path.Combine(folder, INTERNET_REGFILE))
                address = Trim(sr.ReadLine())
            End Using
            If address = "" Then Return ""
            Return wmr.requestURL(address & query)
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
