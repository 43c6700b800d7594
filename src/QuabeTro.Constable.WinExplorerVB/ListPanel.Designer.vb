Partial Class ListPanel
    Inherits PanelBase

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

    Friend WithEvents ctlList As System.Windows.Forms.ListBox
    Friend WithEvents ctlAdd As System.Windows.Forms.Button
    Friend WithEvents ctlNewText As System.Windows.Forms.TextBox
    Friend WithEvents ctlRemove As System.Windows.Forms.Button
    Friend WithEvents ctlCaption As System.Windows.Forms.Label
    Friend WithEvents ctlClearAll As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ctlList = New System.Windows.Forms.ListBox
        Me.ctlAdd = New System.Windows.Forms.Button
        Me.ctlNewText = New System.Windows.Forms.TextBox
        Me.ctlRemove = New System.Windows.Forms.Button
        Me.ctlCaption = New System.Windows.Forms.Label
        Me.ctlClearAll = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ctlList
        '
        Me.ctlList.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.ctlList.Location = New System.Drawing.Point(8, 48)
        Me.ctlList.Name = "ctlList"
        Me.ctlList.Size = New System.Drawing.Size(176, 121)
        Me.ctlList.TabIndex = 3
        '
        'ctlAdd
        '
        Me.ctlAdd.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.ctlAdd.BackColor = System.Drawing.SystemColors.Control
        Me.ctlAdd.Location = New System.Drawing.Point(120, 24)
        Me.ctlAdd.Name = "ctlAdd"
        Me.ctlAdd.Size = New System.Drawing.Size(64, 23)
        Me.ctlAdd.TabIndex = 2
        Me.ctlAdd.Text = "Add"
        '
        'ctlNewText
        '
        Me.ctlNewText.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.ctlNewText.Location = New System.Drawing.Point(8, 24)
        Me.ctlNewText.Name = "ctlNewText"
        Me.ctlNewText.Size = New System.Drawing.Size(104, 20)
        Me.ctlNewText.TabIndex = 1
        Me.ctlNewText.Text = ""
        '
        'ctlRemove
        '
        Me.ctlRemove.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.ctlRemove.BackColor = System.Drawing.SystemColors.Control
        Me.ctlRemove.Location = New System.Drawing.Point(120, 176)
        Me.ctlRemove.Name = "ctlRemove"
        Me.ctlRemove.Size = New System.Drawing.Size(64, 23)
        Me.ctlRemove.TabIndex = 5
        Me.ctlRemove.Text = "Remove"
        '
        'ctlCaption
        '
        Me.ctlCaption.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaption.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaption.Location = New System.Drawing.Point(0, 0)
        Me.ctlCaption.Name = "ctlCaption"
        Me.ctlCaption.Size = New System.Drawing.Size(192, 16)
        Me.ctlCaption.TabIndex = 6
        '
        'ctlClearAll
        '
        Me.ctlClearAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.ctlClearAll.Location = New System.Drawing.Point(8, 176)
        Me.ctlClearAll.Name = "ctlClearAll"
        Me.ctlClearAll.Size = New System.Drawing.Size(64, 23)
        Me.ctlClearAll.TabIndex = 4
        Me.ctlClearAll.Text = "Clear All"
        '
        'ListPanel
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.ctlClearAll)
        Me.Controls.Add(Me.ctlCaption)
        Me.Controls.Add(Me.ctlRemove)
        Me.Controls.Add(Me.ctlNewText)
        Me.Controls.Add(Me.ctlAdd)
        Me.Controls.Add(Me.ctlList)
        Me.Name = "ListPanel"
        Me.Size = New System.Drawing.Size(192, 200)
        Me.ResumeLayout(False)

    End Sub

End Class
