Partial Class AssembliesManagerFrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents assembliesLbl As System.Windows.Forms.Label
    Friend WithEvents closeCmd As System.Windows.Forms.Button
    Friend WithEvents addCmd As System.Windows.Forms.Button
    Friend WithEvents removeCmd As System.Windows.Forms.Button
    Friend WithEvents importCmd As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents assembliesLst As System.Windows.Forms.ListBox
    Friend WithEvents openAssembly As System.Windows.Forms.OpenFileDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.assembliesLst = New System.Windows.Forms.ListBox
        Me.assembliesLbl = New System.Windows.Forms.Label
        Me.closeCmd = New System.Windows.Forms.Button
        Me.addCmd = New System.Windows.Forms.Button
        Me.removeCmd = New System.Windows.Forms.Button
        Me.importCmd = New System.Windows.Forms.Button
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.openAssembly = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'assembliesLst
        '
        Me.assembliesLst.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.assembliesLst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.assembliesLst.HorizontalScrollbar = True
        Me.assembliesLst.IntegralHeight = False
        Me.assembliesLst.Location = New System.Drawing.Point(8, 24)
        Me.assembliesLst.Name = "assembliesLst"
        Me.assembliesLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.assembliesLst.Size = New System.Drawing.Size(380, 208)
        Me.assembliesLst.Sorted = True
        Me.assembliesLst.TabIndex = 0
        '
        'assembliesLbl
        '
        Me.assembliesLbl.AutoSize = True
        Me.assembliesLbl.Location = New System.Drawing.Point(8, 8)
        Me.assembliesLbl.Name = "assembliesLbl"
        Me.assembliesLbl.Size = New System.Drawing.Size(62, 16)
        Me.assembliesLbl.TabIndex = 1
        Me.assembliesLbl.Text = "Assemblies"
        '
        'closeCmd
        '
        Me.closeCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.closeCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.closeCmd.Location = New System.Drawing.Point(316, 240)
        Me.closeCmd.Name = "closeCmd"
        Me.closeCmd.TabIndex = 2
        Me.closeCmd.Text = "&Close"
        '
        'addCmd
        '
        Me.addCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.addCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addCmd.Location = New System.Drawing.Point(8, 240)
        Me.addCmd.Name = "addCmd"
        Me.addCmd.TabIndex = 3
        Me.addCmd.Text = "&Add"
        '
        'removeCmd
        '
        Me.removeCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.removeCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.removeCmd.Location = New System.Drawing.Point(88, 240)
        Me.removeCmd.Name = "removeCmd"
        Me.removeCmd.TabIndex = 4
        Me.removeCmd.Text = "&Remove"
        '
        'importCmd
        '
        Me.importCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.importCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.importCmd.Location = New System.Drawing.Point(232, 240)
        Me.importCmd.Name = "importCmd"
        Me.importCmd.TabIndex = 5
        Me.importCmd.Text = "&Import..."
        Me.ToolTip.SetToolTip(Me.importCmd, "Imports classes into editor text file")
        '
        'openAssembly
        '
        Me.openAssembly.Filter = ".NET Assemblies(*.dll;*.exe)|*.dll;*.exe"
        Me.openAssembly.Multiselect = True
        Me.openAssembly.Title = "Add assembly"
        '
        'AssembliesManagerFrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 271)
        Me.Controls.Add(Me.importCmd)
        Me.Controls.Add(Me.removeCmd)
        Me.Controls.Add(Me.addCmd)
        Me.Controls.Add(Me.closeCmd)
        Me.Controls.Add(Me.assembliesLbl)
        Me.Controls.Add(Me.assembliesLst)
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "AssembliesManagerFrm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "AssembliesManager"
        Me.ResumeLayout(False)

    End Sub

End Class
