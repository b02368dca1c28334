Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices.ComTypes

''' <summary>The rules of TypeCollection, TypeEx and MsDatSettings that colouring and completion rest on.</summary>
Public Class TypeCollectionTests
    <Fact>
    Public Sub AddRangeLeavesOutNamesStartingWithAngleBracketAndKeepsTheFirstTypeOfAName()
        ' A second type named System.String in another assembly is added after the real one.
        Dim twin As Type = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Twin"), AssemblyBuilderAccess.Run).DefineDynamicModule("Twin").DefineType("System.String").CreateType()
        Dim types As New TypeCollection
        types.AddRange(GetType(Object).Assembly.GetTypes())
        types.AddRange({twin})
        ' FindExact still returns the real String, so the first type added under a name is the one
        ' kept.
        Assert.Same(GetType(String), types.FindExact("System.String").Type)
        Dim hidden As Type() = GetType(Object).Assembly.GetTypes().Where(Function(t) t.ToString().StartsWith("<")).ToArray()
        Assert.NotEmpty(hidden)
        ' Compiler-generated names beginning with "<" are never added.
        Assert.All(hidden, Sub(t) Assert.Null(types.FindExact(t.FullName)))
    End Sub

    <Fact>
    Public Sub GetMatchesIsACaseSensitivePrefixMatchSortedByFullNameAndFindExactMissesUnknownNames()
        Dim types As New TypeCollection
        types.AddRange({GetType(StringComparison), GetType(Int32), GetType(StringComparer), GetType(String)})
        ' The results come back sorted by full name despite the insertion order, and only names
        ' that begin with the prefix match.
        Assert.Equal({"System.String", "System.StringComparer", "System.StringComparison"}, types.GetMatches("System.Str").Select(Function(t) t.ToString()))
        ' Matching is case-sensitive, so a lower-case prefix finds nothing.
        Assert.Empty(types.GetMatches("system.str"))
        ' An empty prefix matches all four types.
        Assert.Equal(4, types.GetMatches("").Length)
        Assert.Null(types.FindExact("System.Nope"))
    End Sub

    <Fact>
    Public Sub IsPropertyValidWalksEachDottedTokenOverInstanceMembers()
        Dim list As New TypeEx(GetType(ArrayList))
        Assert.True(list.IsPropertyValid("SyncRoot.GetType"))
        ' Each token resolves to a member, and the next token is looked up on that member's type.
        ' _items, a field that is not public, counts too.
        Assert.True(list.IsPropertyValid("_items.Length"))
        Assert.True(New TypeEx(GetType(FILETIME)).IsPropertyValid("dwLowDateTime"))
        ' Member names are matched case-sensitively.
        Assert.False(list.IsPropertyValid("count"))
        Assert.False(list.IsPropertyValid("SyncRoot.Nope"))
        ' Adapter is a static method, so only instance members pass.
        Assert.False(list.IsPropertyValid("Adapter"))
    End Sub

    <Fact>
    Public Sub GetParentTypeResolvesAllButTheLastTokenThroughTheCollection()
        Dim types As New TypeCollection
        types.AddRange({GetType(ArrayList), GetType(Object)})
        Dim list As TypeEx = types.FindExact("System.Collections.ArrayList")
        ' A chain with one token has no parent to resolve, so the class itself comes back.
        Assert.Same(list, types.GetParentType(list, "Cou"))
        ' "SyncRoot" resolves to Object, which is in the collection. The last token, "GetT", is
        ' not resolved.
        Assert.Same(GetType(Object), types.GetParentType(list, "SyncRoot.GetT").Type)
        ' Count gives Int32, which is not in the collection, so the result is Nothing.
        Assert.Null(types.GetParentType(list, "Count.X"))
        ' An unknown first member also gives Nothing.
        Assert.Null(types.GetParentType(list, "Nope.X.Y"))
        types.AddRange({GetType(String)})
        ' Once String is added, ToString and then Trim both lead to String, so the chain resolves.
        Assert.Same(GetType(String), types.GetParentType(list, "ToString.Trim.Len").Type)
    End Sub

    <Fact>
    Public Sub SettingsDefaultToTheRuntimesMscorlibAndAddAssemblyPathKeepsOneCopy()
        Dim settings As New MsDatSettings
        settings.InitDefaults()
        ' The default list starts with mscorlib's path, and that file exists.
        Assert.True(File.Exists(CStr(settings.AssemblyPaths(0))))
        settings.AddAssemblyPath(GetType(Point).Assembly.Location)
        settings.AddAssemblyPath(GetType(Point).Assembly.Location)
        ' Adding the same path twice keeps one copy, so the list holds mscorlib and Drawing.
        Assert.Equal(2, settings.AssemblyPaths.Count)
    End Sub
End Class
