''' <summary>AliasManager and AliasPair on aliases.ini files in folders of their own.</summary>
Public Class AliasManagerTests
    ''' <summary>
    ''' Each test gets its own folder named by a fresh GUID under the shared root, so no aliases.ini
    ''' written by another test is seen. The Aliases/1033 subfolder is created empty, and the
    ''' returned path ends with a separator, which is the form the AliasManager constructor is given
    ''' throughout these tests.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(EditorHost.Root, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Aliases/1033"))
        Return dir & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Flattens each pair to "Shortcut=Command" and keeps the list order, so whole lists can be
    ''' compared as string arrays; for example, the pair ("st", "Debug.Start") becomes
    ''' "st=Debug.Start".
    ''' </summary>
    Private Shared Function Pairs(ByVal manager As AliasManager) As String()
        Return manager.Aliases.Cast(Of AliasManager.AliasPair)().Select(Function(p) p.Shortcut & "=" & p.Command).ToArray()
    End Function

    ''' <summary>
    ''' Sorts a copy of the list with ArrayList.Sort, which orders the pairs by their CompareTo, and
    ''' then requires the same element order in the manager's own list. The check therefore passes
    ''' only when Aliases is already kept in CompareTo order.
    ''' </summary>
    Private Shared Sub AssertSorted(ByVal manager As AliasManager)
        Dim sorted As ArrayList = CType(manager.Aliases.Clone(), ArrayList)
        sorted.Sort()
        Assert.Equal(sorted.ToArray(), manager.Aliases.ToArray())
    End Sub

    <Fact>
    Public Sub WithoutAliasesIniItHoldsTheDefaultAliasesSorted()
        ' No aliases.ini exists in the new folder, yet the manager still holds built-in pairs such
        ' as "?" and "da".
        Dim manager As New AliasManager(NewFolder())
        Assert.Contains("?=Debug.Print", Pairs(manager))
        Assert.Contains("da=Debug.ListMemory /Ansi", Pairs(manager))
        AssertSorted(manager)
    End Sub

    <Fact>
    Public Sub ItReadsOnlyTheLinesAfterTheAliasesSectionThatAliasPairAccepts()
        Dim dir As String = NewFolder()
        ' The lines before "[Aliases]" are skipped. After the section, a line with no "=", a line
        ' with an empty shortcut and the blank line are dropped. "a=b=c" is kept and splits at its
        ' first "=".
        File.WriteAllLines(Path.Combine(dir, "Aliases/1033/aliases.ini"), {"; header", "early=Before.Section", "[Aliases]", "zz=Z.Command", "no equals sign", "=Empty.Shortcut", "a=b=c", ""})
        ' Exactly two pairs come back, so no defaults are mixed in once a file exists, and "a"
        ' comes before "zz" even though the file lists zz first.
        Assert.Equal({"a=b=c", "zz=Z.Command"}, Pairs(New AliasManager(dir)))
    End Sub

    <Fact>
    Public Sub SaveWritesHeaderSectionAndPairsThatANewManagerReadsBack()
        Dim dir As String = NewFolder()
        Dim manager As New AliasManager(dir)
        manager.Add(New AliasManager.AliasPair("st", "Debug.Start"))
        manager.Save()
        ' FilePath is where Save wrote the file. The first line read back must be the fixed header
        ' comment.
        Dim lines As String() = File.ReadAllLines(manager.FilePath)
        Assert.Equal("; aliases.ini -- Alias Definitions for Visual Studio", lines(0))
        Dim section As Integer = Array.IndexOf(lines, "[Aliases]")
        ' Every line after the section line must equal the in-memory pairs in the same sorted
        ' order, with nothing extra after them.
        Assert.Equal(Pairs(manager), lines.Skip(section + 1).ToArray())
        ' A new manager on the same folder reads back the same pairs, so a save and a load
        ' together lose nothing.
        Assert.Equal(Pairs(manager), Pairs(New AliasManager(dir)))
    End Sub

    <Fact>
    Public Sub AddChangeExistsAndDeleteKeepTheListSortedAndFindable()
        Dim manager As New AliasManager(NewFolder())
        Dim first As New AliasManager.AliasPair("aaa", "X.Y")
        manager.Add(first)
        AssertSorted(manager)
        Assert.True(manager.Exists(New AliasManager.AliasPair("aaa", "X.Y")))
        ' Exists matches on both shortcut and command, so the same shortcut with a different
        ' command is not found.
        Assert.False(manager.Exists(New AliasManager.AliasPair("aaa", "X.Z")))

        ' Renaming "aaa" to "zzz" must move the pair toward the end of the list. AssertSorted
        ' catches a Change that replaces the pair in place without re-sorting.
        manager.Change(first, New AliasManager.AliasPair("zzz", "X.Y"))
        AssertSorted(manager)
        Assert.False(manager.Exists(first))
        Assert.True(manager.Exists(New AliasManager.AliasPair("zzz", "X.Y")))

        ' Delete is given a new, equal instance rather than the stored object, so removal goes by
        ' value.
        manager.Delete(New AliasManager.AliasPair("zzz", "X.Y"))
        Assert.False(manager.Exists(New AliasManager.AliasPair("zzz", "X.Y")))
        AssertSorted(manager)
    End Sub

    <Fact>
    Public Sub AliasPairSplitsAtTheFirstEqualsRejectsBadLinesAndOrdersByShortcutThenCommand()
        Dim p As New AliasManager.AliasPair("a=b=c")
        ' The text splits at the first "=" only: "a=b=c" gives shortcut "a" and command "b=c".
        Assert.Equal({"a", "b=c"}, {p.Shortcut, p.Command})
        Assert.ThrowsAny(Of Exception)(Function() New AliasManager.AliasPair("no equals sign"))
        Assert.ThrowsAny(Of Exception)(Function() New AliasManager.AliasPair("=x"))
        ' The shortcut decides first: ("a", "z") sorts before ("b", "a") even though its command
        ' is larger.
        Assert.True(New AliasManager.AliasPair("a", "z").CompareTo(New AliasManager.AliasPair("b", "a")) < 0)
        ' With equal shortcuts, the command breaks the tie: "c" after "b".
        Assert.True(New AliasManager.AliasPair("a", "c").CompareTo(New AliasManager.AliasPair("a", "b")) > 0)
        ' Surrounding spaces in the shortcut don't count: " a " compares equal to "a".
        Assert.Equal(0, New AliasManager.AliasPair(" a ", "b").CompareTo(New AliasManager.AliasPair("a", "b")))
    End Sub
End Class
