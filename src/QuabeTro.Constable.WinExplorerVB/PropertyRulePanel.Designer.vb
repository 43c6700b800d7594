Partial Class PropertyRulePanel
    Inherits RulePanel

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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ctlProperty As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ctlProperty = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ctlProperty
        '
        Me.ctlProperty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlProperty.Location = New System.Drawing.Point(8, 40)
        Me.ctlProperty.Name = "ctlProperty"
        Me.ctlProperty.Size = New System.Drawing.Size(88, 21)
        Me.ctlProperty.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 23)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Property Id:"
        '
        'PropertyRulePanel
        '
        Me.Controls.Add(Me.ctlProperty)
        Me.Controls.Add(Me.Label1)
        Me.Name = "PropertyRulePanel"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ctlProperty, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
