Partial Class ImporClassesFrm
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

    Private components As System.ComponentModel.IContainer

    'used by the Windows Form Designer to 
    'modify the form. Do not modify it 
    'using the code editor.
    Friend WithEvents infoLbl As System.Windows.Forms.Label
    Friend WithEvents cancelCmd As System.Windows.Forms.Button
    Friend WithEvents importCmd As System.Windows.Forms.Button
    Friend WithEvents classesLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents selectAll As System.Windows.Forms.Button
    Friend WithEvents unselectAllCmd As System.Windows.Forms.Button
    Friend WithEvents invertSelectionCmd As System.Windows.Forms.Button
    Friend WithEvents nsSeparatedChk As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.infoLbl = New System.Windows.Forms.Label
        Me.classesLst = New System.Windows.Forms.CheckedListBox
        Me.cancelCmd = New System.Windows.Forms.Button
        Me.importCmd = New System.Windows.Forms.Button
        Me.selectAll = New System.Windows.Forms.Button
        Me.unselectAllCmd = New System.Windows.Forms.Button
        Me.invertSelectionCmd = New System.Windows.Forms.Button
        Me.nsSeparatedChk = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'infoLbl
        '
        Me.infoLbl.Location = New System.Drawing.Point(8, 8)
        Me.infoLbl.Name = "infoLbl"
        Me.infoLbl.Size = New System.Drawing.Size(100, 16)
        Me.infoLbl.TabIndex = 0
        Me.infoLbl.Text = "Classes to import"
        '
        'classesLst
        '
        Me.classesLst.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.classesLst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.classesLst.CheckOnClick = True
        Me.classesLst.IntegralHeight = False
        Me.classesLst.Location = New System.Drawing.Point(8, 24)
        Me.classesLst.Name = "classesLst"
        Me.classesLst.Size = New System.Drawing.Size(552, 208)
        Me.classesLst.Sorted = True
        Me.classesLst.TabIndex = 1
        '
        'cancelCmd
        '
        Me.cancelCmd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.cancelCmd.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelCmd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cancelCmd.Location = New System.Drawing.Point(480, 240)
        Me.cancelCmd.Name = "cancelCmd"
        Me.cancelCmd.TabIndex = 2
        Me.cancelCmd.Text = "&Cancel"
        '
        'importCmd
        '
        Me.importCmd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.importCmd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.importCmd.Location = New System.Drawing.Point(400, 240)
        Me.importCmd.Name = "importCmd"
        Me.importCmd.TabIndex = 3
        Me.importCmd.Text = "&Import"
        '
        'selectAll
        '
        Me.selectAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.selectAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.selectAll.Location = New System.Drawing.Point(8, 240)
        Me.selectAll.Name = "selectAll"
        Me.selectAll.TabIndex = 4
        Me.selectAll.Text = "Select &All"
        '
        'unselectAllCmd
        '
        Me.unselectAllCmd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.unselectAllCmd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.unselectAllCmd.Location = New System.Drawing.Point(88, 240)
        Me.unselectAllCmd.Name = "unselectAllCmd"
        Me.unselectAllCmd.TabIndex = 5
        Me.unselectAllCmd.Text = "&Unselect All"
        '
        'invertSelectionCmd
        '
        Me.invertSelectionCmd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.invertSelectionCmd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.invertSelectionCmd.Location = New System.Drawing.Point(168, 240)
        Me.invertSelectionCmd.Name = "invertSelectionCmd"
        Me.invertSelectionCmd.TabIndex = 6
        Me.invertSelectionCmd.Text = "&Invert"
        '
        'nsSeparatedChk
        '
        Me.nsSeparatedChk.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.nsSeparatedChk.Checked = True
        Me.nsSeparatedChk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.nsSeparatedChk.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.nsSeparatedChk.Location = New System.Drawing.Point(248, 240)
        Me.nsSeparatedChk.Name = "nsSeparatedChk"
        Me.nsSeparatedChk.Size = New System.Drawing.Size(152, 24)
        Me.nsSeparatedChk.TabIndex = 7
        Me.nsSeparatedChk.Text = "Namespace separated"
        '
        'ImporClassesFrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cancelCmd
        Me.ClientSize = New System.Drawing.Size(568, 271)
        Me.Controls.Add(Me.nsSeparatedChk)
        Me.Controls.Add(Me.invertSelectionCmd)
        Me.Controls.Add(Me.unselectAllCmd)
        Me.Controls.Add(Me.selectAll)
        Me.Controls.Add(Me.importCmd)
        Me.Controls.Add(Me.cancelCmd)
        Me.Controls.Add(Me.classesLst)
        Me.Controls.Add(Me.infoLbl)
        Me.MinimumSize = New System.Drawing.Size(576, 300)
        Me.Name = "ImporClassesFrm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Import classes"
        Me.ResumeLayout(False)

    End Sub

End Class
