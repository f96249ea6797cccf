' A COM host's part: it makes the registration component by its ProgId and calls it late bound.
Module Program
    <STAThread>
    Sub Main(args As String())
        Dim wmr As Object = CreateObject("LanreTro.c_wmReg")
        If args.Length > 0 Then wmr.appId = args(0)

        If wmr.UI_ShowLicence() Then
            wmr.UI_ShowRegWarnIfRequired()
        End If

        Console.WriteLine(wmr.registrationStatus)
        Console.WriteLine(wmr.wmd_kh(10, "GL24h"))
    End Sub
End Module
