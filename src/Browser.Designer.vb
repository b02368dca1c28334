Partial Class Browser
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

    Friend WithEvents listBox As System.Windows.Forms.ListBox
    Friend WithEvents statusBar As System.Windows.Forms.StatusBar
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.listBox = New System.Windows.Forms.ListBox
        Me.statusBar = New System.Windows.Forms.StatusBar
        Me.SuspendLayout()
        '
        'listBox
        '
        Me.listBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.listBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listBox.IntegralHeight = False
        Me.listBox.Location = New System.Drawing.Point(0, 0)
        Me.listBox.Name = "listBox"
        Me.listBox.Size = New System.Drawing.Size(352, 168)
        Me.listBox.TabIndex = 0
        '
        'statusBar
        '
        Me.statusBar.Location = New System.Drawing.Point(0, 168)
        Me.statusBar.Name = "statusBar"
        Me.statusBar.Size = New System.Drawing.Size(352, 16)
        Me.statusBar.TabIndex = 1
        Me.statusBar.Visible = False
        '
        'Browser
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(352, 184)
        Me.Controls.Add(Me.listBox)
        Me.Controls.Add(Me.statusBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Browser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Browser"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
