<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class EditorTests
    <Fact>
    Public Sub RefreshUILoadsTheSampleFileThroughTheRegistry()
        Using host As New EditorHost
            host.Editor.RefreshUI(host.Version)
            Assert.Equal(File.ReadAllText(host.DatPath).TrimEnd(), host.Text.Text.TrimEnd())
            Assert.False(host.Ctl(Of Label)("changedLbl").Visible)
            Assert.Empty(host.Answered)
        End Using
    End Sub
End Class
