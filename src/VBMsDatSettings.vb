' Collects types from a configurable list of assembly files and answers name and member-chain
' queries over them. MsDatSettings holds the paths, serialized as one XML element per path.
' RetrieveTypes loads each file and adds its types to a TypeCollection keyed by full name.
' TypeCollection offers exact lookup, prefix matching and resolution of a dotted member chain,
' walking the chain through the reflection helpers on TypeEx, which wraps one Type and orders by
' full name.
Imports System.IO, System.Xml, System.Xml.Serialization
Imports System.Collections
Imports System.Reflection
Imports System.Windows.Forms


<XmlRoot()> _
Public Class MsDatSettings
	<XmlElement(GetType(String))> _
	Public ReadOnly AssemblyPaths As ArrayList

	Public Sub New()
		AssemblyPaths = New ArrayList
	End Sub

	''' <summary>
	''' The file name is joined to GetRuntimeDirectory with Path.Combine, as the folder may lack a
	''' trailing separator. This bypasses AddAssemblyPath, so a second call adds the path again.
	''' </summary>
	Public Sub InitDefaults()
		Dim sFiles() As String = {"mscorlib.dll"}

		For Each sFile As String In sFiles
			AssemblyPaths.Add(Path.Combine(System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory, sFile))
		Next
	End Sub

	Public Function RetrieveTypes() As TypeCollection
		Dim loadedAssemblies As New Hashtable
		Dim ret As New TypeCollection
		Dim sName As String
		Dim ass As Assembly

		' The Try encloses the whole loop, so the first assembly that fails to load ends it; types
		' already added are kept and returned.
		Try
			For Each assPath As String In AssemblyPaths
				' The warning names the path until the assembly has loaded, then its name.
				sName = assPath
				ass = Assembly.LoadFrom(assPath)
				loadedAssemblies(ass.GetName.Name) = Nothing
				sName = ass.GetName.Name

				ret.AddRange(ass.GetTypes)
			Next
		Catch ex As Exception
			MessageBox.Show("An error occured while loading types from assembly " & sName & "." & Environment.NewLine & ex.Message, "RetrieveTypes", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
		End Try

		Dim enume As IDictionaryEnumerator = loadedAssemblies.GetEnumerator
		While enume.MoveNext
			Dim entry As DictionaryEntry = enume.Current
		End While

		Return ret
	End Function

	''' <summary>
	''' Walks references depth-first; each name is recorded before recursing, so a cycle of
	''' references ends. A reference is loaded from its referrer's folder when that .dll exists
	''' there, and by partial name otherwise.
	''' </summary>
	Private Sub LoadReferencedAssemblies(ByVal ass As Assembly, ByVal assPath As String, ByVal loadedAssemblies As Hashtable)
		Dim dir As String = Path.GetDirectoryName(assPath)
		Dim sFileName As String
		Dim loadedAssembly As Assembly

		For Each ans As AssemblyName In ass.GetReferencedAssemblies
			If Not loadedAssemblies.Contains(ans.Name) Then
				sFileName = dir & "\" & ans.Name & ".dll"

				If File.Exists(sFileName) Then
					loadedAssembly = Assembly.LoadFile(sFileName)
				Else
					loadedAssembly = Assembly.LoadWithPartialName(ans.Name)
				End If
				loadedAssemblies.Add(ans.Name, Nothing)
				LoadReferencedAssemblies(loadedAssembly, sFileName, loadedAssemblies)
			End If
		Next
	End Sub

	Public Sub AddAssemblyPath(ByVal path As String)
		' Contains compares strings exactly, so the same path spelled with different case is added
		' twice.
		If Not AssemblyPaths.Contains(path) Then
			AssemblyPaths.Add(path)
		End If
	End Sub
End Class

Public Class TypeCollection
	Private types As Hashtable

	Public Sub New()
		types = New Hashtable
	End Sub

	Public Sub AddRange(ByVal aTypes() As Type)
		For Each t As Type In aTypes
			Dim name As String = t.ToString

			' Skips compiler-generated helper types by name, along with any type whose name starts
			' with '<'.
			If name <> "<PrivateImplementationDetails>" AndAlso name <> "ThisAssembly" AndAlso name <> "AssemblyRef" AndAlso t.ToString.IndexOf("<") <> 0 Then
				' A full name already present makes Hashtable.Add throw; that is caught, so the
				' first assembly to supply a type keeps it.
				Try
					types.Add(t.FullName, New TypeEx(t))
				Catch ex As ArgumentException
				End Try
			End If
		Next
	End Sub

	Public Function FindExact(ByVal fullName As String) As TypeEx
		' The Hashtable returns Nothing for an unknown name, including the empty string
		' GetParentType passes when a token resolves to no member.
		Return CType(types(fullName), TypeEx)
	End Function

	Public Function GetMatches(ByVal partialName As String) As TypeEx()
		Dim al As New ArrayList

		Dim enume As IDictionaryEnumerator = types.GetEnumerator
		While enume.MoveNext
			Dim entry As DictionaryEntry = enume.Current
			Dim t As TypeEx = CType(entry.Value, TypeEx)

			' Case-sensitive prefix test: "System.Coll" matches "System.Collections.ArrayList",
			' and an empty string matches every type.
			If partialName = String.Empty OrElse t.Type.FullName.IndexOf(partialName) = 0 Then
				al.Add(t)
			End If
		End While

		' Sorted by full name through TypeEx.CompareTo.
		al.Sort()
		Return CType(al.ToArray(GetType(TypeEx)), TypeEx())
	End Function

	''' <summary>
	''' Resolves every token except the last. For "Items.Count" only "Items" is looked up, so
	''' the returned type is the one whose members complete "Count". Text without a dot returns
	''' baseType. A member type that is not in the collection makes FindExact return Nothing, and
	''' so does the whole call. Overloaded methods resolve as in TypeEx.IsPropertyOf.
	''' </summary>
	Public Function GetParentType(ByVal baseType As TypeEx, ByVal text As String) As TypeEx
		Dim toks() As String = text.Split(".")
		Dim parentType As TypeEx = baseType

		For i As Integer = 0 To toks.Length - 2
			Dim newType As String = String.Empty
			' Lookup order is property, then method, then field, the same as in IsPropertyOf; only
			' instance members are seen.
			Dim pi As PropertyInfo = parentType.Type.GetProperty(toks(i), BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
			If pi Is Nothing Then
				Dim mi As MethodInfo = parentType.GetMethodInfo(parentType.Type, toks(i))

				If Not mi Is Nothing Then
					newType = mi.ReturnType.FullName
				Else
					Dim fi As FieldInfo = parentType.Type.GetField(toks(i), BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
					If Not fi Is Nothing Then
						newType = fi.FieldType.FullName
					End If
				End If
			Else
				newType = pi.PropertyType.FullName
			End If
			parentType = FindExact(newType)
			If parentType Is Nothing Then Return Nothing
		Next

		Return parentType
	End Function
End Class

''' <summary>
''' Wraps a Type; ToString and CompareTo both use its full name, so sorted arrays read
''' alphabetically by namespace and name.
''' </summary>
Public Class TypeEx
	Implements IComparable
	Public ReadOnly Type As Type

	Public Sub New(ByVal t As Type)
		Type = t
	End Sub

	Public Overrides Function ToString() As String
		Return Type.FullName
	End Function

	Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
		If TypeOf (obj) Is TypeEx Then
			Return Type.FullName.CompareTo(CType(obj, TypeEx).Type.FullName)
		Else
			Throw New ArgumentException("object is not a TypeEx")
		End If
	End Function

	''' <summary>
	''' Unlike GetParentType this checks every token, the last included, and follows declared member
	''' types directly without a TypeCollection; "Items.Count" is true only if Items exists and its
	''' type has a Count member.
	''' </summary>
	Public Function IsPropertyValid(ByVal text As String) As Boolean
		Dim toks() As String = text.Split(".")
		Dim returnType As Type

		Dim t As Type = Type
		For Each s As String In toks
			If Not IsPropertyOf(t, s, returnType) Then
				Return False
			End If
			t = returnType
		Next

		Return True
	End Function

	''' <summary>
	''' Static members are not found, since BindingFlags.Instance is the only scope flag, and names
	''' match case-sensitively.
	''' </summary>
	Public Function IsPropertyOf(ByVal t As Type, ByVal propertyName As String, ByRef returnValue As Type) As Boolean
		Dim pi As PropertyInfo = t.GetProperty(propertyName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)

		If pi Is Nothing Then
			Dim mi As MethodInfo = GetMethodInfo(t, propertyName)

			If Not mi Is Nothing Then
				returnValue = mi.ReturnType
				Return True
			Else
				Dim fi As FieldInfo = t.GetField(propertyName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)

				If Not fi Is Nothing Then
					returnValue = fi.FieldType
					Return True
				End If
			End If
		Else
			returnValue = pi.PropertyType
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Returns the first method with that name in the order GetMethods gives, so for overloads the
	''' return type comes from that one method.
	''' </summary>
	Friend Function GetMethodInfo(ByVal t As Type, ByVal methodName As String) As MethodInfo
		Dim methods() As MethodInfo = t.GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)

		For Each mi As MethodInfo In methods
			If mi.Name = methodName Then
				Return mi
			End If
		Next

		Return Nothing
	End Function
End Class
