Imports System.Reflection

''' <summary>Colouring, and completion of classes and members, through keys on the editor.</summary>
Public Class CompletionTests
    ''' <summary>Loads the sample, then puts text on a new last line with the caret at its end.</summary>
    Private Shared Function Start(ByVal line As String) As EditorHost
        Dim host As New EditorHost
        ' RefreshUI has to come first, because it replaces the text with the file's contents; a
        ' line appended before it would be lost.
        host.Editor.RefreshUI(host.Version)
        AppendLine(host, line)
        Return host
    End Function

    Private Shared Sub AppendLine(ByVal host As EditorHost, ByVal line As String)
        host.Text.AppendText(vbLf & line)
        ' With the caret at the very end, typed keys and completion act on the appended line.
        host.Text.SelectionStart = host.Text.TextLength
    End Sub

    Private Shared Function LastLine(ByVal host As EditorHost) As String
        Return host.Text.Lines(host.Text.Lines.Length - 1)
    End Function

    Private Shared Sub AssertStyle(ByVal host As EditorHost, ByVal word As String, ByVal color As Color, ByVal bold As Boolean)
        ' IsBold selects the first occurrence of the word, so the colour read on the next line
        ' belongs to that same selection.
        Assert.Equal(bold, host.IsBold(word))
        Assert.Equal(color.ToArgb(), host.Text.SelectionColor.ToArgb())
    End Sub

    <Fact>
    Public Sub KnownClassesAndMembersAreBoldAndTheEditedLineIsColouredAgain()
        Using host As New EditorHost
            host.Editor.RefreshUI(host.Version)
            ' Class names show in dark blue and are bold only when a loaded assembly knows them.
            ' With only mscorlib loaded by default, ArrayList is bold and System.Drawing.Point is
            ' not.
            AssertStyle(host, "System.Collections.ArrayList", Color.DarkBlue, True)
            AssertStyle(host, "System.Drawing.Point", Color.DarkBlue, False)
            ' Members show in dark green and are bold only when the dotted chain is valid for the
            ' class on the left; "NoSuchMember" stays plain.
            AssertStyle(host, "SyncRoot.GetType", Color.DarkGreen, True)
            AssertStyle(host, "Message", Color.DarkGreen, True)
            AssertStyle(host, "NoSuchMember", Color.DarkGreen, False)

            ' The offset 6 is the length of "String", so the caret lands just before ">" and
            ' typing "s" turns the name into "System.Strings".
            host.Text.Select(host.Text.Text.IndexOf("String>") + 6, 0)
            host.Type("s")
            ' The test waits before reading styles, leaving time for the edited line to be
            ' coloured again.
            EditorHost.Pump(800)
            AssertStyle(host, "System.Strings", Color.DarkBlue, False)
            ' The class on the line is now unknown, so its member "Length" can no longer be
            ' checked and loses its bold as well.
            AssertStyle(host, "Length", Color.DarkGreen, False)

            ' An emptied text has no line to colour, and "<" in it lists the classes.
            host.Text.SelectAll()
            host.Press(Keys.Delete)
            EditorHost.Pump(800)
            host.Type("<")
            Assert.NotNull(EditorHost.OpenList())
        End Using
    End Sub

    <Fact>
    Public Sub CtrlSpaceCompletesTheOnlyMatchingClass()
        Using host As EditorHost = Start("<System.Collections.DictionaryEn")
            host.CtrlSpace()
            ' With a single match, the name is completed in place and no list opens.
            Assert.Equal("<System.Collections.DictionaryEntry", LastLine(host))
            Assert.Null(EditorHost.OpenList())
        End Using
    End Sub

    <Fact>
    Public Sub SeveralClassesOpenTheListWhichTypingNarrowsAndClosingInserts()
        Using host As EditorHost = Start("<System.Collections.S")
            host.CtrlSpace()
            Dim list As ListBox = EditorHost.OpenList()
            ' Several classes match, and the list opens with the first in sorted order selected:
            ' SortedList comes before Stack.
            Assert.Equal("System.Collections.SortedList", list.SelectedItem.ToString())
            host.Type("t")
            ' The typed "t" goes into the text, and the selection moves to the first item with the
            ' longer prefix.
            Assert.Equal("System.Collections.Stack", list.SelectedItem.ToString())
            host.Type(">")
            ' ">" closes the list, inserts the selected name and keeps the ">" itself.
            Assert.Equal("<System.Collections.Stack>", LastLine(host))
            Assert.Null(EditorHost.OpenList())
        End Using
    End Sub

    <Fact>
    Public Sub ListKeysMoveTheSelectionAPageOnlyWhereItFitsAndEscapeInsertsNothing()
        Using host As EditorHost = Start("")
            host.Type("<")
            Dim list As ListBox = EditorHost.OpenList()
            list.SelectedIndex = 0
            ' Up on the first item stays at 0 rather than wrapping.
            host.Press(Keys.Up)
            Assert.Equal(0, list.SelectedIndex)
            host.Press(Keys.PageDown)
            host.Press(Keys.Down)
            ' PageDown moves ten items: 0 to 10, then Down to 11.
            Assert.Equal(11, list.SelectedIndex)
            host.Press(Keys.PageUp)
            host.Press(Keys.PageUp)
            ' From 11, the first PageUp goes to 1. A second PageUp would reach -9, so it leaves
            ' the selection at 1 instead of clamping it to 0.
            Assert.Equal(1, list.SelectedIndex)
            list.SelectedIndex = list.Items.Count - 10
            host.Press(Keys.PageDown)
            ' From Count - 10, a page down would land at Count, one past the last item, so the
            ' selection does not move.
            Assert.Equal(list.Items.Count - 10, list.SelectedIndex)
            list.SelectedIndex = list.Items.Count - 1
            host.Press(Keys.Down)
            Assert.Equal(list.Items.Count - 1, list.SelectedIndex)

            host.Press(Keys.Escape)
            Assert.Null(EditorHost.OpenList())
            ' Escape closes the list and leaves only the typed "<" on the line.
            Assert.Equal("<", LastLine(host))
        End Using
    End Sub

    <Fact>
    Public Sub CtrlSpaceRightOfEqualsInsertsTheOnlyMemberOfTheDottedChainAfterTheLastPeriod()
        Using host As EditorHost = Start("<System.Collections.ArrayList>=<SyncRoot.GetT")
            host.CtrlSpace()
            ' Right of "=", the chain is resolved through the class on the left: SyncRoot gives
            ' Object, and "GetT" matches only GetType.
            Assert.Equal("<System.Collections.ArrayList>=<SyncRoot.GetType", LastLine(host))
        End Using
    End Sub

    <Fact>
    Public Sub TheMemberListHoldsPropertiesFieldsAndParameterlessMethodsOncePerName()
        Using host As EditorHost = Start("<System.Collections.ArrayList>=")
            host.Type("<")
            ' The list items are MemberInfo objects rather than strings, so the kind of member and
            ' its parameters can be checked.
            Dim members As MemberInfo() = EditorHost.OpenList().Items.Cast(Of MemberInfo)().ToArray()
            Assert.Contains(members, Function(m) TypeOf m Is PropertyInfo AndAlso m.Name = "Count")
            Assert.Contains(members, Function(m) m.Name = "ToArray")
            ' Only parameterless methods are listed. Each name appears once, so an overloaded name
            ' such as ToArray shows up a single time.
            Assert.All(members.OfType(Of MethodInfo)(), Sub(m) Assert.Empty(m.GetParameters()))
            Assert.Equal(members.Length, members.Select(Function(m) m.Name).Distinct().Count())
            host.Press(Keys.Escape)

            AppendLine(host, "<System.Runtime.InteropServices.ComTypes.FILETIME>=")
            host.Type("<")
            ' Public instance fields of a struct are listed as well.
            Assert.Contains(EditorHost.OpenList().Items.Cast(Of MemberInfo)(), Function(m) TypeOf m Is FieldInfo AndAlso m.Name = "dwLowDateTime")
            host.Press(Keys.Escape)

            ' Only fields start with "C", and the first of them is selected, not the item at its index.
            AppendLine(host, "<System.Runtime.InteropServices.DllImportAttribute>=<C")
            host.CtrlSpace()
            Assert.Equal("CharSet", DirectCast(EditorHost.OpenList().SelectedItem, MemberInfo).Name)
        End Using
    End Sub

    <Fact>
    Public Sub APeriodInTheMemberListInsertsTheChoiceAndListsTheMembersOfItsType()
        Using host As EditorHost = Start("<System.Collections.ArrayList>=")
            ' "Sync" narrows the list to SyncRoot. The period inserts it and reopens the list with
            ' the members of Object, the type of SyncRoot.
            host.Type("<Sync.")
            Assert.Contains(EditorHost.OpenList().Items.Cast(Of MemberInfo)(), Function(m) m.Name = "GetHashCode")
            host.Type("GetT>")
            ' ">" closes the member list after completing "GetT" to GetType.
            Assert.Equal("<System.Collections.ArrayList>=<SyncRoot.GetType>", LastLine(host))

            ' With the list closed, a period still lists the members of the type before it.
            host.Type(" SyncRoot.")
            Assert.Contains(EditorHost.OpenList().Items.Cast(Of MemberInfo)(), Function(m) m.Name = "GetHashCode")
        End Using
    End Sub
End Class
