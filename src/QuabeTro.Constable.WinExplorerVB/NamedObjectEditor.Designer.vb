Partial Class NamedObjectEditor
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

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ctlName As System.Windows.Forms.TextBox
    Friend WithEvents ctlDescription As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ctlName = New System.Windows.Forms.TextBox
        Me.ctlDescription = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Name:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Description:"
        '
        'ctlName
        '
        Me.ctlName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlName.Location = New System.Drawing.Point(72, 24)
        Me.ctlName.Name = "ctlName"
        Me.ctlName.Size = New System.Drawing.Size(184, 20)
        Me.ctlName.TabIndex = 4
        Me.ctlName.Text = ""
        '
        'ctlDescription
        '
        Me.ctlDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlDescription.Location = New System.Drawing.Point(72, 48)
        Me.ctlDescription.Name = "ctlDescription"
        Me.ctlDescription.Size = New System.Drawing.Size(184, 20)
        Me.ctlDescription.TabIndex = 5
        Me.ctlDescription.Text = ""
        '
        'NamedObjectEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(264, 74)
        Me.Controls.Add(Me.ctlDescription)
        Me.Controls.Add(Me.ctlName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Name = "NamedObjectEditor"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.ctlName, 0)
        Me.Controls.SetChildIndex(Me.ctlDescription, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
