Partial Class MsDatEditor
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose( _
     ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lowerPnl As System.Windows.Forms.Panel
    Friend WithEvents stepByStepExampleLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents changedLbl As System.Windows.Forms.Label
    Friend WithEvents saveCmd As System.Windows.Forms.Button
    Friend WithEvents refreshCmd As System.Windows.Forms.Button
    Friend WithEvents assembliesCmd As System.Windows.Forms.Button
    Friend WithEvents editor As System.Windows.Forms.RichTextBox
    Friend WithEvents fileSystemWatcher As System.IO.FileSystemWatcher
    Friend WithEvents recolorTmr As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lowerPnl = New System.Windows.Forms.Panel
        Me.stepByStepExampleLbl = New System.Windows.Forms.LinkLabel
        Me.changedLbl = New System.Windows.Forms.Label
        Me.saveCmd = New System.Windows.Forms.Button
        Me.refreshCmd = New System.Windows.Forms.Button
        Me.assembliesCmd = New System.Windows.Forms.Button
        Me.editor = New System.Windows.Forms.RichTextBox
        Me.fileSystemWatcher = New System.IO.FileSystemWatcher
        Me.recolorTmr = New System.Windows.Forms.Timer(Me.components)
        Me.lowerPnl.SuspendLayout()
        CType(Me.fileSystemWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lowerPnl
        '
        Me.lowerPnl.Controls.Add(Me.stepByStepExampleLbl)
        Me.lowerPnl.Controls.Add(Me.changedLbl)
        Me.lowerPnl.Controls.Add(Me.saveCmd)
        Me.lowerPnl.Controls.Add(Me.refreshCmd)
        Me.lowerPnl.Controls.Add(Me.assembliesCmd)
        Me.lowerPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lowerPnl.Location = New System.Drawing.Point(0, 272)
        Me.lowerPnl.Name = "lowerPnl"
        Me.lowerPnl.Size = New System.Drawing.Size(440, 40)
        Me.lowerPnl.TabIndex = 1
        '
        'stepByStepExampleLbl
        '
        Me.stepByStepExampleLbl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.stepByStepExampleLbl.AutoSize = True
        Me.stepByStepExampleLbl.LinkArea = New System.Windows.Forms.LinkArea(13, 7)
        Me.stepByStepExampleLbl.Location = New System.Drawing.Point(8, 24)
        Me.stepByStepExampleLbl.Name = "stepByStepExampleLbl"
        Me.stepByStepExampleLbl.Size = New System.Drawing.Size(113, 16)
        Me.stepByStepExampleLbl.TabIndex = 4
        Me.stepByStepExampleLbl.TabStop = True
        Me.stepByStepExampleLbl.Text = "Step by step example"
        '
        'changedLbl
        '
        Me.changedLbl.AutoSize = True
        Me.changedLbl.Location = New System.Drawing.Point(8, 2)
        Me.changedLbl.Name = "changedLbl"
        Me.changedLbl.Size = New System.Drawing.Size(50, 16)
        Me.changedLbl.TabIndex = 3
        Me.changedLbl.Text = "Changed"
        Me.changedLbl.Visible = False
        '
        'saveCmd
        '
        Me.saveCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.saveCmd.Enabled = False
        Me.saveCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.saveCmd.Location = New System.Drawing.Point(192, 8)
        Me.saveCmd.Name = "saveCmd"
        Me.saveCmd.TabIndex = 0
        Me.saveCmd.Text = "Save"
        '
        'refreshCmd
        '
        Me.refreshCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.refreshCmd.Enabled = False
        Me.refreshCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.refreshCmd.Location = New System.Drawing.Point(272, 8)
        Me.refreshCmd.Name = "refreshCmd"
        Me.refreshCmd.TabIndex = 1
        Me.refreshCmd.Text = "Refresh"
        '
        'assembliesCmd
        '
        Me.assembliesCmd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.assembliesCmd.Enabled = False
        Me.assembliesCmd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.assembliesCmd.Location = New System.Drawing.Point(352, 8)
        Me.assembliesCmd.Name = "assembliesCmd"
        Me.assembliesCmd.Size = New System.Drawing.Size(80, 23)
        Me.assembliesCmd.TabIndex = 2
        Me.assembliesCmd.Text = "Assemblies..."
        '
        'editor
        '
        Me.editor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.editor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.editor.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.editor.Location = New System.Drawing.Point(0, 0)
        Me.editor.Name = "editor"
        Me.editor.Size = New System.Drawing.Size(440, 272)
        Me.editor.TabIndex = 0
        Me.editor.Text = ""
        Me.editor.WordWrap = False
        '
        'fileSystemWatcher
        '
        Me.fileSystemWatcher.EnableRaisingEvents = True
        Me.fileSystemWatcher.Filter = "mcee_cs.dat"
        Me.fileSystemWatcher.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fileSystemWatcher.SynchronizingObject = Me
        '
        'recolorTmr
        '
        Me.recolorTmr.Interval = 500
        '
        'MsDatEditor
        '
        Me.Controls.Add(Me.editor)
        Me.Controls.Add(Me.lowerPnl)
        Me.Name = "MsDatEditor"
        Me.Size = New System.Drawing.Size(440, 312)
        Me.lowerPnl.ResumeLayout(False)
        CType(Me.fileSystemWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
