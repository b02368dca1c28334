' Edits a plain-text data file found from an install directory read from the registry, colouring
' lines of the form <Class>=…<Expression> and offering a pop-up completion list of known types and
' their members. RefreshUI has to run first: it saves the previous settings, loads the XML
' settings for the given version, rebuilds the type collection and then calls LoadFile, which
' reads the file, starts the file watcher and colours every line. Key events drive completion:
' KeyDown handles Ctrl+Space and list navigation, KeyPress handles '.', '<', '>' and typed
' letters, and the list's Closing handler writes the chosen word back. The fields mBrowser,
' mBrowserMode, mChanged and mReload are shared by these handlers, and a file change seen while
' the parent form is inactive is held in mReload until the form is activated again.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Reflection

Public Class MsDatEditor
    ''' <summary>
    ''' The completion list window. It is Nothing whenever no list is open, and browser_Closing
    ''' resets it, so "is Nothing" checks throughout mean "no list showing".
    ''' </summary>
    Private WithEvents mBrowser As Browser

    ''' <summary>
    ''' Given a window handle, this stops that window from repainting; given IntPtr.Zero, it allows
    ''' repainting again. Every call here is paired with a release in a Finally block.
    ''' </summary>
    Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As IntPtr) As Integer

    ''' <summary>
    ''' Matches optional leading space, then a dotted name in angle brackets (group Class), then
    ''' optional runs of '=' followed by any text and bracketed dotted names (group Expression, one
    ''' capture per name). For example, "&lt;System.Drawing.Point&gt;=x=&lt;X&gt; y=&lt;Y&gt;" gives
    ''' Class "System.Drawing.Point" and the Expression captures "X" and "Y".
    ''' </summary>
    Private rx As New Regex("^\s*<(?<Class>(\w+\.)*\w+)>\s*(=+([^<]*<(?<Expression>(?<=<)(\w+\.)*\w+)>)*)*", RegexOptions.Compiled + RegexOptions.IgnorePatternWhitespace + RegexOptions.IgnoreCase + RegexOptions.Singleline)
    ''' <summary>
    ''' The known types used for colouring and completion. RefreshUI and the assemblies dialog
    ''' replace it with mSettings.RetrieveTypes.
    ''' </summary>
    Private types As New TypeCollection
    ''' <summary>
    ''' Set by KeyDown for Ctrl+Space so that the KeyPress which follows swallows the space
    ''' character instead of inserting it.
    ''' </summary>
    Private ctrlSpace As Boolean
    Private mSelectionStart As Integer
    ''' <summary>
    ''' Selects what browser_Closing inserts: a full class name, or a member name placed after the
    ''' last period.
    ''' </summary>
    Private mBrowserMode As BrowserMode
    Private mVsPath As String
    Private mSettings As MsDatSettings
    ''' <summary>
    ''' Write it only through Changed, so the "changed" label stays in step with it.
    ''' </summary>
    Private mChanged As Boolean
    Private mFilePath As String
    ''' <summary>
    ''' Set when the file changes while the parent form is inactive, and acted on in
    ''' ParentForm_OnActivated.
    ''' </summary>
    Private mReload As Boolean
    Private mParentActive As Boolean
    Private mRecursion As Boolean ' To prevent recursion if error occurs
    ''' <summary>
    ''' While true, Save does nothing and the save button is disabled.
    ''' </summary>
    Private mFailedToLoad As Boolean
    Private mSettingsPath As String

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Splits the per-user application data path and joins all but its last two segments. For
    ''' example, "C:\a\b\c\d" becomes "C:\a\b".
    ''' </summary>
    Private ReadOnly Property UserAppDataPathWOVersion() As String
        Get
            Dim parts As String() = Application.UserAppDataPath.Split(Path.DirectorySeparatorChar)
            Return String.Join(Path.DirectorySeparatorChar, parts, 0, parts.Length - 2)
        End Get
    End Property
    Public Sub New(ByVal vsVersion As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' FileMode.Create truncates any existing file, so each call writes a full copy of mSettings to
    ''' mSettingsPath.
    ''' </summary>
    Public Sub SaveSettings()
        Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(MsDatSettings))
        Using aStream As Stream = System.IO.File.Open(mSettingsPath, FileMode.Create)
            xs.Serialize(aStream, mSettings)
        End Using
    End Sub

    ''' <summary>
    ''' The order matters. Settings are saved while mSettingsPath still names the previous version,
    ''' the watcher is stopped and pending edits are saved, and only then are the new paths computed
    ''' and the new file loaded.
    ''' </summary>
    Public Sub RefreshUI(ByVal vsVersion As String)
        Dim oldCursor As Cursor = Cursor

        Cursor = Cursors.WaitCursor
        Try
            If Not mSettings Is Nothing Then
                SaveSettings()
            End If
            ' Stops the save below from raising a reload prompt. LoadFile turns the watcher on
            ' again once a load succeeds.
            fileSystemWatcher.EnableRaisingEvents = False
            If mChanged Then
                ' PerformClick raises Click only when the button is enabled, and the button is
                ' disabled after a failed load.
                saveCmd.PerformClick()
            End If
            ' Throws when the registry key is missing. The exception leaves RefreshUI after the
            ' cursor is restored.
            mVsPath = GetVsNetPath(vsVersion)
            ' Backslashes are removed from the version so it can form part of a file name. For
            ' example, version "a\b" gives "msdatsettingsab.xml".
            mSettingsPath = UserAppDataPathWOVersion & "\msdatsettings" & vsVersion.Replace("\", "") & ".xml"
            If System.IO.File.Exists(mSettingsPath) Then
                Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(MsDatSettings))
                Dim aStream As Stream = System.IO.File.OpenRead(mSettingsPath)
                Try
                    ' If the stored XML cannot be read, the user is warned and defaults are used.
                    ' The stream is closed in either case.
                    mSettings = DirectCast(xs.Deserialize(aStream), MsDatSettings)
                Catch ex As Exception
                    MessageBox.Show(Me, "Error occured during load of settings for debug editor." & Environment.NewLine & ex.Message, _
                         "Load settings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    mSettings = New MsDatSettings
                    mSettings.InitDefaults()
                Finally
                    aStream.Close()
                End Try
            Else
                mSettings = New MsDatSettings
                mSettings.InitDefaults()
            End If
            ' Replaced before LoadFile so that FullColoring bolds names against the new type set.
            types = mSettings.RetrieveTypes
            LoadFile()
        Finally
            Cursor = oldCursor
        End Try
    End Sub
    ''' <summary>
    ''' Returns the InstallDir value under the version's registry key. The key is closed in Finally,
    ''' even when the exception is thrown.
    ''' </summary>
    Private Function GetVsNetPath(ByVal vsVersion As String) As String
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\VisualStudio\" & vsVersion, False)

        Try
            If key Is Nothing Then
                Throw New ApplicationException("Can't find VsNet registry entry (InstallDir)")
            End If
            Dim installDir As String = CStr(key.GetValue("InstallDir"))
            Return installDir
        Finally
            If Not key Is Nothing Then
                key.Close()
            End If
        End Try
    End Function
    Private Function GetFilePath() As String
        ' Path.Combine keeps the ".." segment, so the file system resolves it to a sibling of the
        ' install folder. For example, "C:\A\IDE\" leads to C:\A\Packages\Debugger\mcee_cs.dat.
        Return Path.Combine(mVsPath, "..\Packages\Debugger\mcee_cs.dat")
    End Function
    ''' <summary>
    ''' Painting is locked while the text loads and is coloured. Refresh and assemblies are enabled
    ''' before the load is tried, so the user can retry after a failure.
    ''' </summary>
    Private Sub LoadFile()
        Dim oldCursor As Cursor = Cursor

        Cursor = Cursors.WaitCursor
        LockWindowUpdate(editor.Handle)
        refreshCmd.Enabled = True
        assembliesCmd.Enabled = True
        Try
            mFilePath = GetFilePath()
            Try
                editor.LoadFile(mFilePath, RichTextBoxStreamType.PlainText)
                mFailedToLoad = False
                saveCmd.Enabled = True
            Catch ex As Exception
                mFailedToLoad = True
                saveCmd.Enabled = False
                MessageBox.Show(Me, "Error occured during load of file mcee_cs.dat." & Environment.NewLine & ex.Message, _
                         "Save", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Exit Sub inside the outer Try still runs its Finally, so painting is unlocked
                ' and the cursor restored.
                Exit Sub
            End Try
            mReload = False
            ' Only the file's directory is set on the watcher. Turning it on here resumes change
            ' tracking after RefreshUI or Save stopped it.
            fileSystemWatcher.Path = Path.GetDirectoryName(mFilePath)
            fileSystemWatcher.EnableRaisingEvents = True
            FullColoring()
            editor.SelectionStart = 0
            editor.SelectionLength = 0
            ' Loading the text raises TextChanged, which sets the flag, so the flag is cleared
            ' last.
            Changed = False
        Finally
            LockWindowUpdate(IntPtr.Zero)
            Cursor = oldCursor
        End Try
    End Sub
    ''' <summary>
    ''' Callers treat a Nothing result as an unknown class.
    ''' </summary>
    Private Function IsKnownClass(ByVal className As String) As TypeEx
        Return types.FindExact(className)
    End Function

    ''' <summary>
    ''' Keeps a running start offset for each line as its length plus one for the line break. For
    ''' example, lines "ab" and "cde" start at 0 and 3.
    ''' </summary>
    Private Sub FullColoring()
        Dim oldCursor As Cursor = Cursor

        Cursor = Cursors.WaitCursor
        Try
            Dim start As Integer = 0
            Dim i As Integer
            For i = 0 To editor.Lines.Length - 1
                ColorLine(i, start)
                start += editor.Lines(i).Length + 1
            Next
        Finally
            Cursor = oldCursor
        End Try
    End Sub

    ''' <summary>
    ''' The class name is dark blue and bold only if it is known. Expression names are dark green
    ''' and bold only when the known class accepts them as a property. With an unknown class, tx is
    ''' Nothing and bold is False, so they stay regular.
    ''' </summary>
    Private Sub ColorLine(ByVal i As Integer, ByVal lineStartIndex As Integer)
        Dim line As String = editor.Lines(i)
        Dim m As Match = rx.Match(line)
        If m.Success Then
            Dim c As Group = m.Groups.Item("Class")
            ' Captures(0) always exists here, because a successful match requires the Class group.
            Dim tx As TypeEx = IsKnownClass(c.Captures(0).Value)
            ColorObject(lineStartIndex, c, Color.DarkBlue, Not tx Is Nothing)

            c = m.Groups.Item("Expression")
            ColorObject(lineStartIndex, c, Color.DarkGreen, False, tx)
        End If
    End Sub
    ''' <summary>
    ''' Capture indexes are relative to the line, so lineStartIndex turns them into editor
    ''' positions. The editor selection is left on the last capture, so callers that care restore
    ''' it.
    ''' </summary>
    Private Sub ColorObject(ByVal lineStartIndex As Integer, ByVal grp As Group, ByVal textColor As Color, ByVal bold As Boolean, Optional ByVal tx As TypeEx = Nothing)
        Dim actualBold As Boolean
        If grp.Success Then
            For Each c As Capture In grp.Captures
                editor.Select((c.Index + lineStartIndex), c.Length)
                If tx Is Nothing Then
                    actualBold = bold
                Else
                    actualBold = tx.IsPropertyValid(c.Value)
                End If
                editor.SelectionFont = New Font(editor.Font, If(actualBold, FontStyle.Bold, FontStyle.Regular))
                editor.SelectionColor = textColor
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets the whole line to the base font and colour, so text that no longer matches loses its
    ''' earlier styling before ColorLine runs.
    ''' </summary>
    Private Sub UndoColorLine(ByVal i As Integer, ByVal lineStartIndex As Integer)
        editor.Select(lineStartIndex, editor.Lines(i).Length)
        editor.SelectionFont = editor.Font
        editor.SelectionColor = editor.ForeColor
    End Sub

    ''' <summary>
    ''' Uses the same rule as FullColoring, line length plus one per earlier line. For example, i =
    ''' 2 with lines "ab" and "cde" gives 3 + 4 = 7.
    ''' </summary>
    Private Function GetLineStartIndex(ByVal i As Integer) As Integer
        Dim lineStartIndex As Integer = 0
        Dim j As Integer
        For j = 0 To i - 1
            lineStartIndex += editor.Lines(j).Length + 1
        Next
        Return lineStartIndex
    End Function
    ''' <summary>
    ''' Gives the known class named at the start of line i, or Nothing if the line does not match or
    ''' the class is unknown.
    ''' </summary>
    Private Function FindClass(ByVal i As Integer) As TypeEx
        Dim line As String = editor.Lines(i)
        Dim m As Match = rx.Match(line)
        If m.Success Then
            Dim c As Group = m.Groups.Item("Class")
            Return types.FindExact(c.Captures(0).Value)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans forward from the caret and then backward over letters, '_' and '.'. It returns the
    ''' word together with its absolute start and end. periodIndex is the absolute index just after
    ''' the rightmost period left of the caret, or Int32.MinValue if there is none. For example,
    ''' line "&lt;A&gt;=x=&lt;Foo.Ba" starting at 0 with the caret at 13 gives word "Foo.Ba", start
    ''' 7, end 13, periodIndex 11 and rightSide True.
    ''' </summary>
    Private Function FindWordUnderCursor(ByRef startIndex As Integer, ByRef periodIndex As Integer, ByRef endIndex As Integer, ByRef rightSide As Boolean) As String
        Dim index As Integer = editor.GetLineFromCharIndex(editor.SelectionStart)
        ' An empty text has no lines at all.
        Dim line As String = If(editor.TextLength = 0, String.Empty, editor.Lines(index))
        Dim startIdx As Integer = GetLineStartIndex(index)
        Dim absoluteStartIndex As Integer = editor.SelectionStart - startIdx
        Dim currentIndex As Integer = absoluteStartIndex
        Dim i As Integer = absoluteStartIndex - 1
        Dim ch As Char
        Dim eqSignIndex As Integer
        periodIndex = Int32.MinValue

        While currentIndex < line.Length
            ch = line(currentIndex)
            If Not ((ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse ch = "_"c OrElse ch = "."c) Then Exit While
            currentIndex += 1
        End While
        While i > 0
            ch = line(i)
            If Not ((ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse ch = "_"c OrElse ch = "."c) Then Exit While
            ' Only the first period met going backward is recorded, which is the one nearest the
            ' caret.
            If (line(i) = "."c And periodIndex < 0) Then periodIndex = i + startIdx + 1
            i -= 1
        End While
        i += 1
        eqSignIndex = line.IndexOf("="c)
        ' IndexOf finds the first '=' on the line. rightSide is true only when that '=' lies
        ' before the word's start.
        rightSide = If(eqSignIndex >= i OrElse eqSignIndex < 0, False, True)
        ' When there is no word, start and end both equal the caret and an empty string is
        ' returned.
        If (i = currentIndex) Then
            startIndex = editor.SelectionStart : endIndex = editor.SelectionStart
            Return String.Empty
        End If
        Dim word As String = line.Substring(i, currentIndex - i)
        startIndex = startIdx + i
        endIndex = startIdx + currentIndex
        Return word
    End Function

    ''' <summary>
    ''' Refills an open list with class matches for the word, but only when the caret is left of the
    ''' '='.
    ''' </summary>
    Private Sub FillBrowser()
        Dim word As String, startIndex As Integer, endIndex As Integer, rightSide As Boolean, periodIndex As Integer

        word = FindWordUnderCursor(startIndex, periodIndex, endIndex, rightSide)

        If Not rightSide Then
            mBrowser.FillList(word, types.GetMatches(word))
        End If
    End Sub
    ''' <summary>
    ''' Turning the timer off and on again restarts its interval, so recolouring waits for a pause
    ''' in typing. Arrow keys do not change text, so they skip this.
    ''' </summary>
    Private Sub editor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles editor.KeyUp
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Exit Sub
        End Select
        recolorTmr.Enabled = False
        recolorTmr.Enabled = True
    End Sub
    ''' <summary>
    ''' The Browser is created once per open list, and its Closing handler is attached at that
    ''' point. The list is placed under the word start and the editor takes focus back so typing
    ''' continues. The parent form's Deactivate handler is removed again in browser_Closing.
    ''' </summary>
    Private Sub ShowBrowser(ByVal bm As BrowserMode, ByVal startIndex As Integer, ByVal editee As String, ByVal typs() As TypeEx, Optional ByVal pis() As PropertyInfo = Nothing, Optional ByVal mis() As MethodInfo = Nothing, Optional ByVal fis() As FieldInfo = Nothing)
        Dim screenBounds As Rectangle

        mBrowserMode = bm
        If mBrowser Is Nothing Then
            mBrowser = New Browser
            AddHandler mBrowser.Closing, AddressOf browser_Closing
        End If
        Dim p As Point = editor.PointToScreen(editor.GetPositionFromCharIndex(startIndex))
        p.Y += editor.Font.Height
        screenBounds = Screen.FromControl(Me).Bounds
        ' Shown below the caret line, or above it when it would pass the screen's bottom. X is
        ' clamped to keep the list on screen horizontally.
        If (p.Y + mBrowser.Height > screenBounds.Bottom) Then
            p.Y -= editor.Font.Height + mBrowser.Height
        End If
        ' For example, with the screen's right edge at 1280, a list width of 300 and p.X = 1100,
        ' Min gives 980, and Max against a left edge of 0 keeps 980.
        p.X = Math.Max(Math.Min(screenBounds.Right - mBrowser.Width, p.X), screenBounds.Left)
        mBrowser.Location = p
        If mBrowserMode = BrowserMode.ClassSelection Then
            mBrowser.FillList(editee, typs)
        Else
            ' Member mode fills properties, then fields, then methods, through separate FillList
            ' calls.
            mBrowser.FillList(editee, pis)
            mBrowser.FillList(editee, fis)
            mBrowser.FillList(editee, mis)
        End If
        mBrowser.Show()
        Focus()
        AddHandler ParentForm.Deactivate, AddressOf ParentForm_DeactivatedForBrowser
    End Sub
    ''' <summary>
    ''' With aUnSelect, Selected is cleared first, so browser_Closing inserts nothing.
    ''' </summary>
    Private Sub CloseBrowser(Optional ByVal aUnSelect As Boolean = False)
        If Not mBrowser Is Nothing Then
            If aUnSelect Then
                mBrowser.Selected = False
            End If
            mBrowser.Close()
        End If
    End Sub
    ''' <summary>
    ''' Keeps only methods without parameters, one per name, ordered by name through the SortedList.
    ''' The first method found with a given name wins. Empty input gives a zero-length array.
    ''' </summary>
    Private Function Unique(ByVal mis() As MethodInfo) As MethodInfo()
        Dim sl As New SortedList()
        Dim mi As MethodInfo
        For Each mi In mis
            If Not sl.ContainsKey(mi.Name) And mi.GetParameters().Length = 0 Then
                sl.Add(mi.Name, mi)
            End If
        Next
        Dim rv(sl.Count - 1) As MethodInfo
        Dim i As Integer = 0
        Dim de As DictionaryEntry
        For Each de In sl
            rv(i) = de.Value
            i += 1
        Next
        Return rv
    End Function
    ''' <summary>
    ''' The prefix match is case-sensitive. A member is returned only when exactly one property,
    ''' field or method across the three lists starts with the prefix. For example, "Na" with only
    ''' Name returns Name, but with both Name and Namespace it returns Nothing. An empty prefix
    ''' matches every member.
    ''' </summary>
    Private Function Match(ByVal prefix As String, ByVal pis() As PropertyInfo, ByVal mis() As MethodInfo, ByVal fis() As FieldInfo) As MemberInfo
        Dim count As Integer = 0, prop As PropertyInfo, mi As MethodInfo, fi As FieldInfo, rv As MemberInfo

        For Each prop In pis
            If prop.Name.IndexOf(prefix) = 0 Then
                rv = prop
                count += 1
            End If
        Next
        For Each fi In fis
            If fi.Name.IndexOf(prefix) = 0 Then
                rv = fi
                count += 1
            End If
        Next
        For Each mi In mis
            If mi.Name.IndexOf(prefix) = 0 Then
                rv = mi
                count += 1
            End If
        Next
        If count = 1 Then
            Return rv
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Works on the class named at the start of the caret's line. The type that GetParentType
    ''' returns for that class and the typed text supplies the members. A single match is inserted
    ''' after the last period, and several matches open the list.
    ''' </summary>
    Private Sub FirstPropertiesShow(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal periodIndex As Integer, ByVal editee As String)
        Dim tx As TypeEx, lineIndex As Integer

        lineIndex = editor.GetLineFromCharIndex(startIndex)
        tx = FindClass(lineIndex)
        If Not tx Is Nothing Then
            Dim parentType As TypeEx = types.GetParentType(tx, editee)
            If Not parentType Is Nothing Then
                Dim pis() As PropertyInfo = parentType.Type.GetProperties(BindingFlags.Default Or BindingFlags.FlattenHierarchy Or BindingFlags.Instance Or BindingFlags.Public)
                Dim fis() As FieldInfo = parentType.Type.GetFields(BindingFlags.Default Or BindingFlags.FlattenHierarchy Or BindingFlags.Instance Or BindingFlags.Public)
                Dim mis() As MethodInfo = Unique(parentType.Type.GetMethods(BindingFlags.Default Or BindingFlags.FlattenHierarchy Or BindingFlags.Instance Or BindingFlags.Public))
                ' Fields are not counted in this test.
                If (mis.Length + pis.Length > 1) Then
                    ' Takes the text after the final period. For "Foo." this is empty, which
                    ' matches every member.
                    Dim parts As String() = editee.Split(".")
                    Dim mb As MemberInfo = Match(parts(parts.Length - 1), pis, mis, fis)
                    If Not mb Is Nothing Then
                        InsertIntelliWord(startIndex, endIndex, mb.Name, periodIndex, True)
                    Else
                        ShowBrowser(BrowserMode.PropertySelection, startIndex, editee, Nothing, pis, mis, fis)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Several matches open the list, one match replaces the word with the full type name, and no
    ''' match does nothing.
    ''' </summary>
    Private Sub FirstClassesShow(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal editee As String)
        Dim typs As TypeEx() = types.GetMatches(editee)
        If typs.Length > 1 Then
            ShowBrowser(BrowserMode.ClassSelection, startIndex, editee, typs)
        ElseIf typs.Length = 1 Then
            InsertIntelliWord(startIndex, endIndex, typs(0).Type.FullName)
        End If
    End Sub
    ''' <summary>
    ''' KeyPress runs before the typed period reaches the text, so addPeriod appends it to the word
    ''' by hand.
    ''' </summary>
    Private Sub CtrlSpaceAction(Optional ByVal addPeriod As Boolean = False)
        Dim word As String, startIndex As Integer, endIndex As Integer, rightSide As Boolean, periodIndex As Integer

        word = FindWordUnderCursor(startIndex, periodIndex, endIndex, rightSide)
        If addPeriod Then
            word &= "."
        End If
        If rightSide Then
            FirstPropertiesShow(startIndex, endIndex, periodIndex, word)
        Else
            FirstClassesShow(startIndex, endIndex, word)
        End If
    End Sub
    ''' <summary>
    ''' The ctrlSpace flag is reset on every key. Navigation keys go to the list only while it is
    ''' open. Modifier keys, Delete and Backspace leave the list open.
    ''' </summary>
    Private Sub editor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles editor.KeyDown
        ctrlSpace = False
        Select Case e.KeyCode
            Case Keys.Space
                If e.Control Then
                    ctrlSpace = True
                    CtrlSpaceAction()
                    e.Handled = True
                Else
                    CloseBrowser()
                End If
            Case Keys.PageUp, Keys.PageDown, Keys.Up, Keys.Down
                If Not mBrowser Is Nothing Then
                    mBrowser.MoveSelection(e.KeyCode)
                    e.Handled = True
                End If
            Case Keys.Escape, Keys.Left, Keys.Right
                CloseBrowser(True)
            Case Keys.ShiftKey, Keys.ControlKey, Keys.Menu
            Case Keys.Delete, Keys.Back
            Case Else
                Dim ch As Char
                ' Letter keys map to their upper-case character codes. The period key gives
                ' OemPeriod rather than '.'.
                ch = Chr(e.KeyCode)
                ' KeyCode gives upper-case codes for letters, and OemPeriod for the period key.
                If Not ((ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse ch = "_"c OrElse ch = "."c OrElse ch = Chr(Keys.OemPeriod)) Then
                    CloseBrowser()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' This fires before the character is inserted, which is why KeyChar is appended to the word
    ''' when choosing a list entry.
    ''' </summary>
    Private Sub editor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles editor.KeyPress
        If ctrlSpace Then
            e.Handled = True
            Exit Sub
        End If
        Select Case e.KeyChar
            Case "."
                ' In member mode an open list is closed first, then a new one is opened for the
                ' segment after the period.
                If mBrowserMode = BrowserMode.PropertySelection Then
                    If Not mBrowser Is Nothing Then
                        mBrowser.Close()
                    End If
                End If
                CtrlSpaceAction(True)
            Case ">"
                ' Closes without clearing Selected, so any highlighted entry is inserted.
                CloseBrowser()
            Case "<"
                ' Opens a list with an empty prefix only if none is open. On the left side this
                ' lists every class match for the empty string.
                If mBrowser Is Nothing Then
                    Dim idx, startIndex, endIndex As Integer, word As String, rightSide As Boolean

                    word = FindWordUnderCursor(startIndex, idx, endIndex, rightSide)
                    If rightSide Then
                        FirstPropertiesShow(startIndex, endIndex, idx, String.Empty)
                    Else
                        FirstClassesShow(startIndex, endIndex, String.Empty)
                    End If
                End If
            Case Else
                If Not mBrowser Is Nothing Then
                    Dim word As String, rightSide As Boolean, endIndex As Integer, startIndex As Integer, idx As Integer, parts As String()

                    word = FindWordUnderCursor(startIndex, idx, endIndex, rightSide)
                    If rightSide Then
                        parts = word.Split(".")
                        ' Only the segment after the last period, plus the new character, selects
                        ' among members.
                        mBrowser.SelectProperty(parts(parts.Length - 1) & e.KeyChar)
                    Else
                        mBrowser.SelectClass(word & e.KeyChar)
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Takes the word range under the caret before inserting. For example, with
    ''' "&lt;A&gt;=x=&lt;Foo.Ba" and "Bar" chosen in member mode, the text from 11 to 13 is
    ''' replaced, giving "&lt;A&gt;=x=&lt;Foo.Bar".
    ''' </summary>
    Private Sub browser_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Try
            ' The Closing event can still arrive after the editor has been disposed.
            If editor.IsDisposed Then Exit Sub

            Dim endIndex As Integer, word As String, rightSide As Boolean, idx As Integer, startIndex As Integer

            word = FindWordUnderCursor(startIndex, idx, endIndex, rightSide)
            If mBrowser.Selected Then
                If mBrowserMode = BrowserMode.ClassSelection Then
                    InsertIntelliWord(startIndex, endIndex, mBrowser.Selection.ToString())
                Else
                    InsertIntelliWord(startIndex, endIndex, mBrowser.SelectedString, idx, True)
                End If
            End If
            RemoveHandler ParentForm.Deactivate, AddressOf ParentForm_DeactivatedForBrowser
            ' Cleared so the next ShowBrowser builds a new Browser and attaches its Closing
            ' handler once; ReColorLine skips its work until then.
            mBrowser = Nothing
            ReColorLine()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            ' A failed insert still lets the next list be built anew.
            mBrowser = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the text from the insert start up to endIndex and puts the caret after the new
    ''' text. With usePeriod and no period found, periodIndex is Int32.MinValue, so Max picks
    ''' startIndex.
    ''' </summary>
    Private Sub InsertIntelliWord(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal newText As String, Optional ByVal periodIndex As Integer = -1, Optional ByVal usePeriod As Boolean = False)
        Dim insertStartIndex As Integer

        insertStartIndex = If(usePeriod, Math.Max(startIndex, periodIndex), startIndex)
        LockWindowUpdate(editor.Handle)
        Try
            editor.SelectionStart = insertStartIndex
            editor.SelectionLength = endIndex - insertStartIndex
            editor.SelectedText = newText
            editor.SelectionStart = insertStartIndex + newText.Length
        Finally
            LockWindowUpdate(IntPtr.Zero)
        End Try
    End Sub

    ''' <summary>
    ''' A click in the editor closes the list without inserting.
    ''' </summary>
    Private Sub editor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles editor.MouseDown
        If Not mBrowser Is Nothing Then
            mBrowser.Selected = False
            mBrowser.Close()
        End If
    End Sub

    ''' <summary>
    ''' Leaving the editor also closes the list without inserting.
    ''' </summary>
    Private Sub editor_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles editor.Leave
        If Not mBrowser Is Nothing Then
            mBrowser.Selected = False
            mBrowser.Close()
        End If
    End Sub

    Private Sub ParentForm_OnDeactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        mParentActive = False
    End Sub
    ''' <summary>
    ''' Closes the list without inserting, unless the list itself took activation from the parent
    ''' form.
    ''' </summary>
    Private Sub ParentForm_DeactivatedForBrowser(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not mBrowser Is Nothing AndAlso Not mBrowser.IsActivated Then
            CloseBrowser(True)
        End If
    End Sub
    ''' <summary>
    ''' A change held back while the form was inactive is offered for reload once it is active
    ''' again.
    ''' </summary>
    Private Sub ParentForm_OnActivated(ByVal sender As Object, ByVal e As System.EventArgs)
        Console.WriteLine("Activated")
        mParentActive = True
        If mReload Then
            ReloadModifications()
        End If
    End Sub
    Private Sub assembliesCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles assembliesCmd.Click
        Dim dlg As New AssembliesManagerFrm(Me, mSettings)
        Try
            Dim res As DialogResult = dlg.ShowDialog(Me)
            ' Types are rebuilt only when the dialog reports changes, but colouring is redone in
            ' every case.
            If dlg.HasChanges Then
                types = mSettings.RetrieveTypes
            End If
            ' The flag is saved before recolouring and restored after it, so it reflects only
            ' edits made before the dialog.
            Dim wasChanged As Boolean = mChanged
            Try
                FullColoring()
            Finally
                Changed = wasChanged
            End Try
        Finally
            dlg.Dispose()
        End Try
    End Sub
    Public Sub ImportClasses(ByVal classes As String)
        LockWindowUpdate(editor.Handle)
        Try
            ' Setting Text raises TextChanged, so the appended classes mark the file as changed.
            editor.Text &= Environment.NewLine & classes
        Finally
            LockWindowUpdate(IntPtr.Zero)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when there are no unsaved edits, or when the user agrees to discard them.
    ''' </summary>
    Private Function CanRefresh() As Boolean
        If mChanged Then
            Dim res As DialogResult
            res = MessageBox.Show("Text has changed." & Environment.NewLine & _
                      "You will loose all changes." & Environment.NewLine & _
                      "Do you want to continue?", _
                      "Refresh", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If res <> DialogResult.Yes Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub refreshCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refreshCmd.Click
        If CanRefresh() Then
            LoadFile()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing after a failed load or when nothing changed. The watcher is paused so this
    ''' control's own write does not raise a reload prompt. If the save fails, mChanged stays true.
    ''' </summary>
    Public Sub Save()
        If mFailedToLoad Or Not mChanged Then Exit Sub
        Dim oldCursor As Cursor = Cursor

        Cursor = Cursors.WaitCursor
        fileSystemWatcher.EnableRaisingEvents = False
        Try
            editor.SaveFile(mFilePath, RichTextBoxStreamType.PlainText)
            Changed = False
        Catch ex As Exception
            MessageBox.Show(Me, "Error occured during save of file mcee_cs.dat." & Environment.NewLine & ex.Message, _
                     "Save", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            fileSystemWatcher.EnableRaisingEvents = True
            Cursor = oldCursor
        End Try
    End Sub

    Private Sub saveCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveCmd.Click
        Save()
    End Sub

    Private Sub editor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editor.TextChanged
        Changed = True
    End Sub

    Private WriteOnly Property Changed() As Boolean
        Set(ByVal value As Boolean)
            mChanged = value
            changedLbl.Visible = mChanged
        End Set
    End Property

    ''' <summary>
    ''' While the parent is active the user is asked at once, and mRecursion stops a second event
    ''' from prompting while the first prompt is open. Otherwise the reload is held for activation.
    ''' </summary>
    Private Sub fileSystemWatcher_Changed(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs) Handles fileSystemWatcher.Changed
        If mParentActive Then
            If mRecursion Then Exit Sub

            mRecursion = True
            Try
                ReloadModifications()
            Finally
                mRecursion = False
            End Try
        Else
            mReload = True
        End If
    End Sub
    Private Sub ReloadModifications()
        Dim res As DialogResult
        ' Cleared before the prompt, so later activations do not ask again for the same change.
        mReload = False
        res = MessageBox.Show("The file has changed outside editor." & Environment.NewLine & _
                  "Should changes be reloaded (current modifications will be lost)?", _
                  "Reload", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If (res = DialogResult.Yes) Then
            LoadFile()
        End If
    End Sub
    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        MyBase.OnParentChanged(e)
        ' Assumes the parent starts active; Activated and Deactivate track it afterwards. A parent
        ' that is not on a form yet has no form to track, and a form is tracked once.
        mParentActive = True
        If ParentForm Is Nothing Then Exit Sub
        ' Removing before adding keeps a single subscription when the parent changes more than
        ' once within the same form.
        RemoveHandler ParentForm.Activated, AddressOf ParentForm_OnActivated
        RemoveHandler ParentForm.Deactivate, AddressOf ParentForm_OnDeactivate
        AddHandler ParentForm.Activated, AddressOf ParentForm_OnActivated
        AddHandler ParentForm.Deactivate, AddressOf ParentForm_OnDeactivate
    End Sub

    ''' <summary>
    ''' The timer acts as a one-shot: each tick turns it off and recolours the caret's line.
    ''' </summary>
    Private Sub recolorTmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles recolorTmr.Tick
        recolorTmr.Enabled = False
        ReColorLine()
    End Sub
    ''' <summary>
    ''' Recolours only the caret's line. The selection is saved and restored because the Select
    ''' calls inside the colouring move it.
    ''' </summary>
    Private Sub ReColorLine()
        Dim index As Integer = editor.GetLineFromCharIndex(editor.SelectionStart)
        Dim startSelectionIndex As Integer = editor.SelectionStart
        Dim selectionLength As Integer = editor.SelectionLength
        ' Skipped while the list is open so the Select calls do not move the caret under it, and
        ' for an empty text, which has no line to colour.
        If mBrowser Is Nothing AndAlso editor.TextLength > 0 Then
            Dim lineStartIndex As Integer = GetLineStartIndex(index)
            LockWindowUpdate(editor.Handle)
            Try
                UndoColorLine(index, lineStartIndex)
                ColorLine(index, lineStartIndex)
            Finally
                editor.SelectionStart = startSelectionIndex
                editor.SelectionLength = selectionLength
                LockWindowUpdate(IntPtr.Zero)
            End Try
        End If
    End Sub
    Private Sub stepByStepExampleLbl_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles stepByStepExampleLbl.LinkClicked
        stepByStepExampleLbl.LinkVisited = True
        Try
            ' The help file name is relative, so it resolves against the current working directory
            ' and opens with its associated program.
            System.Diagnostics.Process.Start("DebugEditorHelp.htm")
        Catch ex As Exception
            MessageBox.Show(Me, "Can't open help file." & Environment.NewLine & ex.Message, _
                         "Help", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
