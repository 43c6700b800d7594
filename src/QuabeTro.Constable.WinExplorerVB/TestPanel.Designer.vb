Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestPanel
    Inherits PanelBase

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

    Friend WithEvents ctlCurrentActionRules As RulesGrid
    Friend WithEvents ctlCaptionUp As System.Windows.Forms.Label
    Friend WithEvents ctlCurrentRoles As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ctlCurrentState As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ctlView As System.Windows.Forms.Button
    Friend WithEvents ctlCaptionDown As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ctlCurrentPropertyRules As RulesGrid
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ctlExecutedActionsLog As System.Windows.Forms.TextBox
    Friend WithEvents ctlPanelUp As System.Windows.Forms.Panel
    Friend WithEvents ctlPanelDown As System.Windows.Forms.Panel
    Friend WithEvents ctlSplitter As System.Windows.Forms.Splitter
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ctlCurrentActionRules = New QuabeTro.Constable.WinExplorerVB.RulesGrid
        Me.ctlCaptionUp = New System.Windows.Forms.Label
        Me.ctlCurrentRoles = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ctlCurrentState = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ctlView = New System.Windows.Forms.Button
        Me.ctlCaptionDown = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ctlCurrentPropertyRules = New QuabeTro.Constable.WinExplorerVB.RulesGrid
        Me.Label4 = New System.Windows.Forms.Label
        Me.ctlExecutedActionsLog = New System.Windows.Forms.TextBox
        Me.ctlPanelUp = New System.Windows.Forms.Panel
        Me.ctlPanelDown = New System.Windows.Forms.Panel
        Me.ctlSplitter = New System.Windows.Forms.Splitter
        Me.ctlPanelUp.SuspendLayout()
        Me.ctlPanelDown.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlCurrentActionRules
        '
        Me.ctlCurrentActionRules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ctlCurrentActionRules.AutoScroll = True
        Me.ctlCurrentActionRules.BackColor = System.Drawing.SystemColors.Control
        Me.ctlCurrentActionRules.DataSource = Nothing
        Me.ctlCurrentActionRules.Location = New System.Drawing.Point(8, 160)
        Me.ctlCurrentActionRules.Name = "ctlCurrentActionRules"
        Me.ctlCurrentActionRules.Size = New System.Drawing.Size(336, 152)
        Me.ctlCurrentActionRules.TabIndex = 5
        '
        'ctlCaptionUp
        '
        Me.ctlCaptionUp.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaptionUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlCaptionUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaptionUp.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaptionUp.Location = New System.Drawing.Point(0, 0)
        Me.ctlCaptionUp.Name = "ctlCaptionUp"
        Me.ctlCaptionUp.Size = New System.Drawing.Size(760, 16)
        Me.ctlCaptionUp.TabIndex = 1
        Me.ctlCaptionUp.Text = "View available Actions and Properties for current Role and State"
        '
        'ctlCurrentRoles
        '
        Me.ctlCurrentRoles.HorizontalScrollbar = True
        Me.ctlCurrentRoles.Location = New System.Drawing.Point(8, 40)
        Me.ctlCurrentRoles.Name = "ctlCurrentRoles"
        Me.ctlCurrentRoles.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.ctlCurrentRoles.Size = New System.Drawing.Size(120, 82)
        Me.ctlCurrentRoles.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Roles:"
        '
        'ctlCurrentState
        '
        Me.ctlCurrentState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ctlCurrentState.Location = New System.Drawing.Point(144, 40)
        Me.ctlCurrentState.Name = "ctlCurrentState"
        Me.ctlCurrentState.Size = New System.Drawing.Size(121, 21)
        Me.ctlCurrentState.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(144, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Current State:"
        '
        'ctlView
        '
        Me.ctlView.Location = New System.Drawing.Point(288, 40)
        Me.ctlView.Name = "ctlView"
        Me.ctlView.Size = New System.Drawing.Size(80, 23)
        Me.ctlView.TabIndex = 4
        Me.ctlView.Text = "&View"
        '
        'ctlCaptionDown
        '
        Me.ctlCaptionDown.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaptionDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaptionDown.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaptionDown.Location = New System.Drawing.Point(0, 136)
        Me.ctlCaptionDown.Name = "ctlCaptionDown"
        Me.ctlCaptionDown.Size = New System.Drawing.Size(360, 16)
        Me.ctlCaptionDown.TabIndex = 7
        Me.ctlCaptionDown.Text = "Available Actions:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label3.Location = New System.Drawing.Point(368, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(352, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Available Properties:"
        '
        'ctlCurrentPropertyRules
        '
        Me.ctlCurrentPropertyRules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ctlCurrentPropertyRules.AutoScroll = True
        Me.ctlCurrentPropertyRules.BackColor = System.Drawing.SystemColors.Control
        Me.ctlCurrentPropertyRules.DataSource = Nothing
        Me.ctlCurrentPropertyRules.Location = New System.Drawing.Point(376, 160)
        Me.ctlCurrentPropertyRules.Name = "ctlCurrentPropertyRules"
        Me.ctlCurrentPropertyRules.Size = New System.Drawing.Size(336, 152)
        Me.ctlCurrentPropertyRules.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label4.Location = New System.Drawing.Point(0, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(760, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Log of executed actions:"
        '
        'ctlExecutedActionsLog
        '
        Me.ctlExecutedActionsLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlExecutedActionsLog.Location = New System.Drawing.Point(8, 32)
        Me.ctlExecutedActionsLog.Multiline = True
        Me.ctlExecutedActionsLog.Name = "ctlExecutedActionsLog"
        Me.ctlExecutedActionsLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ctlExecutedActionsLog.Size = New System.Drawing.Size(744, 136)
        Me.ctlExecutedActionsLog.TabIndex = 10
        Me.ctlExecutedActionsLog.Text = ""
        '
        'ctlPanelUp
        '
        Me.ctlPanelUp.Controls.Add(Me.ctlCurrentState)
        Me.ctlPanelUp.Controls.Add(Me.ctlCurrentRoles)
        Me.ctlPanelUp.Controls.Add(Me.ctlView)
        Me.ctlPanelUp.Controls.Add(Me.Label1)
        Me.ctlPanelUp.Controls.Add(Me.Label2)
        Me.ctlPanelUp.Controls.Add(Me.ctlCaptionUp)
        Me.ctlPanelUp.Controls.Add(Me.ctlCurrentActionRules)
        Me.ctlPanelUp.Controls.Add(Me.ctlCurrentPropertyRules)
        Me.ctlPanelUp.Controls.Add(Me.ctlCaptionDown)
        Me.ctlPanelUp.Controls.Add(Me.Label3)
        Me.ctlPanelUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlPanelUp.Location = New System.Drawing.Point(0, 0)
        Me.ctlPanelUp.Name = "ctlPanelUp"
        Me.ctlPanelUp.Size = New System.Drawing.Size(760, 320)
        Me.ctlPanelUp.TabIndex = 11
        '
        'ctlPanelDown
        '
        Me.ctlPanelDown.Controls.Add(Me.Label4)
        Me.ctlPanelDown.Controls.Add(Me.ctlExecutedActionsLog)
        Me.ctlPanelDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPanelDown.Location = New System.Drawing.Point(0, 320)
        Me.ctlPanelDown.Name = "ctlPanelDown"
        Me.ctlPanelDown.Size = New System.Drawing.Size(760, 176)
        Me.ctlPanelDown.TabIndex = 12
        '
        'ctlSplitter
        '
        Me.ctlSplitter.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlSplitter.Location = New System.Drawing.Point(0, 320)
        Me.ctlSplitter.MinExtra = 75
        Me.ctlSplitter.MinSize = 200
        Me.ctlSplitter.Name = "ctlSplitter"
        Me.ctlSplitter.Size = New System.Drawing.Size(760, 5)
        Me.ctlSplitter.TabIndex = 13
        Me.ctlSplitter.TabStop = False
        '
        'TestPanel
        '
        Me.Controls.Add(Me.ctlSplitter)
        Me.Controls.Add(Me.ctlPanelDown)
        Me.Controls.Add(Me.ctlPanelUp)
        Me.Name = "TestPanel"
        Me.Size = New System.Drawing.Size(760, 496)
        Me.ctlPanelUp.ResumeLayout(False)
        Me.ctlPanelDown.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
