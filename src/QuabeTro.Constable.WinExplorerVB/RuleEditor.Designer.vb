Partial Class RuleEditor
    Inherits EditorBase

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

    Friend WithEvents ctlIsVisible As System.Windows.Forms.CheckBox
    Friend WithEvents ctlIsEnabled As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ctlIsVisible = New System.Windows.Forms.CheckBox
        Me.ctlIsEnabled = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'ctlIsVisible
        '
        Me.ctlIsVisible.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ctlIsVisible.Location = New System.Drawing.Point(8, 32)
        Me.ctlIsVisible.Name = "ctlIsVisible"
        Me.ctlIsVisible.TabIndex = 1
        Me.ctlIsVisible.Text = "IsVisible:"
        '
        'ctlIsEnabled
        '
        Me.ctlIsEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ctlIsEnabled.Location = New System.Drawing.Point(144, 32)
        Me.ctlIsEnabled.Name = "ctlIsEnabled"
        Me.ctlIsEnabled.TabIndex = 2
        Me.ctlIsEnabled.Text = "IsEnabled:"
        '
        'RuleEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(264, 74)
        Me.ControlBox = False
        Me.Controls.Add(Me.ctlIsEnabled)
        Me.Controls.Add(Me.ctlIsVisible)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RuleEditor"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class
