Imports System.IO
Imports System.Reflection

''' <summary>
''' Inherits StoreTest, so the store starts absent and each test is unregistered unless it writes
''' one.
''' </summary>
Public Class RegistrationTests
    Inherits StoreTest

    <Fact>
    Public Sub RegistrationDialogShowsTheStateAndRechecksOnDoubleClick()
        Dim wmr = NewReg("Statik")
        Dim shown As Form = Nothing
        Using d As New Dialogs(
            Function(f)
                If Not Dialogs.RegistrationChecked(f) Then Return False
                shown = f
                ' OnDoubleClick is protected, so it is called through reflection to raise the
                ' picture's DoubleClick as a user would.
                Dim raise = GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                raise.Invoke(Dialogs.Find(Of PictureBox)(f, "PictureBox2"), {EventArgs.Empty})
                Return True
            End Function,
            Function(f) Not Dialogs.Find(Of Button)(f, "btnRegister").Visible,
            Dialogs.CloseWhen(AddressOf Dialogs.RegistrationChecked))
            ' The second step waits until the recheck hides the register button, the third closes
            ' the form once checking has finished again; userInterface returns after that.
            wmr.userInterface(True)
            Assert.True(d.Done)
        End Using
        ' The closed form's controls can still be read: the phone label has "Tel.:" without a
        ' space, the mail label "E-Mail: " with one.
        Assert.Equal("Statik", Dialogs.Find(Of Label)(shown, "lblApplication").Text)
        Assert.Equal(wmr.requestCode(False), Dialogs.Find(Of TextBox)(shown, "tbxLicence").Text)
        Assert.Equal(wmr.registrationStatus, Dialogs.Find(Of Label)(shown, "lblStatus01").Text)
        Assert.Equal("Tel.:" & wmr.Contact_Phone, Dialogs.Find(Of Label)(shown, "lblTel").Text)
        Assert.Equal("E-Mail: " & wmr.Contact_Mail, Dialogs.Find(Of Label)(shown, "lblEMail").Text)
        Assert.False(Dialogs.Find(Of Button)(shown, "btnWWW").Visible)
        Assert.True(Dialogs.Find(Of Button)(shown, "btnRegister").Enabled)
        Assert.False(Dialogs.Find(Of Button)(shown, "btnUnregister").Enabled)
    End Sub

    <Fact>
    Public Sub WrongCodesAreRefusedAndCountedUntilTheRequestCodeChanges()
        Dim wmr = NewReg("Statik")
        Dim firstCode As String = wmr.requestCode(True)
        ' Ten OK steps answer the ten "Falscher Code." boxes that the ten refusals below open.
        Using d As New Dialogs(Enumerable.Repeat(Dialogs.Click("OK"), 10).ToArray())
            Assert.False(wmr.register(""))
            ' After the first refusal the store holds testcrypt of "12346" under this element.
            Assert.Equal(wmr.testcrypt("12346"), StoredValue("Statik", "U4d46E5"))
            For i = 2 To 9
                Assert.False(wmr.register("12345"))
            Next
            ' After nine refusals the request code is unchanged; the tenth changes it, and a new
            ' instance reads the new code from the store.
            Assert.Equal(firstCode, wmr.requestCode(True))
            Assert.False(wmr.register("12345"))
            Assert.True(d.Done)
            Assert.All(d.Texts, Sub(t) Assert.Contains("Falscher Code.", t))
        End Using
        Dim changed As String = wmr.requestCode(True)
        Assert.NotEqual(firstCode, changed)
        Assert.Equal(changed, NewReg("Statik").requestCode(True))
    End Sub

    <Fact>
    Public Sub RegisterButtonRefusesAWrongCodeAndShowsANewRequestCode()
        Dim wmr = NewReg("Statik")
        Dim shown As Form = Nothing
        Using d As New Dialogs(
            Function(f)
                If Not Dialogs.RegistrationChecked(f) Then Return False
                shown = f
                ' A wrong reply code gives two boxes, "Falscher Code." and "Registrierung
                ' fehlgeschlagen", each closed by OK; Texts(0) is the dialog itself.
                Dialogs.Find(Of TextBox)(f, "tbxReplyCode").Text = "99999"
                Return Dialogs.Click("Registrieren")(f)
            End Function,
            Dialogs.Click("OK"), Dialogs.Click("OK"),
            Dialogs.CloseWhen(Function(f) TypeOf f Is AlveNo.Secure.frm_Registration))
            wmr.userInterface(True)
            Assert.True(d.Done)
            Assert.Contains("Falscher Code.", d.Texts(1))
            Assert.Contains("Registrierung fehlgeschlagen", d.Texts(2))
        End Using
        ' The dialog then shows the request code the component currently reports.
        Assert.Equal(wmr.requestCode(True), Dialogs.Find(Of TextBox)(shown, "tbxLicence").Text)
    End Sub

    <Fact>
    Public Sub UnregisterClearsTheStoredRegistration()
        WriteStore("<Application ID=""Statik""><Registration>ABCDEF123456</Registration></Application>")
        Dim wmr = NewReg("Statik")
        Using d As New Dialogs(Dialogs.Click("OK"))
            Assert.True(wmr.unRegister())
            Assert.Contains("Registrierung entfernt", d.Texts.Single())
        End Using
        ' The Registration element is kept but emptied.
        Assert.Equal("", StoredValue("Statik", "Registration"))
    End Sub

    <Fact>
    Public Sub AnUnregisteredApplicationIsADemoWithoutRegistration()
        Dim wmr = NewReg("Statik")
        Assert.False(wmr.isRegistered())
        For index = 1 To 5
            ' registrationPropertyName maps each index 1 to 5 to a property name, read late bound
            ' by CallByName; none is True.
            Assert.False(CallByName(wmr, wmr.registrationPropertyName(CStr(index)), CallType.Get))
        Next
        ' The status text must match exactly, two spaces before the dash included.
        Assert.Equal("Nicht Registriert  - Demoversion", wmr.registrationStatus)
        Assert.Equal("", wmr.registrationStatusDetails)
    End Sub

    <Fact>
    Public Sub ADottedApplicationIdReadsItsParentLevelFromTheStore()
        Dim wmr = NewReg("Statik")
        ' The parent's value is written under "Statik" before the child instance is made.
        WriteStore("<Application ID=""Statik""><U4d46E5>" & wmr.testcrypt("12355") & "</U4d46E5></Application>")
        Dim child = NewReg("Statik.Dach")
        Assert.Equal(2, child.ApplicationLevels)
        Assert.Equal("Statik", child.applicationID(-1))
        ' A child's fingerprint at level -1 equals its parent's, while changing only the first
        ' flag changes the fingerprint.
        Assert.Equal(wmr.fingerprint(True, True), child.fingerprint(True, False, -1))
        Assert.NotEqual(NewReg("Statik").fingerprint(False, True), wmr.fingerprint(True, True))
    End Sub

    <Fact>
    Public Sub RequestCodeDependsOnTheApplicationAndStaysTheSame()
        Dim first = NewReg("Statik")
        Dim code As String = first.requestCode(True)
        ' A space and five digits from 10000 to 99999; the space is where a prefix such as "B"
        ' stands when the config asks for one.
        Assert.Matches("^ [1-9][0-9]{4}$", code)
        Assert.Equal(code, first.getFingerprintCode)
        Assert.Equal(code, NewReg("Statik").requestCode(True))
        Assert.NotEqual(code, NewReg("Dach").requestCode(True))
        Assert.Matches("^[0-9A-NP-Z]{12}$", first.fingerprint(False, True))
        Assert.Equal(0, first.algorithmIndex)
    End Sub

    <Fact>
    Public Sub TheConfigSetsAlgorithmAndPrefix()
        WriteStore("<Application ID=""Statik""><Config><idx>2</idx><showprefix>True</showprefix></Config></Application>")
        Dim wmr = NewReg("Statik")
        ' With idx 2 and showprefix True the algorithm index is 2 and the code starts with "B ".
        Assert.Equal(2, wmr.algorithmIndex)
        Assert.StartsWith("B ", wmr.requestCode(True))
    End Sub

    <Fact>
    Public Sub TrialCountsUsesAndDaysWithoutADemoRegistration()
        Dim wmr = NewReg("Statik")
        Assert.True(wmr.isDemo())
        Assert.False(wmr.isDemoInitial())
        ' runDemoInitial answers 0 as a Long while no demo is initialised.
        Assert.Equal(0L, wmr.runDemoInitial())
        Assert.True(wmr.demoIncCounter())
        Assert.True(wmr.demoIncCounter())
        Assert.True(wmr.demoIncDaysUsed(1))
        Using d As New Dialogs(Dialogs.Click("OK"))
            wmr.demoDebugInformation()
            ' Two increments and one day show in the debug box that OK closes.
            Assert.Contains("Uses: 2", d.Texts.Single())
            Assert.Contains("days used: 1", d.Texts.Single())
        End Using
        ' Without a demo registration the demo date is not valid.
        Assert.False(wmr.demoDateValid())
    End Sub

    <Fact>
    Public Sub RegistrationWarningOffersTheRegistrationDialog()
        Dim wmr = NewReg("Statik")
        Using d As New Dialogs(Dialogs.Click("Weiter"))
            ' Weiter goes on and the call returns True; Registrieren opens the registration
            ' dialog, closed once checked, and the call also returns True.
            Assert.True(wmr.UI_ShowRegWarnIfRequired())
            Assert.Contains("nicht registriert", d.Texts.Single())
        End Using
        Using d As New Dialogs(Dialogs.Click("Registrieren"), Dialogs.CloseWhen(AddressOf Dialogs.RegistrationChecked))
            Assert.True(wmr.UI_ShowRegWarnIfRequired())
            Assert.True(d.Done)
            Assert.Contains("Lizenznummer", d.Texts(1))
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationIdAndContactsComeFromTheStore()
        Dim wmr = NewReg()
        ' With no appId set and the store cleared, the default id comes from the component.
        Assert.Equal("Bemessung Holzbau", wmr.appId)
        wmr.appId = ".Dach"
        ' A leading dot appends to the default id, giving two levels.
        Assert.Equal("Bemessung Holzbau.Dach", wmr.applicationID(0))
        Assert.Equal(2, wmr.ApplicationLevels)
        wmr.appId = "Statik"
        Assert.True(wmr.Contact_DoPhone)
        Assert.True(wmr.Contact_DoMail)
        Assert.False(wmr.Contact_DoURL)
        Assert.Equal("www.vendor.example", wmr.Contact_URL)
        Assert.Equal("+00  0000 / 0000000", wmr.Contact_Phone)

        ' Contacts are read at each access: register.ini's section overrides the defaults, the
        ' store's Contact element overrides register.ini, and a field the store lacks still comes
        ' from register.ini.
        File.WriteAllText(Path.Combine(RegFolder, "register.ini"), "[Statik_Contact]" & vbCrLf & "Mail=ini@vendor.example" & vbCrLf & "Phone=+49 30" & vbCrLf)
        Assert.Equal("ini@vendor.example", wmr.Contact_Mail)
        WriteStore("<Application ID=""Statik""><Contact><Mail>xml@vendor.example</Mail></Contact></Application>")
        Assert.Equal("xml@vendor.example", wmr.Contact_Mail)
        Assert.Equal("+49 30", wmr.Contact_Phone)
    End Sub
End Class
