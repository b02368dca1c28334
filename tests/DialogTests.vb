Imports System.Reflection

''' <summary>The Assemblies dialog and the class import dialog, as the editor opens them.</summary>
Public Class DialogTests
    ''' <summary>
    ''' Assembly file paths are the entries the Assemblies list holds and the settings store.
    ''' </summary>
    Private Shared ReadOnly Mscorlib As String = GetType(Object).Assembly.Location
    Private Shared ReadOnly Drawing As String = GetType(Point).Assembly.Location
    ''' <summary>
    ''' The editor's own assembly serves as the source of types for the import dialog.
    ''' </summary>
    Private Shared ReadOnly Program As String = GetType(MsDatEditor).Assembly.Location

    <Fact>
    Public Sub RemoveDropsTheSelectedPathsAndTheEditorThenKnowsOnlyTheOthers()
        Using host As New EditorHost
            host.WriteSettings(Mscorlib, Drawing)
            host.Editor.RefreshUI(host.Version)
            Dim remaining As String() = Nothing
            ' The handler runs from the host's timer while the Assemblies dialog is open modally.
            ' PerformClick on assembliesCmd returns only after closeCmd, so the results are
            ' checked after the dialog has gone.
            host.DialogHandler = Sub(f)
                                     Dim lst As ListBox = EditorHost.Find(Of ListBox)(f, "assembliesLst")
                                     lst.SelectedItem = Mscorlib
                                     EditorHost.Find(Of Button)(f, "removeCmd").PerformClick()
                                     remaining = lst.Items.Cast(Of String)().ToArray()
                                     EditorHost.Find(Of Button)(f, "closeCmd").PerformClick()
                                 End Sub
            host.Ctl(Of Button)("assembliesCmd").PerformClick()
            Assert.Equal({Drawing}, remaining)
            ' After the dialog closes, the editor colours again with Drawing alone: Point becomes
            ' bold and ArrayList no longer is.
            Assert.True(host.IsBold("System.Drawing.Point"))
            Assert.False(host.IsBold("System.Collections.ArrayList"))
            ' Changing the assembly list doesn't mark the text as changed.
            Assert.False(host.Ctl(Of Label)("changedLbl").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ImportAppendsAnEntryPerCheckedTypeWithHeadingsOnlyWhenNamespaceSeparated()
        Using host As New EditorHost
            host.WriteSettings(Mscorlib, Program)
            host.Editor.RefreshUI(host.Version)
            Dim sample As String = host.Text.Text
            ' importCount counts the imports done so far. busy stops later ticks from clicking
            ' Import again while the import dialog is pending.
            Dim listed, all, none, inverted, importCount As Integer, busy As Boolean
            Dim checkedNames As String() = Nothing
            host.DialogHandler = Sub(f)
                                     If TypeOf f Is ImporClassesFrm Then
                                         Dim lst As CheckedListBox = EditorHost.Find(Of CheckedListBox)(f, "classesLst")
                                         listed = lst.Items.Count
                                         EditorHost.Find(Of Button)(f, "selectAll").PerformClick()
                                         all = lst.CheckedItems.Count
                                         EditorHost.Find(Of Button)(f, "unselectAllCmd").PerformClick()
                                         none = lst.CheckedItems.Count
                                         ' Checking item 0 and then inverting leaves every item
                                         ' checked except that one, which the test expects as
                                         ' listed - 1.
                                         lst.SetItemChecked(0, True)
                                         EditorHost.Find(Of Button)(f, "invertSelectionCmd").PerformClick()
                                         inverted = lst.CheckedItems.Count
                                         checkedNames = lst.CheckedItems.Cast(Of Type)().Select(Function(t) t.FullName).ToArray()
                                         ' Only the first import separates entries by namespace;
                                         ' the second does not.
                                         EditorHost.Find(Of CheckBox)(f, "nsSeparatedChk").Checked = (importCount = 0)
                                         importCount += 1
                                         EditorHost.Find(Of Button)(f, "importCmd").PerformClick()
                                         busy = False
                                     ElseIf Not busy AndAlso importCount < 2 Then
                                         busy = True
                                         EditorHost.Find(Of ListBox)(f, "assembliesLst").SelectedItem = Program
                                         Dim importCmd As Button = EditorHost.Find(Of Button)(f, "importCmd")
                                         ' The click is posted rather than made directly, because
                                         ' the import dialog it opens is modal. A direct click
                                         ' would block this tick handler until that dialog closes.
                                         f.BeginInvoke(New MethodInvoker(AddressOf importCmd.PerformClick))
                                     ElseIf Not busy Then
                                         EditorHost.Find(Of Button)(f, "closeCmd").PerformClick()
                                     End If
                                 End Sub
            host.Ctl(Of Button)("assembliesCmd").PerformClick()

            ' Every type of the assembly is listed, including ones that are not public.
            Assert.Equal(GetType(MsDatEditor).Assembly.GetTypes().Length, listed)
            Assert.Equal({listed, 0, listed - 1}, {all, none, inverted})
            ' Whatever follows the original sample is split at blank lines, giving one block per
            ' import.
            Dim blocks As String() = host.Text.Text.Substring(sample.Length).Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim entries As String() = checkedNames.Select(Function(n) "<" & n & ">=").ToArray()
            Dim separated As String() = blocks(0).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ' The entries are "<FullName>=" for each checked type, in the order the dialog checked
            ' them.
            Assert.Equal(entries, separated.Where(Function(l) l.StartsWith("<")).ToArray())
            Assert.Contains(separated, Function(l) l.StartsWith("; "))
            Dim heading As String = ""
            For Each line As String In separated
                If line.StartsWith("; ") Then
                    ' A heading never repeats the one before it.
                    Assert.NotEqual(heading, line.Substring(2))
                    heading = line.Substring(2)
                Else
                    ' An entry's namespace is the text between "<" and the last period: "<A.B.C>="
                    ' gives Substring(1, 3) = "A.B". With no period, Math.Max turns -2 into 0,
                    ' giving "", which matches the empty heading that holds before any heading
                    ' line.
                    Assert.Equal(heading, line.Substring(1, Math.Max(0, line.LastIndexOf("."c) - 1)))
                End If
            Next
            ' The import without namespace separation gives the same entries and no heading lines.
            Assert.Equal(entries, blocks(1).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End Using

        ' A type whose base lies in an assembly beside the chosen one is listed too.
        Dim dir As String = Directory.CreateDirectory(Path.Combine(EditorHost.Root, Guid.NewGuid().ToString("N"))).FullName
        ' A fresh GUID in the name keeps repeated runs in one process from defining the same
        ' assembly name twice.
        Dim baseName As String = "Base" & Guid.NewGuid().ToString("N")
        Dim baseAssembly As Emit.AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName(baseName), Emit.AssemblyBuilderAccess.Save, dir)
        Dim baseType As Emit.TypeBuilder = baseAssembly.DefineDynamicModule(baseName, baseName & ".dll").DefineType("Lib.Base", TypeAttributes.Public)
        baseType.CreateType()
        baseAssembly.Save(baseName & ".dll")
        Dim derived As Emit.AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Derived" & baseName), Emit.AssemblyBuilderAccess.Save, dir)
        ' Derived.dll refers to a base type that exists only in the other file in the same folder.
        derived.DefineDynamicModule("Derived", "Derived.dll").DefineType("App.Derived", TypeAttributes.Public, baseType).CreateType()
        derived.Save("Derived.dll")
        Using dlg As New ImporClassesFrm({Path.Combine(dir, "Derived.dll")})
            ' The dialog is given only Derived.dll. It lists exactly App.Derived, so the base is
            ' resolved from the neighbouring file and loading does not fail.
            Assert.Equal({"App.Derived"}, EditorHost.Find(Of CheckedListBox)(dlg, "classesLst").Items.Cast(Of Type)().Select(Function(t) t.FullName))
        End Using
    End Sub
End Class
