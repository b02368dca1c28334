' Lets the user edit the list of assembly paths held in the settings object, and start a class
' import from the chosen assemblies. After every add or remove, the list box is rebuilt from
' mSettings.AssemblyPaths, so the settings hold the state and the list only mirrors it. mChanged
' records that paths were edited and is read through HasChanges. Import passes the selected paths
' to ImporClassesFrm and, on OK, hands its Generated result to the master editor.
Imports System.Reflection

Public Class AssembliesManagerFrm

    Private mSettings As MsDatSettings
    Private mMaster As MsDatEditor
    Private mChanged As Boolean

    ''' <summary>
    ''' This constructor leaves mSettings and mMaster as Nothing and does not call FillList.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal master As MsDatEditor, ByVal settings As MsDatSettings)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mSettings = settings
        mMaster = master

        FillList()
    End Sub

    Private Sub FillList()
        Me.assembliesLst.Items.Clear()
        Dim path As String
        For Each path In mSettings.AssemblyPaths
            Me.assembliesLst.Items.Add(path)
        Next
    End Sub

    Private Sub closeCmd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles closeCmd.Click
        ' Closing always reports OK, so whether the paths were edited can only be learned from
        ' HasChanges.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub addCmd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles addCmd.Click
        If Me.openAssembly.ShowDialog(Me) = DialogResult.OK Then
            Dim path As String
            For Each path In openAssembly.FileNames
                ' Each file is added on its own, so a file that fails only shows a warning and the
                ' remaining files are still added.
                AddAssembly(path)
            Next
            FillList()
            ' This is set even when every add failed.
            mChanged = True
        End If
    End Sub

    Private Sub AddAssembly(ByVal path As String)
        Try
            mSettings.AddAssemblyPath(path)
        Catch ex As Exception
            MessageBox.Show("An error occured while loading assembly " & path & "." & _
            Environment.NewLine & ex.Message, "AddAssembly", MessageBoxButtons.OK, _
             MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub removeCmd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles removeCmd.Click
        Dim path As String
        For Each path In assembliesLst.SelectedItems
            ' Paths are removed from the settings collection, not from the list box, so
            ' SelectedItems does not change during the loop; FillList then rebuilds the list.
            mSettings.AssemblyPaths.Remove(path)
        Next
        mChanged = True
        FillList()
    End Sub

    Private Sub importCmd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles importCmd.Click
        ' The array is sized to the selection count; with nothing selected the upper bound is -1
        ' and the array is empty.
        Dim selected(assembliesLst.SelectedItems.Count - 1) As String
        Dim i As Integer = 0
        For Each path As String In assembliesLst.SelectedItems
            selected(i) = path
            i = i + 1
        Next

        Dim importFrm As New ImporClassesFrm(selected)
        Try
            Dim res As DialogResult = importFrm.ShowDialog(Me)
            If res = DialogResult.OK Then
                mMaster.ImportClasses(importFrm.Generated)
            End If
        Finally
            ' The import form is disposed even if ImportClasses throws.
            importFrm.Dispose()
        End Try
    End Sub

    Private Sub assembliesLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles assembliesLst.SelectedIndexChanged

    End Sub

    Private Sub assembliesLst_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles assembliesLst.DoubleClick
        ' A double-click starts an import only when a row is selected.
        If Me.assembliesLst.SelectedIndex >= 0 Then
            Me.importCmd.PerformClick()
        End If
    End Sub

    ReadOnly Property HasChanges() As Boolean
        Get
            Return mChanged
        End Get
    End Property
End Class
