Partial Class ActionRulePanel
    Inherits RulePanel

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents ctlAction As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ctlTargetState As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ctlAction = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ctlTargetState = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ctlAction
        '
        Me.ctlAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlAction.Location = New System.Drawing.Point(8, 40)
        Me.ctlAction.Name = "ctlAction"
        Me.ctlAction.Size = New System.Drawing.Size(88, 21)
        Me.ctlAction.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 23)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Action Id:"
        '
        'ctlTargetState
        '
        Me.ctlTargetState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlTargetState.Location = New System.Drawing.Point(304, 40)
        Me.ctlTargetState.Name = "ctlTargetState"
        Me.ctlTargetState.Size = New System.Drawing.Size(112, 21)
        Me.ctlTargetState.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(304, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(96, 23)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Target State Id:"
        '
        'ActionRulePanel
        '
        Me.Controls.Add(Me.ctlTargetState)
        Me.Controls.Add(Me.ctlAction)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label6)
        Me.Name = "ActionRulePanel"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ctlAction, 0)
        Me.Controls.SetChildIndex(Me.ctlTargetState, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
