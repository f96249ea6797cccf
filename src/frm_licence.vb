' Shows a licence text and records whether the user accepted it, keyed by where the text came from
' and by its replacement values. Load reads the settings file from the application data folder
' into a dictionary. It then takes the text from a named resource, a file or the default resource,
' fills numbered placeholders, and restores the checkbox from the dictionary. If acceptance was
' already stored, Shown starts a background worker that counts three seconds down on the OK button
' and then closes the form with OK; unchecking the box cancels it. Every checkbox change updates
' the dictionary, and FormClosing writes it back as one encoded line.
Imports System.Windows.Forms
Imports System.Text.Encoding
Imports System.IO

Public Class frm_licence


    ''' <summary>
    ''' Countdown length before an already accepted form closes itself; DoWork also divides by it to
    ''' get the percent value.
    ''' </summary>
    Private Const WAITTIME_MS As Long = 3000
    Private Const DEFAULT_LICENCE_RESSOURCE = "LIC_WM"
    Private Const WMSEC_SETTINGS_FILENAME As String = "WMSecSettings.txt"
    Private WithEvents bw As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Measures the countdown; started in DoWork and stopped in RunWorkerCompleted.
    ''' </summary>
    Dim sw As New Stopwatch

    ''' <summary>
    ''' A separator inside a key or value is stored as CHARPREFIX, its character code and CHARSUFFIX
    ''' (a comma becomes \char(44)), so the two separators below stay unambiguous in the settings
    ''' line.
    ''' </summary>
    Const CHARPREFIX As String = "\char("
    Const CHARSUFFIX As String = ")"
    Const KEYVALUE_SEPARATOR As String = ","
    Const ENTRY_SEPARATOR As String = ";"
    Public curLang As String
    Public licenceFileName As String
    Public licenceResourceName As String
    '
    Private p_replacements() As String
    Private p_sourceName As String
    Public textBoxAutoscroll As Boolean
    Private myDictionary As Dictionary(Of String, String)

    ''' <summary>
    ''' Replaces any existing replacement array with a one-element array; Nothing is ignored and
    ''' keeps the previous values.
    ''' </summary>
    Public WriteOnly Property replacement() As String
        Set(replacement As String)
            If Not IsNothing(replacement) Then
                'add replacement value to array -> but we have no array initialized - so we only have 1 entry
                ReDim p_replacements(0)
                p_replacements(0) = replacement
            End If
        End Set
    End Property
    Public Property replacements() As String()
        Get
            Return p_replacements
        End Get
        Set(replacements As String())
            p_replacements = replacements
        End Set
    End Property

    Public Property user As String
        Get
            Return Me.lblUser.Text
        End Get
        Set(value As String)
            Me.lblUser.Text = value
        End Set
    End Property

    Public Property appId As String
        Get
            Return Me.lblAppId.Text
        End Get
        Set(value As String)
            Me.lblAppId.Text = value
        End Set
    End Property

    ''' <summary>
    ''' However the form is closed, the result follows the checkbox, and the dictionary holding this
    ''' text's acceptance state is saved on every close.
    ''' </summary>
    Private Sub frm_licence_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.cbxAcceptTerms.Checked Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        'save "Accepted" option to settings file
        saveString(dictionaryToString(myDictionary))
    End Sub

    Private Sub frm_licence_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        user = userName()
        'set localized system strings from locale class
        btnOK.Text = WindowsLocaleStrings.getLocaleSystemString(WindowsLocaleStrings.SystemStringId.OK, btnOK.Text)
        btnCancel.Text = WindowsLocaleStrings.getLocaleSystemString(WindowsLocaleStrings.SystemStringId.Cancel, btnCancel.Text)
        'zeit ist da, um bis zum Ablauf zu warten
        bw.WorkerReportsProgress = True
        bw.WorkerSupportsCancellation = True

        ' Loaded before the checkbox is restored below, because setting Checked fires
        ' CheckedChanged, which writes into this dictionary.
        myDictionary = stringToDictionary(loadString)
        Try
            If Not IsNothing(licenceResourceName) Then
                ' The two numeric names are mapped to resource names; any other value is used
                ' directly as a resource name.
                If licenceResourceName = "102" Then
                    licenceResourceName = "LIC_Replace"
                End If
                If licenceResourceName = "103" Then
                    licenceResourceName = "LIC_WM"
                End If
                ' ResourceManager.GetObject returns Nothing for an unknown name, which leaves the
                ' text box empty instead of raising; the key still uses the given name.
                TextBox1.Text = My.Resources.ResourceManager.GetObject(licenceResourceName)
                p_sourceName = "RES_" & licenceResourceName
            ElseIf Not IsNothing(licenceFileName) Then
                'either file or resource content
                If File.Exists(licenceFileName) Then
                    Using sr As StreamReader = New StreamReader(licenceFileName, System.Text.Encoding.Default)
                        'read complete text
                        TextBox1.Text = sr.ReadToEnd()
                        'start at top of selection
                        TextBox1.SelectionStart = 0
                        TextBox1.SelectionLength = 0
                    End Using
                End If
                ' If the file does not exist, the text stays empty, and acceptance is still kept
                ' under the file's name.
                p_sourceName = "FILE_" & licenceFileName
            Else
                'default resource
                TextBox1.Text = My.Resources.ResourceManager.GetObject(DEFAULT_LICENCE_RESSOURCE)
                ' This key differs from the "RES_LIC_WM" key produced when LIC_WM is asked for by
                ' name, so acceptance stored under one is not found under the other.
                p_sourceName = "RES_LIC_WM.txt"
            End If
        Catch ex As Exception
            ' Any failure while choosing or reading the source falls back to the default resource
            ' and its key.
            TextBox1.Text = My.Resources.ResourceManager.GetObject(DEFAULT_LICENCE_RESSOURCE)
            p_sourceName = "RES_LIC_WM.txt"
        End Try
        If Not IsNothing(replacements) AndAlso replacements.Count() > 0 And TextBox1.Text.Contains("{") Then
            'replace placeholders with replacement values: i.e. if in text "{0}" is defined, replace with 1st index value in replacements
            Dim i As Integer = 0
            For Each repVal In replacements
                ' Builds "{0}", "{1}" and so on from the index, so the text "Licensed to {0}" with
                ' replacements {"X"} becomes "Licensed to X".
                TextBox1.Text = Replace(TextBox1.Text, String.Format("{{{0}}}", i), repVal)
                i += 1
            Next
        End If

        'load licence status
        Try
            If myDictionary.ContainsKey(currentKeyName) Then
                ' The stored value is the string "True" or "False" and is converted back to
                ' Boolean here; a value that cannot be converted throws and is ignored, leaving
                ' the box unchecked.
                cbxAcceptTerms.Checked = myDictionary(currentKeyName)
            End If
        Catch ex As Exception
            'do nothing
        End Try
        
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the modal form; without acceptance the form stays open and the
    ''' checkbox is flagged.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        If Me.cbxAcceptTerms.Checked Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.ErrorProvider1.SetError(Me.cbxAcceptTerms, ml("disclacceptpl", "Bitte akzeptieren Sie die Lizenzbedingungen"))
        End If
    End Sub

    Private Function ml(ByVal key As String, ByVal defaultValue As String) As String
        Dim myml As String = defaultValue
        Return myml
    End Function

    ''' <summary>
    ''' Records the state under the current key as "True" or "False"; the dictionary is created if
    ''' this handler runs before Load has filled it.
    ''' </summary>
    Private Sub cbxAcceptTerms_CheckedChanged(sender As Object, e As System.EventArgs) Handles cbxAcceptTerms.CheckedChanged
        If myDictionary Is Nothing Then
            myDictionary = New Dictionary(Of String, String)
        End If
        If myDictionary.ContainsKey(currentKeyName) Then
            myDictionary(currentKeyName) = cbxAcceptTerms.Checked
        Else
            myDictionary.Add(currentKeyName, cbxAcceptTerms.Checked)
        End If
        If cbxAcceptTerms.Checked Then
            Me.ErrorProvider1.Clear()
            'remove cancel button
            btnCancel.Visible = False
        Else
            'zeige cancel button
            btnCancel.Visible = True
            ' Stops a running countdown: DoWork sees the pending cancel and reports 0, which hides
            ' the progress bar.
            bw.CancelAsync()
        End If
       
    End Sub

    ''' <summary>
    ''' The countdown runs only when Load restored acceptance from the settings file, that is, for a
    ''' text the user accepted before.
    ''' </summary>
    Private Sub frm_licence_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        If cbxAcceptTerms.Checked Then
            'start timer
            bw.RunWorkerAsync()
        End If
    End Sub

    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        sw.Start()
        Do
            ' On cancel, reports 0 with the localized OK text, so ProgressChanged hides the bar
            ' and restores the button caption; the worker then ends normally, not as cancelled.
            If bw.CancellationPending Then
                bw.ReportProgress(0, WindowsLocaleStrings.getLocaleSystemString(WindowsLocaleStrings.SystemStringId.OK, btnOK.Text))
                Return
            Else
                System.Threading.Thread.Sleep(490)
                ' At 490 ms elapsed, the percent is 490/3000*100 = 16.3, passed on as 16, and the
                ' seconds left are Round(2.51 + 1) = 4, which is shown on the OK button; near 2940
                ' ms the button shows 1.
                bw.ReportProgress(Math.Min(100, sw.ElapsedMilliseconds / WAITTIME_MS * 100.0), Math.Round(((WAITTIME_MS - sw.ElapsedMilliseconds) / 1000) + 1, 0).ToString())
            End If
        Loop Until sw.ElapsedMilliseconds >= WAITTIME_MS


    End Sub

    Private Sub bw_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bw.ProgressChanged

        With Me.ProgressBar1
            ' Zero comes only from the cancel path, because the first normal report follows a 490
            ' ms sleep and is already about 16.
            If e.ProgressPercentage = 0 Then

                'timer deactivated
                'hide progressbar
                If .Visible Then
                    .Visible = False
                End If
                .Value = 0
            Else
                'scale the percent value to the Maximum property
                If Not .Visible Then
                    .Visible = True
                End If
                ' Maps the 0 to 100 percent onto the bar's Maximum, so 50 with a Maximum of 200
                ' gives 100.
                .Value = e.ProgressPercentage / 100.0 * .Maximum
            End If
        End With
        'remaining seconds as text to ok button
        btnOK.Text = e.UserState
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        'waiting is over
        sw.Stop()
        ' This handler also runs after a cancel, but cancel only happens when the box is
        ' unchecked, so the form then stays open.
        If cbxAcceptTerms.Checked Then
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Cancel is visible only while the box is unchecked, so this normally gives Cancel; setting
    ''' DialogResult closes the modal form.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        If cbxAcceptTerms.Checked Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If

    End Sub

    Private Function userName() As String
        Return System.Environment.UserName
    End Function

    ''' <summary>
    ''' The source name plus all replacement values joined without a separator: "RES_LIC_Replace"
    ''' with {"A","B"} gives "RES_LIC_ReplaceAB", so each text and each set of values is accepted
    ''' separately.
    ''' </summary>
    Private ReadOnly Property currentKeyName() As String
        Get
            Dim replString As String = String.Empty
            replString = p_sourceName
            If Not IsNothing(p_replacements) AndAlso p_replacements.Count() > 0 Then
                replString = replString + Join(p_replacements, "")
            End If
            Return replString
        End Get
    End Property

    ''' <summary>
    ''' Joins the encoded key,value pairs with ';'; a missing dictionary gives an empty string.
    ''' </summary>
    Private Function dictionaryToString(ByVal dict As Dictionary(Of String, String)) As String
        Dim retVal As String = ""
        If dict Is Nothing Then
            'error
            retVal = String.Empty
        Else
            For Each key As String In dict.Keys
                If retVal <> "" Then
                    retVal += ENTRY_SEPARATOR
                End If
                retVal += encodeSeparators(key) + KEYVALUE_SEPARATOR + encodeSeparators(dict(key))
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Entries that do not split into exactly two parts or that have an empty key are skipped; for
    ''' a duplicate key the first entry wins, because Add throws and the error is swallowed.
    ''' </summary>
    Private Function stringToDictionary(ByVal myString As String) As Dictionary(Of String, String)
        Dim retVal As New Dictionary(Of String, String)
        Dim allEntries() As String = Split(myString, ENTRY_SEPARATOR)
        For Each curEntry In allEntries
            If curEntry <> "" Then
                Dim keyValPair() As String = Split(curEntry, KEYVALUE_SEPARATOR)
                If keyValPair.Count() = 2 AndAlso keyValPair(0) <> "" Then
                    Try
                        retVal.Add(decodeSeparators(keyValPair(0)), decodeSeparators(keyValPair(1)))
                    Catch ex As Exception
                        'do nothing, key already exists ... 
                    End Try
                End If
            End If
        Next
        Return retVal
    End Function

    Private Function encodeSeparators(ByVal stringToEncode As String) As String
        Dim lstSep As New List(Of String)
        lstSep.Add(KEYVALUE_SEPARATOR)
        lstSep.Add(ENTRY_SEPARATOR)
        encodeSeparators = stringToEncode
        For Each sep In lstSep
            ' Asc gives 44 for ',' and 59 for ';', so "a,b" becomes "a\char(44)b".
            encodeSeparators = Replace(encodeSeparators, sep, CHARPREFIX & Asc(sep) & CHARSUFFIX)
        Next
    End Function

    ''' <summary>
    ''' Reverses encodeSeparators: finds each CHARPREFIX, reads the number up to the next
    ''' CHARSUFFIX, removes the whole token and inserts that character in its place.
    ''' </summary>
    Private Function decodeSeparators(ByVal stringToDecode As String) As String
        decodeSeparators = stringToDecode
        Dim pos As Integer = 0
        Dim i As Integer
        Dim curCharVal As Integer
        Do
            ' The search restarts just after the character inserted last time, so that character
            ' is never scanned again.
            pos = InStr(pos + 1, decodeSeparators, CHARPREFIX)
            If pos > 0 Then
                i = InStr(pos, decodeSeparators, CHARSUFFIX)
                ' For "a\char(44)b", pos is 2 and i is 10, so the substring starts at index 7 with
                ' length 2, giving "44"; Remove(1, 9) then drops the token and Insert puts ','
                ' back, giving "a,b".
                Dim curValueStr As String = decodeSeparators.Substring(pos + Len(CHARPREFIX) - 1, i - Len(CHARSUFFIX) - pos - Len(CHARPREFIX) + 1)
                decodeSeparators = decodeSeparators.Remove(pos - 1, i - pos + 1)
                Try
                    ' A non-numeric code becomes 95, so a malformed token still yields one
                    ' character.
                    If IsNumeric(curValueStr) Then
                        curCharVal = CInt(curValueStr)
                    Else
                        'for internal error handling
                        curCharVal = 95  '"_"
                    End If
                Catch ex As Exception
                    'Bug 139
                End Try
                decodeSeparators = decodeSeparators.Insert(pos - 1, Chr(curCharVal))
            End If
        Loop While pos <> 0
    End Function

    ''' <summary>
    ''' Overwrites the settings file with one line and returns True or False; any failure is
    ''' swallowed.
    ''' </summary>
    Private Function saveString(ByVal myData As String)
        Try
            Dim path As String = IO.Path.Combine(getAppDataPath, WMSEC_SETTINGS_FILENAME)
            Using writer As New IO.StreamWriter(path)
                writer.WriteLine(myData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tries the roaming application data folder, then the local one, then the APPDATA variable; an
    ''' unset variable gives Nothing, which also compares equal to "" below.
    ''' </summary>
    Private Function getAppDataPath() As String
        Dim retVal As String
        Try
            'application Data
            retVal = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        Catch ex As Exception
            retVal = ""
        End Try
        If retVal = "" Then
            'try localApplicationData
            Try
                retVal = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
            Catch ex As Exception
                retVal = ""
            End Try
        End If
        If retVal = "" Then
            Try
                'APPDATA environment variable
                retVal = System.Environment.GetEnvironmentVariable("APPDATA")
            Catch ex As Exception
                retVal = ""
            End Try
        End If
        ' The folder is created if it is missing so the writer can open the file; with no base
        ' path, "" is returned and callers end up with a bare file name relative to the current
        ' directory.
        If retVal <> "" Then
            retVal = IO.Path.Combine(retVal, "AlveNo")
            retVal = IO.Path.Combine(retVal, "LanreTro")
            IO.Directory.CreateDirectory(retVal)
            Return retVal
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns only the first line, matching the single line saveString writes; a missing or
    ''' unreadable file gives "" and so an empty dictionary.
    ''' </summary>
    Private Function loadString() As String
        'read the settings file in the application data directory
        Try
            Dim path As String = IO.Path.Combine(getAppDataPath, WMSEC_SETTINGS_FILENAME)
            Dim text As String = ""
            Try
                'Reads first line
                Using reader As New IO.StreamReader(path)
                    text = reader.ReadLine()
                End Using
            Catch ex As Exception

            End Try
            Return text
        Catch ex As Exception

        End Try
        Return ""
    End Function

End Class
