Imports System.IO
Imports System.Reflection

' The tests share the registration folder, the licence settings file and the forms.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests that use the registration folder: the files that c_WMReg and its dialogs read
''' and write are kept aside before each test and put back after it.
''' </summary>
Public MustInherit Class StoreTest
    Implements IDisposable

    Protected Const RegFolder As String = "/AlveNo"
    Protected Shared ReadOnly StoreFile As String = Path.Combine(RegFolder, "netReg.xml")
    Protected Shared ReadOnly SettingsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AlveNo", "LanreTro", "WMSecSettings.txt")
    Private Shared ReadOnly files As String() = {
        StoreFile, Path.Combine(RegFolder, "register.ini"), Path.Combine(RegFolder, "wwwReg.inf"),
        Path.Combine(RegFolder, "networkLicence.xml"), Path.Combine(RegFolder, "fileList.txt"), SettingsFile,
        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "svrReg.inf")}
    Private ReadOnly kept As New Dictionary(Of String, Byte())

    Protected Sub New()
        Directory.CreateDirectory(RegFolder)
        For Each f In files
            If File.Exists(f) Then
                kept(f) = File.ReadAllBytes(f)
                File.Delete(f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In files
            File.Delete(f)
            If kept.ContainsKey(f) Then File.WriteAllBytes(f, kept(f))
        Next
    End Sub

    ''' <summary>
    ''' The component as a host makes it.
    ''' </summary>
    Protected Shared Function NewReg(Optional appId As String = Nothing) As Object
        Dim wmr As Object = CreateObject("LanreTro.c_wmReg")
        If appId IsNot Nothing Then wmr.appId = appId
        Return wmr
    End Function

    ''' <summary>
    ''' Writes the store with the given application entries, as c_WMReg keeps them.
    ''' </summary>
    Protected Shared Sub WriteStore(applications As String)
        File.WriteAllText(StoreFile, "<AlveNo>" & applications & "</AlveNo>")
    End Sub

    Protected Shared Function StoredValue(appId As String, name As String) As String
        Dim doc = XDocument.Load(StoreFile)
        Return doc.Descendants("Application").Single(Function(a) a.@ID = appId).Element(name).Value
    End Function
End Class

''' <summary>
''' Answers the modal dialogs that a call opens: a WinForms timer hands the newest open form to the
''' next step until that step returns True, and keeps that form's texts.
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Private WithEvents timer As New Timer With {.Interval = 100}
    Private ReadOnly steps As Queue(Of Func(Of Form, Boolean))
    Public ReadOnly Texts As New List(Of String)

    Public Sub New(ParamArray steps() As Func(Of Form, Boolean))
        Me.steps = New Queue(Of Func(Of Form, Boolean))(steps)
        timer.Start()
    End Sub

    Public ReadOnly Property Done As Boolean
        Get
            Return steps.Count = 0
        End Get
    End Property

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim top = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
        If top Is Nothing OrElse steps.Count = 0 OrElse top Is pressing Then Return
        Dim text = TextOf(top)
        If steps.Peek()(top) Then
            steps.Dequeue()
            Texts.Add(text)
        End If
    End Sub

    ''' <summary>
    ''' The caption, a message box's message and the texts of all visible controls.
    ''' </summary>
    Public Shared Function TextOf(c As Control) As String
        Dim message = c.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim s = c.Text & If(message Is Nothing, "", vbLf & message.GetValue(c))
        For Each child As Control In c.Controls
            If child.Visible Then s &= vbLf & TextOf(child)
        Next
        Return s
    End Function

    Public Shared Function Find(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True).FirstOrDefault(), T)
    End Function

    ''' <summary>
    ''' Clicks the visible, enabled button with that text once the message loop runs again.
    ''' </summary>
    Public Shared Function Click(buttonText As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim b = Buttons(f).FirstOrDefault(Function(x) x.Text = buttonText AndAlso x.Visible AndAlso x.Enabled)
                   If b Is Nothing Then Return False
                   Press(f, b)
                   Return True
               End Function
    End Function

    Private Shared pressing As Form

    ''' <summary>
    ''' Posts the click again until the button takes it, as PerformClick drops a click that comes too
    ''' early; until then the form gets no next step, so that no step is spent on a closing form.
    ''' </summary>
    Private Shared Sub Press(f As Form, b As Button)
        pressing = f
        f.BeginInvoke(New Action(Sub()
                                     If f.Visible AndAlso Not b.CanSelect Then Press(f, b) : Return
                                     pressing = Nothing
                                     b.PerformClick()
                                 End Sub))
    End Sub

    Private Shared Function Buttons(c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button)().Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf Buttons))
    End Function

    Public Shared Function CloseWhen(ready As Func(Of Form, Boolean)) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not ready(f) Then Return False
                   f.BeginInvoke(New Action(AddressOf f.Close))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' True once the registration dialog has finished its check and shows the unregistered state.
    ''' </summary>
    Public Shared Function RegistrationChecked(f As Form) As Boolean
        Return TypeOf f Is AlveNo.Secure.frm_Registration AndAlso
               Find(Of Label)(f, "lblStatusColour").BackColor = Drawing.Color.Red AndAlso
               Find(Of Button)(f, "btnRegister").Visible
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
