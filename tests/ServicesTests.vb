Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Class ServicesTests
    Inherits StoreTest

    ''' <summary>
    ''' The four cases tie each application ID to its greeting. Plain "Statik" gets the general
    ''' greeting, and the IDs with a suffix get a team greeting.
    ''' </summary>
    <Theory>
    <InlineData("Statik.CLT", "Sehr geehrtes CLT-Team !")>
    <InlineData("Statik.KLH", "Sehr geehrtes KLH-Team !")>
    <InlineData("Statik.KSE", "Sehr geehrtes Welvanex-Team !")>
    <InlineData("Statik", "An AlveNo Holzbau-Software!")>
    Public Sub RequestMailIsCopiedWhenNoMailClientStarts(appId As String, greeting As String)
        Dim wmr = NewReg(appId)
        ' When no mail client starts, sendRequestMail shows exactly one message naming the order
        ' address and leaves the mail text on the clipboard; Single fails if zero or several
        ' messages appear.
        Using d As New Dialogs(Dialogs.Click("OK"))
            wmr.sendRequestMail("Bitte rasch")
            Assert.Contains("bestellen@vendor.example", d.Texts.Single())
        End Using
        Dim mail = Clipboard.GetText()
        ' The copied text begins with an address line and a subject line, then a blank line, then
        ' the greeting.
        Assert.StartsWith("E-Mail:bestellen@vendor.example" & vbCrLf & "Subject:Registrierung" & vbCrLf & vbCrLf & greeting, mail)
        ' The fingerprint code sits inside the marker brackets, and the user's note appears on a
        ' line of its own.
        Assert.Contains("Lizenznummer (Systemabhängig) :  ·[" & wmr.getFingerprintCode & "]·", mail)
        Assert.Contains(vbCrLf & "Bitte rasch" & vbCrLf, mail)
        Assert.Contains(" Anwendung: " & appId, mail)
    End Sub

    <Fact>
    Public Sub WebAddressFillsInCodeAndUserAndAddsTheScheme()
        Dim wmr = NewReg("Statik")
        ' With no URL in the store, getURL returns the default address with the http scheme.
        Assert.Equal("http://www.vendor.example", wmr.getURL())
        WriteStore("<Application ID=""Statik""><Contact><URL>reg.vendor.example/?code={c}&amp;user={u}</URL></Contact></Application>")
        Assert.Equal("http://reg.vendor.example/?code=" & wmr.getFingerprintCode & "&user=" & Environment.UserName, wmr.getURL())
        WriteStore("<Application ID=""Statik""><Contact><URL>HTTPS://reg.vendor.example/{c}</URL></Contact></Application>")
        ' A scheme that is already there, even in upper case, is kept and not doubled.
        Assert.Equal("HTTPS://reg.vendor.example/" & wmr.getFingerprintCode, wmr.getURL())
    End Sub

    <Fact>
    Public Sub InfoMessageShowsTheRegistrationParameters()
        Dim wmr = NewReg("Statik")
        Using d As New Dialogs(Dialogs.Click("OK"))
            wmr.showInfoMsg()
            Dim message = d.Texts.Single()
            Assert.StartsWith(String.Format("Registration Paramaters ({0}-bit)", wmr.bitness()), message)
            Assert.Contains("ApplicationID: Statik" & vbCrLf & "Registered: False", message)
            Assert.Contains("Fingerprint: " & wmr.fingerprint(), message)
            ' The web licence section only shows after internet access has been granted, as the
            ' internet registration test below checks.
            Assert.DoesNotContain("WebLizenz", message)
        End Using
        ' bitness follows the process pointer width, so it is 64 in a 64-bit process and 32
        ' otherwise.
        Assert.Equal(IntPtr.Size * 8, wmr.bitness())
    End Sub

    <Fact>
    Public Sub NetworkLicenceNeedsAFittingHash()
        Dim wmr = NewReg("Statik")
        Assert.False(wmr.isNetworkRegistration)
        ' A network licence file whose hash does not fit its entries is ignored, so the
        ' registration stays non-network.
        File.WriteAllText(Path.Combine(RegFolder, "networkLicence.xml"), "<network><licence guid=""1234"" user=""root"" rootlimit="""" hash=""ABCDEF"" /></network>")
        Assert.False(wmr.isNetworkRegistration)
    End Sub

    <Fact>
    Public Sub InternetRegistrationAsksTheLicenceServiceNamedInTheRegistrationFolder()
        Dim wmr = NewReg("Statik")
        Assert.False(wmr.WWWFileExists)
        Assert.False(wmr.WWWAccessGranted)
        Assert.False(wmr.isWWWRegistered)

        ' Port 0 lets the operating system pick a free port. The listener is stopped at once so
        ' the Python server can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' Python's http.server serves the stub licence-service folder, found four levels above the
        ' test output directory.
        Dim service = Process.Start(New ProcessStartInfo("python3", $"-m http.server {port} --bind 127.0.0.1") With {
            .WorkingDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "licence-service"),
            .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        Try
            ' wwwReg.inf holds the service's base address. WWWFileExists depends on this file
            ' alone.
            File.WriteAllText(Path.Combine(RegFolder, "wwwReg.inf"), $"http://127.0.0.1:{port}/")
            Dim answered = False
            ' The server needs time to start, so the test polls up to 50 times at 200 ms each,
            ' about ten seconds in all.
            For i = 1 To 50
                answered = wmr.WWWAccessGranted
                If answered Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Assert.True(answered)
            Assert.True(wmr.WWWFileExists)
            ' Granted access is not a registration: the stub gives no valid licence, which the
            ' message shows as "Gültig: nein".
            Assert.False(wmr.isWWWRegistered)
            Using d As New Dialogs(Dialogs.Click("OK"))
                wmr.showInfoMsg()
                Assert.Contains("WebLizenz", d.Texts.Single())
                Assert.Contains("Web-Zugang: ja" & vbCrLf & "        Gültig: nein", d.Texts.Single())
            End Using
        Finally
            ' Waiting after Kill makes sure the server is gone. Afterwards the file is still
            ' there, but access is refused.
            service.Kill()
            service.WaitForExit()
        End Try
        Assert.True(wmr.WWWFileExists)
        Assert.False(wmr.WWWAccessGranted)
        Assert.False(wmr.isWWWRegistered)
    End Sub

    <Fact>
    Public Sub ServerRegistrationRefusesAnUnfittingFileAndOtherKeys()
        Dim wmr = NewReg("Statik")
        Assert.False(wmr.svrReg("AAA"))
        ' svrReg.inf is read from the application base directory, not the registration folder. Its
        ' lines fit neither key, so both are refused.
        File.WriteAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "svrReg.inf"), {"Server Statik", "falsch"})
        Assert.False(wmr.svrReg("AAA"))
        Assert.False(wmr.svrReg("BBB"))
    End Sub

    <Fact>
    Public Sub RequestUrlReadsTheAnswerOrGivesEmpty()
        Dim page = Path.GetTempFileName()
        File.WriteAllText(page, "Antwort")
        Dim wmr = NewReg()
        Assert.Equal("Antwort", wmr.requestURL(New Uri(page).AbsoluteUri))
        File.Delete(page)
        Assert.Equal("", wmr.requestURL(New Uri(page).AbsoluteUri))
    End Sub

    <Fact>
    Public Sub UserHeadersNeedTheHeaderKey()
        ' Without the header key in the store, user headers stay disallowed.
        Assert.False(NewReg("Statik").isUserHeadersAllowed)
    End Sub
End Class
