Partial Class RulePanel
    Inherits PanelBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ctlAdd As System.Windows.Forms.Button
    Friend WithEvents ctlRemove As System.Windows.Forms.Button
    Friend WithEvents ctlList As System.Windows.Forms.ListBox
    Friend WithEvents ctlCaption As System.Windows.Forms.Label
    Friend WithEvents ctlIsEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents ctlIsVisible As System.Windows.Forms.CheckBox
    Friend WithEvents ctlState As System.Windows.Forms.ComboBox
    Friend WithEvents ctlRole As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ctlClearAll As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ctlList = New System.Windows.Forms.ListBox
        Me.ctlAdd = New System.Windows.Forms.Button
        Me.ctlRemove = New System.Windows.Forms.Button
        Me.ctlCaption = New System.Windows.Forms.Label
        Me.ctlIsEnabled = New System.Windows.Forms.CheckBox
        Me.ctlIsVisible = New System.Windows.Forms.CheckBox
        Me.ctlState = New System.Windows.Forms.ComboBox
        Me.ctlRole = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ctlClearAll = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ctlList
        '
        Me.ctlList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlList.Location = New System.Drawing.Point(8, 88)
        Me.ctlList.Name = "ctlList"
        Me.ctlList.Size = New System.Drawing.Size(408, 82)
        Me.ctlList.TabIndex = 7
        '
        'ctlAdd
        '
        Me.ctlAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlAdd.Location = New System.Drawing.Point(352, 64)
        Me.ctlAdd.Name = "ctlAdd"
        Me.ctlAdd.Size = New System.Drawing.Size(64, 23)
        Me.ctlAdd.TabIndex = 6
        Me.ctlAdd.Text = "Add"
        '
        'ctlRemove
        '
        Me.ctlRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlRemove.Location = New System.Drawing.Point(352, 176)
        Me.ctlRemove.Name = "ctlRemove"
        Me.ctlRemove.Size = New System.Drawing.Size(64, 23)
        Me.ctlRemove.TabIndex = 9
        Me.ctlRemove.Text = "Remove"
        '
        'ctlCaption
        '
        Me.ctlCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlCaption.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaption.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaption.Location = New System.Drawing.Point(0, 0)
        Me.ctlCaption.Name = "ctlCaption"
        Me.ctlCaption.Size = New System.Drawing.Size(424, 16)
        Me.ctlCaption.TabIndex = 10
        '
        'ctlIsEnabled
        '
        Me.ctlIsEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ctlIsEnabled.Checked = True
        Me.ctlIsEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ctlIsEnabled.Location = New System.Drawing.Point(104, 64)
        Me.ctlIsEnabled.Name = "ctlIsEnabled"
        Me.ctlIsEnabled.Size = New System.Drawing.Size(88, 24)
        Me.ctlIsEnabled.TabIndex = 5
        Me.ctlIsEnabled.Text = "Is Eabled:"
        '
        'ctlIsVisible
        '
        Me.ctlIsVisible.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ctlIsVisible.Checked = True
        Me.ctlIsVisible.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ctlIsVisible.Location = New System.Drawing.Point(8, 64)
        Me.ctlIsVisible.Name = "ctlIsVisible"
        Me.ctlIsVisible.Size = New System.Drawing.Size(88, 24)
        Me.ctlIsVisible.TabIndex = 4
        Me.ctlIsVisible.Text = "Is Visible:"
        '
        'ctlState
        '
        Me.ctlState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlState.Location = New System.Drawing.Point(200, 40)
        Me.ctlState.Name = "ctlState"
        Me.ctlState.Size = New System.Drawing.Size(96, 21)
        Me.ctlState.TabIndex = 2
        '
        'ctlRole
        '
        Me.ctlRole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlRole.Location = New System.Drawing.Point(104, 40)
        Me.ctlRole.Name = "ctlRole"
        Me.ctlRole.Size = New System.Drawing.Size(88, 21)
        Me.ctlRole.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(104, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 23)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "Role Id:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(200, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 23)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "State Id:"
        '
        'ctlClearAll
        '
        Me.ctlClearAll.Location = New System.Drawing.Point(8, 176)
        Me.ctlClearAll.Name = "ctlClearAll"
        Me.ctlClearAll.Size = New System.Drawing.Size(64, 23)
        Me.ctlClearAll.TabIndex = 8
        Me.ctlClearAll.Text = "Clear All"
        '
        'RulePanel
        '
        Me.Controls.Add(Me.ctlClearAll)
        Me.Controls.Add(Me.ctlState)
        Me.Controls.Add(Me.ctlRole)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ctlIsEnabled)
        Me.Controls.Add(Me.ctlIsVisible)
        Me.Controls.Add(Me.ctlCaption)
        Me.Controls.Add(Me.ctlRemove)
        Me.Controls.Add(Me.ctlAdd)
        Me.Controls.Add(Me.ctlList)
        Me.Name = "RulePanel"
        Me.Size = New System.Drawing.Size(424, 200)
        Me.ResumeLayout(False)

    End Sub

End Class
