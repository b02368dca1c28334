<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Start, save, refresh, reload on outside change and settings of the editor.</summary>
Public Class EditorTests
    Private Shared ReadOnly Mscorlib As String = GetType(Object).Assembly.Location
    Private Shared ReadOnly Drawing As String = GetType(Point).Assembly.Location

    <Fact>
    Public Sub RefreshUILoadsTheSampleFileThroughTheRegistry()
        Using host As New EditorHost
            host.Editor.RefreshUI(host.Version)
            ' RefreshUI finds the install folder through the registry value the host wrote.
            ' Trailing whitespace is ignored when comparing the loaded text with the file.
            Assert.Equal(File.ReadAllText(host.DatPath).TrimEnd(), host.Text.Text.TrimEnd())
            Assert.False(host.Ctl(Of Label)("changedLbl").Visible)
            ' A normal load shows no message box.
            Assert.Empty(host.Answered)
        End Using
    End Sub

    <Fact>
    Public Sub AVersionWithoutRegistryEntryThrowsForTheUser()
        Using host As New EditorHost
            Dim ex As ApplicationException = Assert.Throws(Of ApplicationException)(Sub() host.Editor.RefreshUI("no-such-version"))
            ' Program.Main catches this exception type and shows its message, so the exact text is
            ' what the user sees.
            Assert.Equal("Can't find VsNet registry entry (InstallDir)", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingFileDisablesSaveAndSaveWritesNothing()
        Using host As New EditorHost(withFile:=False)
            host.Editor.RefreshUI(host.Version)
            ' A missing file is reported once, in a message box captioned "Save", and the Save
            ' button is disabled.
            Assert.Equal({"Save"}, host.Answered)
            Assert.False(host.Ctl(Of Button)("saveCmd").Enabled)
            host.Text.AppendText("<System.String>=<Length>")
            ' Even when called directly, Save still creates no file.
            host.Editor.Save()
            Assert.False(File.Exists(host.DatPath))
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesTheTextAndClearsChangedButNothingWithoutChanges()
        Using host As New EditorHost
            host.Editor.RefreshUI(host.Version)
            File.Delete(host.DatPath)
            host.Ctl(Of Button)("saveCmd").PerformClick()
            ' With no edits since loading, Save writes nothing, which the deleted file makes
            ' visible.
            Assert.False(File.Exists(host.DatPath))

            host.Text.AppendText(vbLf & "<System.Int32>=")
            Assert.True(host.Ctl(Of Label)("changedLbl").Visible)
            host.Ctl(Of Button)("saveCmd").PerformClick()
            ' Once the text has changed, Save writes it exactly and hides the changed label.
            Assert.Equal(host.Text.Text, File.ReadAllText(host.DatPath))
            Assert.False(host.Ctl(Of Label)("changedLbl").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshLoadsTheFileAgainOnlyWhenLosingChangesIsConfirmed()
        Using host As New EditorHost
            host.Editor.RefreshUI(host.Version)
            host.Text.AppendText("junk")
            ' The host answers No by default, so the refresh keeps the unsaved "junk".
            host.Ctl(Of Button)("refreshCmd").PerformClick()
            Assert.Contains("junk", host.Text.Text)

            host.Answer = DialogResult.Yes
            host.Ctl(Of Button)("refreshCmd").PerformClick()
            ' Both refreshes ask first, each with the caption "Refresh".
            Assert.Equal({"Refresh", "Refresh"}, host.Answered)
            Assert.Equal(File.ReadAllText(host.DatPath).TrimEnd(), host.Text.Text.TrimEnd())
            Assert.False(host.Ctl(Of Label)("changedLbl").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AnOutsideChangeOffersAReloadAtOnceOrWhenTheFormIsActivatedAgain()
        Using host As New EditorHost
            ' Moved into a panel that is not on a form yet, the editor still tracks its form.
            Dim panel As New Panel
            panel.Controls.Add(host.Editor)
            host.Form.Controls.Add(panel)
            host.Editor.RefreshUI(host.Version)
            host.Answer = DialogResult.Yes
            File.AppendAllText(host.DatPath, "<System.Int32>=" & vbLf)
            Dim until As Date = Date.Now.AddSeconds(10)
            ' The change is noticed some time after the write, so the test waits up to ten seconds
            ' for the offer.
            While host.Answered.Count = 0 AndAlso Date.Now < until
                EditorHost.Pump(50)
            End While
            Assert.Contains("Reload", host.Answered)
            Assert.Contains("<System.Int32>=", host.Text.Text)

            ' Waiting here lets any late notice from the first write pass before the form is
            ' deactivated.
            EditorHost.Pump(1500)
            host.Form.RaiseDeactivate()
            Dim offers As Integer = host.Answered.Count
            File.AppendAllText(host.DatPath, "<System.Int64>=" & vbLf)
            EditorHost.Pump(3000)
            ' While the form is inactive, the change is held back and no offer appears.
            Assert.Equal(offers, host.Answered.Count)
            host.Form.RaiseActivated()
            ' Activation makes the offer at once, before RaiseActivated returns, and accepting it
            ' reloads the file.
            Assert.Equal(offers + 1, host.Answered.Count)
            Assert.Contains("<System.Int64>=", host.Text.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveSettingsWritesTheListThatTheNextRefreshUIReadsAndABadFileGivesTheDefaults()
        Dim version As String
        Using host As New EditorHost
            version = host.Version
            host.Editor.RefreshUI(host.Version)
            host.Editor.SaveSettings()
            Using s As Stream = File.OpenRead(host.SettingsPath)
                Dim saved As MsDatSettings = DirectCast(New Xml.Serialization.XmlSerializer(GetType(MsDatSettings)).Deserialize(s), MsDatSettings)
                ' With no settings file yet, the saved list holds the runtime's mscorlib alone.
                Assert.Equal({Mscorlib}, saved.AssemblyPaths.ToArray())
            End Using

            ' WriteSettings overwrites the file for this version after SaveSettings has run.
            host.WriteSettings(Mscorlib, Drawing)
        End Using
        Using other As New EditorHost
            ' The second host refreshes with the first host's version id, whose registry entry is
            ' still present, and so picks up that saved list, which includes Drawing.
            other.Editor.RefreshUI(version)
            Assert.True(other.IsBold("System.Drawing.Point"))

            File.WriteAllText(other.SettingsPath, "not xml")
            other.Editor.RefreshUI(other.Version)
            ' Unreadable settings are reported once, under the caption "Load settings", and the
            ' defaults are used: ArrayList is known, Point is not.
            Assert.Equal({"Load settings"}, other.Answered)
            Assert.False(other.IsBold("System.Drawing.Point"))
            Assert.True(other.IsBold("System.Collections.ArrayList"))
        End Using
    End Sub
End Class
