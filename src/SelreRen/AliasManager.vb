' Keeps the Visual Studio command aliases as a sorted list of shortcut-command pairs. The pairs
' are loaded from aliases.ini under the given application-data folder or, when that file is
' absent, filled from a built-in default set. Add, Change, Exists and Delete find pairs by binary
' search, so the list must stay sorted; Add and Change re-sort after their edit, and Delete's
' removal keeps the order. Save rewrites the whole file in the layout the constructor parses: the
' header, a blank line, the [Aliases] marker, then one shortcut=command per line.
' InitializeCommands separately fills a sorted list of every named command that a Visual Studio
' automation instance reports.
Option Strict On
Imports SelreRen.SelreRen.DebugEditor
Imports System.IO
Imports EnvDTE

Namespace Global.SelreRen
	Public Class AliasManager
		''' <summary>
		''' The directory and file path are derived once in the constructor; setting VSAppDataPath
		''' later does not move them, it only changes which ProgID InitializeCommands picks.
		''' </summary>
		Private m_vsAppDataPath, m_filePath, m_fileDirectory As String
		''' <summary>
		''' AliasPair items kept in AliasPair.CompareTo order; the Aliases property returns this
		''' same list, so a caller that adds to it directly must sort it before using Exists, Change
		''' or Delete.
		''' </summary>
		Private m_aliases As New ArrayList
		''' <summary>
		''' Command names as strings, empty until InitializeCommands has run.
		''' </summary>
		Private m_Commands As New ArrayList

		Private Const Header As String = "; aliases.ini -- Alias Definitions for Visual Studio" & vbCrLf & _
			";" & vbCrLf & _
			"; This file is in Unicode format. To edit this file, use a" & vbCrLf & _
			"; Unicode-enabled editor such as Visual Studio." & vbCrLf & _
			";" & vbCrLf & _
			"; To add, change, or delete aliases, use the 'alias' Command in" & vbCrLf & _
			"; the Visual Studio Command Line or Command Window." & vbCrLf & _
			";" & vbCrLf & _
			"; Note: Visual Studio overwrites this file on shutdown if any aliases" & vbCrLf & _
			"; were changed during the session."
		''' <summary>
		''' Marker line after which every line is parsed as an alias; it must match exactly, case
		''' included, with no surrounding spaces.
		''' </summary>
		Private Const AliasToken As String = "[Aliases]"
		Private Const FileName As String = "aliases.ini"

		Public Sub New(ByVal vsAppPath As String)
			m_vsAppDataPath = vsAppPath
			' Plain concatenation, so vsAppPath needs its trailing separator: a path ending in
			' "\7.1\" gives "\7.1\Aliases\1033\aliases.ini".
			m_fileDirectory = m_vsAppDataPath & "Aliases\1033\"
			m_filePath = m_fileDirectory & FileName

			If File.Exists(m_filePath) Then
				Dim reader As StreamReader = File.OpenText(m_filePath)
				Dim collect As Boolean = False
				Dim input As String = reader.ReadLine

				Do While Not input Is Nothing
					' Collection starts on the line after the marker, because the flag is only set
					' below this check; header lines before the marker are never parsed.
					If collect Then
						' A line with no '=' or with '=' as its first character, such as a blank
						' line, throws in AliasPair and is skipped, so one bad line does not stop
						' the load.
						Try
							Dim p As New AliasPair(input)

							m_aliases.Add(p)
						Catch
						End Try
					End If
					If input = AliasToken Then
						collect = True
					End If
					input = reader.ReadLine
				Loop

				reader.Close()
			Else
				SetDefaultAliases()
			End If

			' Sorting here, whichever branch ran, lets the binary searches in Exists, Change and
			' Delete work from the start.
			m_aliases.Sort()
		End Sub

		Public Property VSAppDataPath() As String
			Get
				Return m_vsAppDataPath
			End Get
			Set(ByVal Value As String)
				m_vsAppDataPath = Value
			End Set
		End Property

		Public ReadOnly Property FilePath() As String
			Get
				Return m_filePath
			End Get
		End Property

		Public ReadOnly Property Aliases() As ArrayList
			Get
				Return m_aliases
			End Get
		End Property

		Public ReadOnly Property Commands() As ArrayList
			Get
				Return m_Commands
			End Get
		End Property

		Public Sub Save()
			' Creates the folder tree if it is missing; the delete is needed because CreateNew
			' fails when the file already exists.
			Directory.CreateDirectory(m_fileDirectory)

			File.Delete(m_filePath)

			Dim fs As FileStream = File.Open(m_filePath, FileMode.CreateNew, FileAccess.Write)
			' Unicode with its byte-order mark, as the header says; the constructor's reader
			' detects it.
			Dim w As New StreamWriter(fs, System.Text.Encoding.Unicode)

			w.Write(Header)
			' The header has no trailing line break, so this ends its last line and adds one blank
			' line before the marker.
			w.WriteLine(w.NewLine)
			w.WriteLine(AliasToken)
			For i As Integer = 0 To m_aliases.Count - 1
				Dim p As AliasPair = DirectCast(m_aliases(i), AliasPair)
				' The constructor splits at the first '=', so a shortcut containing '=' would read
				' back split at that point; a command may contain '=' freely.
				Dim s As String = p.Shortcut & "=" & p.Command

				w.WriteLine(s)
			Next
			w.Close()
		End Sub

		Public Sub Add(ByVal p As AliasPair)
			m_aliases.Add(p)
			m_aliases.Sort()
		End Sub

		Public Sub Change(ByVal old As AliasPair, ByVal [new] As AliasPair)
			' BinarySearch matches shortcut and command both, so old must be a pair present in the
			' list; a missing pair yields a negative index, which the indexer rejects.
			Dim i As Integer = m_aliases.BinarySearch(old)
			m_aliases(i) = [new]
			' The replacement may belong elsewhere in the order, so the list is re-sorted.
			m_aliases.Sort()
		End Sub

		Public Function Exists(ByVal p As AliasPair) As Boolean
			' True only for an equal shortcut and command; the same shortcut with a different
			' command counts as absent.
			Return (m_aliases.BinarySearch(p) >= 0)
		End Function

		Public Sub Delete(ByVal p As AliasPair)
			' As in Change, p must be present; removing an item leaves the rest in order, so no
			' re-sort is needed.
			Dim i As Integer = m_aliases.BinarySearch(p)
			m_aliases.RemoveAt(i)
		End Sub

		Public Sub InitializeCommands()
			Dim t As Type

			' The ProgID follows the folder suffix: a path ending in "\7.1\" picks the 7.1
			' automation object, any other path picks the 7 one.
			If VSAppDataPath.EndsWith("\7.1\") Then
				t = Type.GetTypeFromProgID("VisualStudio.DTE.7.1")
			Else
				t = Type.GetTypeFromProgID("VisualStudio.DTE.7")
			End If

			' This starts a separate IDE instance, which Quit closes again after the commands are
			' read, even when reading them fails.
			Dim vsDte As DTE = CType(Activator.CreateInstance(t, True), DTE)

			m_Commands.Clear()

			Dim c As EnvDTE.Command

			Try
				' Commands is indexed from 1, hence the loop from 1 to Count; a failure on one
				' item is caught inside the loop so the remaining items are still read.
				For i As Integer = 1 To vsDte.Commands.Count
					Try
						c = vsDte.Commands.Item(i, -1)
						' Commands with empty names are left out of the list.
						If c.Name <> "" Then
							m_Commands.Add(c.Name)
						End If
					Catch ex As Exception
						'We don't care, it's working. So we know the some type of Exception is thrown when we reach the end of the Command array.
					End Try
				Next
			Finally
				vsDte.Quit()
			End Try

			m_Commands.Sort()
		End Sub

		''' <summary>
		''' Used only when no aliases file exists; the pairs go through the trimming constructor and
		''' are sorted at the end, and "memory" and "nav" map to other aliases rather than to
		''' commands.
		''' </summary>
		Private Sub SetDefaultAliases()
			m_aliases.Clear()

			m_aliases.Add(New AliasPair("?", "Debug.Print"))
			m_aliases.Add(New AliasPair("??", "Debug.QuickWatch"))
			m_aliases.Add(New AliasPair("|", "Debug.ListPrograms"))
			m_aliases.Add(New AliasPair("~", "Debug.ListThreads"))
			m_aliases.Add(New AliasPair("AddProj", "File.AddNewProject"))
			m_aliases.Add(New AliasPair("alias", "Tools.Alias"))
			m_aliases.Add(New AliasPair("autos", "Debug.Autos"))
			m_aliases.Add(New AliasPair("bl", "Debug.Breakpoints"))
			m_aliases.Add(New AliasPair("bp", "Debug.ToggleBreakpoint"))
			m_aliases.Add(New AliasPair("callstack", "Debug.CallStack"))
			m_aliases.Add(New AliasPair("ClearBook", "Edit.ClearBookmarks"))
			m_aliases.Add(New AliasPair("close", "File.Close"))
			m_aliases.Add(New AliasPair("CloseAll", "Window.CloseAllDocuments"))
			m_aliases.Add(New AliasPair("cls", "Edit.ClearAll"))
			m_aliases.Add(New AliasPair("cmd", "View.CommandWindow"))
			m_aliases.Add(New AliasPair("code", "View.ViewCode"))
			m_aliases.Add(New AliasPair("d", "Debug.ListMemory"))
			m_aliases.Add(New AliasPair("da", "Debug.ListMemory /Ansi"))
			m_aliases.Add(New AliasPair("db", "Debug.ListMemory /Format:OneByte"))
			m_aliases.Add(New AliasPair("dc", "Debug.ListMemory /Format:FourBytes /Ansi"))
			m_aliases.Add(New AliasPair("dd", "Debug.ListMemory /Format:FourBytes"))
			m_aliases.Add(New AliasPair("DelBOL", "Edit.DeleteToBOL"))
			m_aliases.Add(New AliasPair("DelEOL", "Edit.DeleteToEOL"))
			m_aliases.Add(New AliasPair("DelHSp", "Edit.DeleteHorizontalWhiteSpace"))
			m_aliases.Add(New AliasPair("designer", "View.ViewDesigner"))
			m_aliases.Add(New AliasPair("df", "Debug.ListMemory /Format:Float"))
			m_aliases.Add(New AliasPair("disasm", "Debug.Disassembly"))
			m_aliases.Add(New AliasPair("dq", "Debug.ListMemory /Format:EightBytes"))
			m_aliases.Add(New AliasPair("du", "Debug.ListMemory /Unicode"))
			m_aliases.Add(New AliasPair("eval", "Debug.EvaluateStatement"))
			m_aliases.Add(New AliasPair("exit", "File.Exit"))
			m_aliases.Add(New AliasPair("format", "Edit.FormatSelection"))
			m_aliases.Add(New AliasPair("FullScreen", "View.FullScreen"))
			m_aliases.Add(New AliasPair("g", "Debug.Start"))
			m_aliases.Add(New AliasPair("GotoBrace", "Edit.GotoBrace"))
			m_aliases.Add(New AliasPair("GotoLn", "Edit.GoTo"))
			m_aliases.Add(New AliasPair("help", "Help.F1Help"))
			m_aliases.Add(New AliasPair("immed", "Tools.ImmediateMode"))
			m_aliases.Add(New AliasPair("InsertFile", "Edit.InsertFileAsText"))
			m_aliases.Add(New AliasPair("k", "Debug.ListCallStack"))
			m_aliases.Add(New AliasPair("kb", "Debug.ListCallStack"))
			m_aliases.Add(New AliasPair("Lcase", "Edit.MakeLowercase"))
			m_aliases.Add(New AliasPair("LineCut", "Edit.LineCut"))
			m_aliases.Add(New AliasPair("LineDel", "Edit.LineDelete"))
			m_aliases.Add(New AliasPair("ListMembers", "Edit.ListMembers"))
			m_aliases.Add(New AliasPair("locals", "Debug.Locals"))
			m_aliases.Add(New AliasPair("log", "Tools.LogCommandWindowOutput"))
			m_aliases.Add(New AliasPair("mark", "Tools.CommandWindowMarkMode"))
			m_aliases.Add(New AliasPair("memory", "memory1"))
			m_aliases.Add(New AliasPair("memory1", "Debug.Memory1"))
			m_aliases.Add(New AliasPair("memory2", "Debug.Memory2"))
			m_aliases.Add(New AliasPair("memory3", "Debug.Memory3"))
			m_aliases.Add(New AliasPair("memory4", "Debug.Memory4"))
			m_aliases.Add(New AliasPair("n", "Debug.SetRadix"))
			m_aliases.Add(New AliasPair("nav", "navigate"))
			m_aliases.Add(New AliasPair("navigate", "View.ShowWebBrowser"))
			m_aliases.Add(New AliasPair("NewProj", "File.NewProject"))
			m_aliases.Add(New AliasPair("NextBook", "Edit.NextBookmark"))
			m_aliases.Add(New AliasPair("nf", "File.NewFile"))
			m_aliases.Add(New AliasPair("np", "File.NewProject"))
			m_aliases.Add(New AliasPair("of", "File.OpenFile"))
			m_aliases.Add(New AliasPair("op", "File.OpenProject"))
			m_aliases.Add(New AliasPair("open", "File.OpenFile"))
			m_aliases.Add(New AliasPair("OutlineDefs", "Edit.CollapsetoDefinitions"))
			m_aliases.Add(New AliasPair("p", "Debug.StepOver"))
			m_aliases.Add(New AliasPair("ParamInfo", "Edit.ParameterInfo"))
			m_aliases.Add(New AliasPair("pr", "Debug.StepOut"))
			m_aliases.Add(New AliasPair("PrevBook", "Edit.PreviousBookmark"))
			m_aliases.Add(New AliasPair("print", "File.Print"))
			m_aliases.Add(New AliasPair("props", "View.PropertiesWindow"))
			m_aliases.Add(New AliasPair("q", "Debug.StopDebugging"))
			m_aliases.Add(New AliasPair("r", "Debug.ListRegisters"))
			m_aliases.Add(New AliasPair("redo", "Edit.Redo"))
			m_aliases.Add(New AliasPair("registers", "Debug.Registers"))
			m_aliases.Add(New AliasPair("rtc", "Debug.RunToCursor"))
			m_aliases.Add(New AliasPair("save", "File.SaveSelectedItems"))
			m_aliases.Add(New AliasPair("SaveAll", "File.SaveAll"))
			m_aliases.Add(New AliasPair("SaveAs", "File.SaveSelectedItemsAs"))
			m_aliases.Add(New AliasPair("shell", "Tools.Shell"))
			m_aliases.Add(New AliasPair("StopFind", "Edit.FindInFiles /stop"))
			m_aliases.Add(New AliasPair("StopOutlining", "Edit.CollapsetoDefinitions"))
			m_aliases.Add(New AliasPair("SwapAnchor", "Edit.SwapAnchor"))
			m_aliases.Add(New AliasPair("t", "Debug.StepInto"))
			m_aliases.Add(New AliasPair("tabify", "Edit.TabifySelection"))
			m_aliases.Add(New AliasPair("TaskList", "View.TaskList"))
			m_aliases.Add(New AliasPair("threads", "Debug.Threads"))
			m_aliases.Add(New AliasPair("TileH", "Window.TileHorizontally"))
			m_aliases.Add(New AliasPair("TileV", "Window.TileVertically"))
			m_aliases.Add(New AliasPair("ToggleBook", "Edit.ToggleBookmark"))
			m_aliases.Add(New AliasPair("toolbox", "View.Toolbox"))
			m_aliases.Add(New AliasPair("u", "Debug.ListDisassembly"))
			m_aliases.Add(New AliasPair("Ucase", "Edit.MakeUppercase"))
			m_aliases.Add(New AliasPair("undo", "Edit.Undo"))
			m_aliases.Add(New AliasPair("Untabify", "Edit.UntabifySelection"))
			m_aliases.Add(New AliasPair("watch", "Debug.Watch1"))
			m_aliases.Add(New AliasPair("WordWrap", "Edit.ToggleWordWrap"))

			m_aliases.Sort()
		End Sub

		''' <summary>
		''' One alias, ordered by shortcut and then by command, which is the order the binary
		''' searches in AliasManager rely on.
		''' </summary>
		Public Class AliasPair : Implements IComparable
			Private m_shortcut, m_command As String

			Public Sub New()
				Shortcut = ""
				Command = ""
			End Sub

			''' <summary>
			''' Splits at the first '=': "bp=Debug.ToggleBreakpoint" gives shortcut "bp" and command
			''' "Debug.ToggleBreakpoint". Unlike the two-argument constructor it does not trim, so
			''' "bp = X" keeps its spaces.
			''' </summary>
			Public Sub New(ByVal input As String)
				Dim i As Integer = input.IndexOf("=")

				If i > 0 Then
					Shortcut = input.Substring(0, i)
					Command = input.Substring(i + 1)
				Else
					Throw New Exception("Incorrect input format: " & " '" & input & "'")
				End If
			End Sub

			Public Sub New(ByVal shortcut As String, ByVal command As String)
				Me.Shortcut = shortcut.Trim
				Me.Command = command.Trim
			End Sub

			Public Property Shortcut() As String
				Get
					Return m_shortcut
				End Get
				Set(ByVal Value As String)
					m_shortcut = Value
				End Set
			End Property

			Public Property Command() As String
				Get
					Return m_command
				End Get
				Set(ByVal Value As String)
					m_command = Value
				End Set
			End Property

			''' <summary>
			''' A pair with a Nothing shortcut sorts after any other; obj must be an AliasPair or
			''' the cast throws. Two pairs with shortcut "k" are ordered by their commands.
			''' </summary>
			Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
				If Shortcut Is Nothing Then
					Return 1
				Else
					Dim ap As AliasPair = DirectCast(obj, AliasPair)
					Dim i As Integer = Shortcut.CompareTo(ap.Shortcut)

					If i = 0 Then
						i = Command.CompareTo(ap.Command)
					End If

					Return i
				End If
			End Function
		End Class
	End Class
End Namespace
