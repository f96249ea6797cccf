' Stand-in for the maker's library ObdeZo.Basics, which can't be had here: only the member that
' AlveNo.Secure calls.
Public Class Paths

    ''' <summary>
    ''' The folder the running program was installed in.
    ''' </summary>
    Public Shared ReadOnly Property AlveNoInstallationDirectory As String
        Get
            Return System.AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property
End Class
