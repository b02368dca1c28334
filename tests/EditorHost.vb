Imports System.Reflection

''' <summary>
''' Lays out a copy of the stand-in install under a registry entry of its own and docks a real
''' MsDatEditor in a shown form, as the start does. It also types on the editor, raises the
''' form's Activated and Deactivate events, answers message boxes and hands other dialogs on.
''' </summary>
Public NotInheritable Class EditorHost
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "debugeditor-tests-" & Diagnostics.Process.GetCurrentProcess().Id)
    Private Shared ReadOnly WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)

    Shared Sub New()
        ' Mono reads both on first use: HKLM and the settings files stay inside Root.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
    End Sub

    Public ReadOnly Version As String = Guid.NewGuid().ToString("N")
    Public ReadOnly DatPath As String
    Public ReadOnly Form As New HostForm
    Public ReadOnly Editor As New MsDatEditor
    ''' <summary>Each message box is closed with Answer, so no test hangs; Answered gets its caption.</summary>
    Public Answer As DialogResult = DialogResult.No
    Public ReadOnly Answered As New List(Of String)
    ''' <summary>Called on each tick with each open dialog that is no message box.</summary>
    Public DialogHandler As Action(Of Form)
    Private WithEvents mAnswerTmr As New Timer With {.Interval = 50}

    Public Sub New(Optional ByVal withFile As Boolean = True)
        Dim install As String = Path.Combine(Root, Version)
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/VisualStudio"))
        For Each f As String In Directory.GetFiles(stubs, "*", SearchOption.AllDirectories)
            Dim target As String = install & f.Substring(stubs.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        DatPath = Path.Combine(install, "Common7/Packages/Debugger/mcee_cs.dat")
        If Not withFile Then File.Delete(DatPath)
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\VisualStudio\" & Version)
            key.SetValue("InstallDir", Path.Combine(install, "Common7/IDE/"))
        End Using
        Editor.Dock = DockStyle.Fill
        Form.Controls.Add(Editor)
        Form.Show()
        mAnswerTmr.Start()
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    Public Function Ctl(Of T As Control)(ByVal name As String) As T
        Return Find(Of T)(Editor, name)
    End Function

    Public ReadOnly Property Text() As RichTextBox
        Get
            Return Ctl(Of RichTextBox)("editor")
        End Get
    End Property

    Public Function IsBold(ByVal word As String) As Boolean
        Text.Select(Text.Text.IndexOf(word), word.Length)
        Return Text.SelectionFont.Bold
    End Function

    ''' <summary>Where RefreshUI looks for this version's settings: two folders above UserAppDataPath.</summary>
    Public ReadOnly Property SettingsPath() As String
        Get
            Return Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(Application.UserAppDataPath)), "msdatsettings" & Version & ".xml")
        End Get
    End Property

    Public Sub WriteSettings(ByVal ParamArray assemblyPaths As String())
        Dim settings As New MsDatSettings
        settings.AssemblyPaths.AddRange(assemblyPaths)
        Using s As Stream = File.Create(SettingsPath)
            Dim xs As New Xml.Serialization.XmlSerializer(GetType(MsDatSettings))
            xs.Serialize(s, settings)
        End Using
    End Sub

    ''' <summary>The editor's pop-up list while it is open, else Nothing.</summary>
    Public Shared Function OpenList() As ListBox
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If TypeOf f Is Browser AndAlso Not f.IsDisposed Then Return DirectCast(f.Controls("listBox"), ListBox)
        Next
        Return Nothing
    End Function

    Public Shared Sub Pump(Optional ByVal ms As Integer = 0)
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While Date.Now < until
    End Sub

    Private Sub mAnswerTmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mAnswerTmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Visible OrElse Not f.Modal Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Answered.Add(f.Text)
                f.DialogResult = Answer
            ElseIf DialogHandler IsNot Nothing Then
                DialogHandler(f)
            End If
        Next
    End Sub

    ''' <summary>Types text at the caret through the editor's own key messages.</summary>
    Public Sub Type(ByVal chars As String)
        For Each ch As Char In chars
            Dim code As Keys = CType(AscW(Char.ToUpper(ch)), Keys)
            Select Case ch
                Case "."c, ">"c : code = Keys.OemPeriod
                Case "<"c : code = Keys.Oemcomma
                Case "="c : code = Keys.Oemplus
            End Select
            ' Capitals, "<", ">" and "_" need Shift on a US keyboard.
            If Char.IsUpper(ch) OrElse "<>_".IndexOf(ch) >= 0 Then
                RaiseKeyDown(code Or Keys.Shift)
            Else
                Send(&H100, code)
            End If
            Send(&H102, AscW(ch))
            Send(&H101, code)
        Next
    End Sub

    Public Sub Press(ByVal key As Keys)
        Send(&H100, key)
        Send(&H101, key)
    End Sub

    Public Sub CtrlSpace()
        RaiseKeyDown(Keys.Space Or Keys.Control)
        Send(&H102, 32)
    End Sub

    ''' <summary>X holds no Ctrl or Shift key here, so a key-down with them is raised directly.</summary>
    Private Sub RaiseKeyDown(ByVal keyData As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Text, New Object() {New KeyEventArgs(keyData)})
    End Sub

    Private Sub Send(ByVal msg As Integer, ByVal wParam As Integer)
        WndProc.Invoke(Text, New Object() {Message.Create(Text.Handle, msg, New IntPtr(wParam), IntPtr.Zero)})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mAnswerTmr.Dispose()
        ' The host form, and a list left open by a failed test.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
        Pump()
    End Sub
End Class

''' <summary>A form whose Activated and Deactivate events a test can raise, as the window manager would.</summary>
Public Class HostForm
    Inherits Form

    Public Sub RaiseDeactivate()
        OnDeactivate(EventArgs.Empty)
    End Sub

    Public Sub RaiseActivated()
        OnActivated(EventArgs.Empty)
    End Sub
End Class
