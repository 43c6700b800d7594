Partial Class WinExplorer
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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

    Friend WithEvents TabStrip As System.Windows.Forms.TabControl
    Friend WithEvents TabEdit As System.Windows.Forms.TabPage
    Friend WithEvents TabTest As System.Windows.Forms.TabPage
    Friend WithEvents TabXml As System.Windows.Forms.TabPage
    Friend WithEvents ctlRoles As RolesPanel
    Friend WithEvents ctlStates As StatesPanel
    Friend WithEvents ctlActions As ActionsPanel
    Friend WithEvents ctlProperties As PropertiesPanel
    Friend WithEvents ctlActionRules As ActionRulePanel
    Friend WithEvents ctlPropertyRules As PropertyRulePanel
    Friend WithEvents ctlClearModel As System.Windows.Forms.Button
    Friend WithEvents ctlResetModel As System.Windows.Forms.Button
    Friend WithEvents ctlXmlPanel As XmlPanel
    Friend WithEvents ctlTestPanel As TestPanel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabStrip = New System.Windows.Forms.TabControl
        Me.TabEdit = New System.Windows.Forms.TabPage
        Me.ctlActionRules = New QuabeTro.Constable.WinExplorerVB.ActionRulePanel
        Me.ctlPropertyRules = New QuabeTro.Constable.WinExplorerVB.PropertyRulePanel
        Me.ctlProperties = New QuabeTro.Constable.WinExplorerVB.PropertiesPanel
        Me.ctlActions = New QuabeTro.Constable.WinExplorerVB.ActionsPanel
        Me.ctlStates = New QuabeTro.Constable.WinExplorerVB.StatesPanel
        Me.ctlRoles = New QuabeTro.Constable.WinExplorerVB.RolesPanel
        Me.ctlResetModel = New System.Windows.Forms.Button
        Me.ctlClearModel = New System.Windows.Forms.Button
        Me.TabTest = New System.Windows.Forms.TabPage
        Me.ctlTestPanel = New QuabeTro.Constable.WinExplorerVB.TestPanel
        Me.TabXml = New System.Windows.Forms.TabPage
        Me.ctlXmlPanel = New QuabeTro.Constable.WinExplorerVB.XmlPanel
        Me.TabStrip.SuspendLayout()
        Me.TabEdit.SuspendLayout()
        Me.TabTest.SuspendLayout()
        Me.TabXml.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabStrip
        '
        Me.TabStrip.Controls.Add(Me.TabEdit)
        Me.TabStrip.Controls.Add(Me.TabTest)
        Me.TabStrip.Controls.Add(Me.TabXml)
        Me.TabStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStrip.HotTrack = True
        Me.TabStrip.Location = New System.Drawing.Point(0, 0)
        Me.TabStrip.Multiline = True
        Me.TabStrip.Name = "TabStrip"
        Me.TabStrip.SelectedIndex = 0
        Me.TabStrip.Size = New System.Drawing.Size(888, 453)
        Me.TabStrip.TabIndex = 0
        '
        'TabEdit
        '
        Me.TabEdit.Controls.Add(Me.ctlActionRules)
        Me.TabEdit.Controls.Add(Me.ctlPropertyRules)
        Me.TabEdit.Controls.Add(Me.ctlProperties)
        Me.TabEdit.Controls.Add(Me.ctlActions)
        Me.TabEdit.Controls.Add(Me.ctlStates)
        Me.TabEdit.Controls.Add(Me.ctlRoles)
        Me.TabEdit.Controls.Add(Me.ctlResetModel)
        Me.TabEdit.Controls.Add(Me.ctlClearModel)
        Me.TabEdit.Location = New System.Drawing.Point(4, 22)
        Me.TabEdit.Name = "TabEdit"
        Me.TabEdit.Size = New System.Drawing.Size(880, 427)
        Me.TabEdit.TabIndex = 0
        Me.TabEdit.Text = "Edit policy"
        '
        'ctlActionRules
        '
        Me.ctlActionRules.Caption = "Action rules:"
        Me.ctlActionRules.Location = New System.Drawing.Point(8, 200)
        Me.ctlActionRules.Name = "ctlActionRules"
        Me.ctlActionRules.Size = New System.Drawing.Size(424, 200)
        Me.ctlActionRules.TabIndex = 4
        Me.ctlActionRules.TextButtonAdd = "Add"
        Me.ctlActionRules.TextButtonRemove = "Remo&ve"
        '
        'ctlPropertyRules
        '
        Me.ctlPropertyRules.Caption = "Property rules:"
        Me.ctlPropertyRules.Location = New System.Drawing.Point(448, 200)
        Me.ctlPropertyRules.Name = "ctlPropertyRules"
        Me.ctlPropertyRules.Size = New System.Drawing.Size(424, 200)
        Me.ctlPropertyRules.TabIndex = 5
        Me.ctlPropertyRules.TextButtonAdd = "Add"
        Me.ctlPropertyRules.TextButtonRemove = "Remove"
        '
        'ctlProperties
        '
        Me.ctlProperties.BackColor = System.Drawing.SystemColors.Control
        Me.ctlProperties.Caption = "Properties:"
        Me.ctlProperties.Location = New System.Drawing.Point(672, 8)
        Me.ctlProperties.Name = "ctlProperties"
        Me.ctlProperties.Size = New System.Drawing.Size(200, 176)
        Me.ctlProperties.TabIndex = 3
        Me.ctlProperties.TextButtonAdd = "Add"
        Me.ctlProperties.TextButtonRemove = "Rem&ove"
        '
        'ctlActions
        '
        Me.ctlActions.BackColor = System.Drawing.SystemColors.Control
        Me.ctlActions.Caption = "Actions:"
        Me.ctlActions.Location = New System.Drawing.Point(448, 8)
        Me.ctlActions.Name = "ctlActions"
        Me.ctlActions.Size = New System.Drawing.Size(208, 176)
        Me.ctlActions.TabIndex = 2
        Me.ctlActions.TextButtonAdd = "Add"
        Me.ctlActions.TextButtonRemove = "Re&move"
        '
        'ctlStates
        '
        Me.ctlStates.BackColor = System.Drawing.SystemColors.Control
        Me.ctlStates.Caption = "States:"
        Me.ctlStates.Location = New System.Drawing.Point(232, 8)
        Me.ctlStates.Name = "ctlStates"
        Me.ctlStates.Size = New System.Drawing.Size(200, 176)
        Me.ctlStates.TabIndex = 1
        Me.ctlStates.TextButtonAdd = "A&dd"
        Me.ctlStates.TextButtonRemove = "R&emove"
        '
        'ctlRoles
        '
        Me.ctlRoles.BackColor = System.Drawing.SystemColors.Control
        Me.ctlRoles.Caption = "Roles:"
        Me.ctlRoles.Location = New System.Drawing.Point(8, 8)
        Me.ctlRoles.Name = "ctlRoles"
        Me.ctlRoles.Size = New System.Drawing.Size(208, 176)
        Me.ctlRoles.TabIndex = 0
        Me.ctlRoles.TextButtonAdd = "&Add"
        Me.ctlRoles.TextButtonRemove = "&Remove"
        '
        'ctlResetModel
        '
        Me.ctlResetModel.Location = New System.Drawing.Point(104, 400)
        Me.ctlResetModel.Name = "ctlResetModel"
        Me.ctlResetModel.Size = New System.Drawing.Size(80, 23)
        Me.ctlResetModel.TabIndex = 7
        Me.ctlResetModel.Text = "Reset policy"
        '
        'ctlClearModel
        '
        Me.ctlClearModel.Location = New System.Drawing.Point(16, 400)
        Me.ctlClearModel.Name = "ctlClearModel"
        Me.ctlClearModel.TabIndex = 6
        Me.ctlClearModel.Text = "Clear"
        '
        'TabTest
        '
        Me.TabTest.Controls.Add(Me.ctlTestPanel)
        Me.TabTest.Location = New System.Drawing.Point(4, 22)
        Me.TabTest.Name = "TabTest"
        Me.TabTest.Size = New System.Drawing.Size(880, 427)
        Me.TabTest.TabIndex = 1
        Me.TabTest.Text = "Test policy"
        '
        'ctlTestPanel
        '
        Me.ctlTestPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlTestPanel.Location = New System.Drawing.Point(8, 8)
        Me.ctlTestPanel.Name = "ctlTestPanel"
        Me.ctlTestPanel.Size = New System.Drawing.Size(864, 416)
        Me.ctlTestPanel.TabIndex = 1
        '
        'TabXml
        '
        Me.TabXml.Controls.Add(Me.ctlXmlPanel)
        Me.TabXml.Location = New System.Drawing.Point(4, 22)
        Me.TabXml.Name = "TabXml"
        Me.TabXml.Size = New System.Drawing.Size(880, 427)
        Me.TabXml.TabIndex = 2
        Me.TabXml.Text = "Xml"
        '
        'ctlXmlPanel
        '
        Me.ctlXmlPanel.CaptionDown = "Current authorization engine xml source:"
        Me.ctlXmlPanel.CaptionUp = "Load Xml to authorization engine:"
        Me.ctlXmlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlXmlPanel.Location = New System.Drawing.Point(0, 0)
        Me.ctlXmlPanel.Name = "ctlXmlPanel"
        Me.ctlXmlPanel.Padding = New System.Windows.Forms.Padding(8, 8, 5, 0)
        Me.ctlXmlPanel.Size = New System.Drawing.Size(880, 427)
        Me.ctlXmlPanel.TabIndex = 0
        '
        'WinExplorer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(888, 453)
        Me.Controls.Add(Me.TabStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FWinExplorer"
        Me.Text = "Authorization Policy Explorer (VB)"
        Me.TabStrip.ResumeLayout(False)
        Me.TabEdit.ResumeLayout(False)
        Me.TabTest.ResumeLayout(False)
        Me.TabXml.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
