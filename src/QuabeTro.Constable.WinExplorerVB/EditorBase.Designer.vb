Partial Class EditorBase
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

    Friend WithEvents ctlCaption As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ctlCaption = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ctlCaption
        '
        Me.ctlCaption.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaption.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaption.Location = New System.Drawing.Point(0, 0)
        Me.ctlCaption.Name = "ctlCaption"
        Me.ctlCaption.Size = New System.Drawing.Size(264, 15)
        Me.ctlCaption.TabIndex = 0
        Me.ctlCaption.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'EditorBase
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(264, 74)
        Me.ControlBox = False
        Me.Controls.Add(Me.ctlCaption)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EditorBase"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class
