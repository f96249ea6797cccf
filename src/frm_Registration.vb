''' <summary>
''' Shows and manages the licence registration held by the c_WMReg object in wmr, which must be
''' assigned before the form loads. Load fills the labels and contact controls from wmr and then
''' calls reRun. reRun resets wmr and starts a BackgroundWorker that runs CheckRegistration off the
''' UI thread. The worker reports steps 0 to 10 for a fading status colour, 11 for the final colour
''' and 100 for the status text and button states. Register, unregister and the picture double-click
''' call reRun again when they need a fresh check.
''' </summary>
Public Class frm_Registration
    Public wmr As c_WMReg

    Private Sub frm_Registration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call setCompatibleTextRendering(Me)

        Dim temp As String = String.Empty
        lblApplication.Text = wmr.applicationID(0)

        ' Passing False here, and True after a failed registration, is the only difference between
        ' the two request-code reads on this form.
        tbxLicence.Text = wmr.requestCode(False)
        lblStatus01.Text = wmr.registrationStatus
        lblStatus02.Text = wmr.registrationStatusDetails

        If wmr.Contact_DoPhone Then
            lblTel.Visible = True
            lblTel.Text = "Tel.:" & wmr.Contact_Phone
        Else
            lblTel.Visible = False
        End If

        If wmr.Contact_DoMail Then
            temp &= IIf(temp = String.Empty, "", vbCrLf)
            lblEMail.Visible = True
            lblEMail.Text = "E-Mail: " & wmr.Contact_Mail
            btnEmail.Visible = True
        Else
            lblEMail.Visible = False
            btnEmail.Visible = False
        End If

        If wmr.Contact_DoURL Then
            lblWWW.Visible = True
            btnWWW.Visible = True
            ' The Tag and the tooltip both hold the URL so the user can see where the button
            ' leads.
            btnWWW.Tag = wmr.getURL
            ToolTip1.SetToolTip(btnWWW, wmr.getURL)
        Else
            lblWWW.Visible = False
            btnWWW.Visible = False
        End If

        ' The labels show wmr's state from before the check; the handler for step 100 refreshes
        ' them once the worker has read the registration property.
        reRun()
    End Sub

    Private Sub reRun()
        With wmr
            ' reset runs before every new worker starts, so each check begins from wmr's reset
            ' state.
            Call .reset()

            ' ReportProgress only works with WorkerReportsProgress set. Because the worker is
            ' started from the UI thread, ProgressChanged is raised there, so BWProgressChanged
            ' can touch controls directly.
            Dim c1 As New System.ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}
            AddHandler c1.DoWork, AddressOf CheckRegistration
            AddHandler c1.ProgressChanged, AddressOf BWProgressChanged
            c1.RunWorkerAsync()
        End With
    End Sub

    Private Sub BWProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Dim prog As Integer = e.ProgressPercentage
        ' The worker passes its registration result as UserState on every report.
        Dim regOK As Boolean = CBool(e.UserState)
        Dim c1 As Drawing.Color = Nothing
        ' The buttons stay hidden from the first step until step 100, so they cannot be used while
        ' a check is running.
        If prog = 0 Then
            btnRegister.Visible = False
            btnUnregister.Visible = False
        End If

        Select Case prog
            Case 0 To 10
                ' Displaying Waiting Animation
                If regOK Then
                    c1 = Drawing.Color.LimeGreen
                Else
                    c1 = Drawing.Color.Red
                End If

                Dim satc As Single = c1.GetSaturation
                ' Saturation stays 0 (grey) for steps 0 to 2, then rises by sevenths to full at
                ' step 10; step 5, for example, gives 2/7 of the colour's saturation.
                lblStatusColour.BackColor = ColorFromAhsb(c1.A, c1.GetHue(), CSng(satc * IIf(prog < 3, 0, prog - 3) / 7), c1.GetBrightness)
            Case 11
                If regOK Then
                    c1 = Drawing.Color.LimeGreen
                Else
                    c1 = Drawing.Color.Red
                End If
                lblStatusColour.BackColor = c1
            Case 100
                lblStatus01.Text = wmr.registrationStatus
                lblStatus02.Text = wmr.registrationStatusDetails

                If regOK Then
                    ' A registered result that isDemoInitial reports as true still leaves
                    ' reply-code entry open, as for an unregistered one.
                    If wmr.isDemoInitial(False) Then
                        tbxReplyCode.Enabled = True
                        btnRegister.Enabled = True
                        btnUnregister.Enabled = False
                    Else
                        tbxReplyCode.Enabled = False
                        btnRegister.Enabled = False
                        btnUnregister.Enabled = True
                    End If
                Else
                    tbxReplyCode.Enabled = True
                    btnRegister.Enabled = True
                    btnUnregister.Enabled = False
                End If
                btnRegister.Visible = True
                btnUnregister.Visible = True
        End Select
    End Sub

    Private Sub CheckRegistration(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim regOK As Boolean = False
        Dim testVar As Integer = 0

        Dim sw As New Stopwatch

        Try
            ' Rnd returns values in [0, 1), so testVar is 1 to 5; it is 0 only if this block
            ' throws.
            Randomize()
            testVar = CInt(Math.Floor(5 * Rnd())) + 1
        Catch ex As Exception
            testVar = 0
        End Try

        Try
            Call sw.Start()
            ' The property name for the random key is resolved through wmr and read late-bound.
            ' Any exception counts as unregistered.
            regOK = regOK Or CallByName(wmr, wmr.registrationPropertyName(CStr(testVar)), CallType.Get)
        Catch ex As Exception
            regOK = False
        End Try

        Call sw.Stop()
        ' A read that takes more than five seconds is treated as unregistered.
        If sw.ElapsedMilliseconds > 5000 Then
            regOK = False
        End If

        ' Eleven steps with 100 ms pauses give roughly 1.1 s of animation before the final colour.
        For i As Integer = 0 To 10
            sender.reportprogress(i, regOK)
            Threading.Thread.Sleep(100)
        Next

        sender.reportprogress(11, regOK)

        sender.reportprogress(100, regOK)
    End Sub

    Private Sub CBT_Register_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        ' On success a fresh check updates the display. On failure a new request code replaces the
        ' shown one.
        If wmr.register(tbxReplyCode.Text) Then
            Call reRun()
        Else
            MsgBox("Registrierung fehlgeschlagen", MsgBoxStyle.OkOnly)
            tbxLicence.Text = wmr.requestCode(True)
        End If
    End Sub

    ''' <summary>
    ''' Converts alpha, hue (0 to 360), saturation and lightness (0 to 1) into RGB and throws for
    ''' out-of-range input. For example, h = 90, s = 1, b = 0.5 gives fMax 1, fMin 0, sextant 1,
    ''' fMid 0.5 and the colour (128, 255, 0).
    ''' </summary>
    Private Function ColorFromAhsb(ByVal a As Integer, ByVal h As Single,
                                   ByVal s As Single, ByVal b As Single) As System.Drawing.Color
        If 0 > a Or 255 < a Then
            Throw New ArgumentOutOfRangeException( _
            "a", a, "invalid alpha value")
        End If
        If 0.0 > h Or 360.0F < h Then
            Throw New ArgumentOutOfRangeException( _
            "h", h, "invalid hue value")
        End If
        If 0.0F > s Or 1.0F < s Then
            Throw New ArgumentOutOfRangeException( _
            "s", s, "invalid saturation value")
        End If
        If 0.0F > b Or 1.0F < b Then
            Throw New ArgumentOutOfRangeException( _
            "b", b, "invalid brightness")
        End If

        ' With no saturation, every channel is the lightness scaled to 0 to 255, giving a grey.
        If 0.0F = s Then
            Return Drawing.Color.FromArgb(a, Convert.ToInt32(b * 255), Convert.ToInt32(b * 255), Convert.ToInt32(b * 255))
        End If

        Dim fMax, fMid, fMin As Single
        Dim iSextant As Integer
        Dim iMax, iMid, iMin As Integer

        ' These are the channel maxima and minima of the HSL model. The spread between them is
        ' widest at b = 0.5.
        If 0.5 < b Then
            fMax = b - (b * s) + s
            fMin = b + (b * s) - s
        Else
            fMax = b + (b * s)
            fMin = b - (b * s)
        End If

        iSextant = CInt(Math.Floor(h / 60.0F))
        If 300.0F <= h Then
            h -= 360.0F
        End If
        h /= 60.0
        ' h becomes a signed offset within its sextant. Odd sextants use it negated, so fMid
        ' always lies between fMin and fMax.
        h -= 2.0 * Math.Floor(((iSextant + 1.0) Mod 6.0) / 2.0)
        If 0 = iSextant Mod 2 Then
            fMid = h * (fMax - fMin) + fMin
        Else
            fMid = fMin - h * (fMax - fMin)
        End If

        iMax = Convert.ToInt32(fMax * 255)
        iMid = Convert.ToInt32(fMid * 255)
        iMin = Convert.ToInt32(fMin * 255)

        ' h = 360 gives sextant 6, which falls into Case Else with fMid = fMin, the same red as h
        ' = 0.
        Select Case iSextant
            Case 1
                Return Drawing.Color.FromArgb(a, iMid, iMax, iMin)
            Case 2
                Return Drawing.Color.FromArgb(a, iMin, iMax, iMid)
            Case 3
                Return Drawing.Color.FromArgb(a, iMin, iMid, iMax)
            Case 4
                Return Drawing.Color.FromArgb(a, iMid, iMin, iMax)
            Case 5
                Return Drawing.Color.FromArgb(a, iMax, iMin, iMid)
            Case Else
                Return Drawing.Color.FromArgb(a, iMax, iMid, iMin)
        End Select
    End Function

    Private Sub PictureBox2_DoubleClick(sender As Object, e As EventArgs) Handles PictureBox2.DoubleClick
        ' Ctrl+double-click shows wmr's info message, and a plain double-click runs the check
        ' again.
        If My.Computer.Keyboard.CtrlKeyDown Then
            wmr.showInfoMsg()
        Else
            Call reRun()
        End If
    End Sub

    Private Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click
        wmr.sendRequestMail("")
    End Sub

    Private Sub btnWWW_Click(sender As Object, e As EventArgs) Handles btnWWW.Click
        Try
            Me.Cursor = Cursors.AppStarting
            wmr.openURL()
        Catch ex As Exception
            ' If the browser cannot be opened, the URL is put on the clipboard so the user can
            ' paste it. Finally restores the cursor on either path.
            Clipboard.SetText(wmr.getURL)
            MsgBox("Problem opening Web-Browser. URL copied to cliboard:" & vbCrLf & wmr.getURL, MsgBoxStyle.Critical, "Error")
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnUnregister.Click
        ' The display is refreshed only when unRegister returns True.
        If wmr.unRegister Then
            Call reRun()
        End If
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        ' Shows the label's font description in a message box.
        MsgBox(Label1.Font.ToString)
    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click
        MsgBox(Label6.Font.ToString)
    End Sub
End Class
