Partial Class XmlPanel
    Inherits PanelBase

#Region " Windows Form Designer generated code "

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

    Friend WithEvents ctlCaptionUp As System.Windows.Forms.Label
    Friend WithEvents ctlSplitter As System.Windows.Forms.Splitter
    Friend WithEvents ctlCurrentXml As System.Windows.Forms.TextBox
    Friend WithEvents ctlLoadXml As System.Windows.Forms.Button
    Friend WithEvents ctlPanelDown As System.Windows.Forms.Panel
    Friend WithEvents ctlPanelUp As System.Windows.Forms.Panel
    Friend WithEvents ctlCaptionDown As System.Windows.Forms.Label
    Friend WithEvents ctlXmlToLoad As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'DO NOT modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ctlCaptionUp = New System.Windows.Forms.Label
        Me.ctlCaptionDown = New System.Windows.Forms.Label
        Me.ctlXmlToLoad = New System.Windows.Forms.TextBox
        Me.ctlCurrentXml = New System.Windows.Forms.TextBox
        Me.ctlLoadXml = New System.Windows.Forms.Button
        Me.ctlPanelUp = New System.Windows.Forms.Panel
        Me.ctlPanelDown = New System.Windows.Forms.Panel
        Me.ctlSplitter = New System.Windows.Forms.Splitter
        Me.ctlPanelUp.SuspendLayout()
        Me.ctlPanelDown.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlCaptionUp
        '
        Me.ctlCaptionUp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlCaptionUp.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaptionUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaptionUp.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaptionUp.Location = New System.Drawing.Point(0, 0)
        Me.ctlCaptionUp.Name = "ctlCaptionUp"
        Me.ctlCaptionUp.Size = New System.Drawing.Size(568, 16)
        Me.ctlCaptionUp.TabIndex = 0
        '
        'ctlCaptionDown
        '
        Me.ctlCaptionDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlCaptionDown.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ctlCaptionDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ctlCaptionDown.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ctlCaptionDown.Location = New System.Drawing.Point(0, 8)
        Me.ctlCaptionDown.Name = "ctlCaptionDown"
        Me.ctlCaptionDown.Size = New System.Drawing.Size(568, 16)
        Me.ctlCaptionDown.TabIndex = 5
        '
        'ctlXmlToLoad
        '
        Me.ctlXmlToLoad.AcceptsReturn = True
        Me.ctlXmlToLoad.AcceptsTab = True
        Me.ctlXmlToLoad.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlXmlToLoad.Location = New System.Drawing.Point(8, 48)
        Me.ctlXmlToLoad.Multiline = True
        Me.ctlXmlToLoad.Name = "ctlXmlToLoad"
        Me.ctlXmlToLoad.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ctlXmlToLoad.Size = New System.Drawing.Size(552, 96)
        Me.ctlXmlToLoad.TabIndex = 2
        Me.ctlXmlToLoad.Text = ""
        '
        'ctlCurrentXml
        '
        Me.ctlCurrentXml.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlCurrentXml.Location = New System.Drawing.Point(8, 32)
        Me.ctlCurrentXml.Multiline = True
        Me.ctlCurrentXml.Name = "ctlCurrentXml"
        Me.ctlCurrentXml.ReadOnly = True
        Me.ctlCurrentXml.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ctlCurrentXml.Size = New System.Drawing.Size(552, 136)
        Me.ctlCurrentXml.TabIndex = 3
        Me.ctlCurrentXml.Text = ""
        '
        'ctlLoadXml
        '
        Me.ctlLoadXml.Location = New System.Drawing.Point(8, 24)
        Me.ctlLoadXml.Name = "ctlLoadXml"
        Me.ctlLoadXml.Size = New System.Drawing.Size(64, 23)
        Me.ctlLoadXml.TabIndex = 1
        Me.ctlLoadXml.Text = "&Load"
        '
        'ctlPanelUp
        '
        Me.ctlPanelUp.Controls.Add(Me.ctlCaptionUp)
        Me.ctlPanelUp.Controls.Add(Me.ctlLoadXml)
        Me.ctlPanelUp.Controls.Add(Me.ctlXmlToLoad)
        Me.ctlPanelUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlPanelUp.Location = New System.Drawing.Point(0, 0)
        Me.ctlPanelUp.Name = "ctlPanelUp"
        Me.ctlPanelUp.Size = New System.Drawing.Size(568, 152)
        Me.ctlPanelUp.TabIndex = 6
        '
        'ctlPanelDown
        '
        Me.ctlPanelDown.Controls.Add(Me.ctlCaptionDown)
        Me.ctlPanelDown.Controls.Add(Me.ctlCurrentXml)
        Me.ctlPanelDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPanelDown.Location = New System.Drawing.Point(0, 152)
        Me.ctlPanelDown.Name = "ctlPanelDown"
        Me.ctlPanelDown.Size = New System.Drawing.Size(568, 176)
        Me.ctlPanelDown.TabIndex = 7
        '
        'ctlSplitter
        '
        Me.ctlSplitter.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlSplitter.Location = New System.Drawing.Point(0, 152)
        Me.ctlSplitter.MinExtra = 100
        Me.ctlSplitter.MinSize = 100
        Me.ctlSplitter.Name = "ctlSplitter"
        Me.ctlSplitter.Size = New System.Drawing.Size(568, 5)
        Me.ctlSplitter.TabIndex = 8
        Me.ctlSplitter.TabStop = False
        '
        'XmlPanel
        '
        Me.Controls.Add(Me.ctlSplitter)
        Me.Controls.Add(Me.ctlPanelDown)
        Me.Controls.Add(Me.ctlPanelUp)
        Me.Name = "XmlPanel"
        Me.Size = New System.Drawing.Size(568, 328)
        Me.ctlPanelUp.ResumeLayout(False)
        Me.ctlPanelDown.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
