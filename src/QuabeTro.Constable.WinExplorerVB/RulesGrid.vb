' Shows a rule collection as a read-only grid: a header row, then one row per rule with the id and
' two disabled check boxes for visibility and enablement. Action rules also get an Execute button,
' whose click raises Execute with that rule's action id. The grid is rebuilt only when DataSource
' is assigned, and rows are plain child controls placed by computed coordinates rather than a
' layout container.
Option Compare Text

Imports QuabeTro.Constable.Model
Imports System.Windows.Forms

Public Class RulesGrid

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Private properties and implementation "

    Private _Source As RuleCollectionBase

    Public Property DataSource() As RuleCollectionBase
        Get
            Return _Source
        End Get
        Set(ByVal Value As RuleCollectionBase)
            _Source = Value

            ' Rebinding runs on every assignment, even when the same collection is assigned again.
            DataBind()
        End Set
    End Property

    Private Sub DataBind()
        ' Assigning Nothing returns before the clear, so the previous rows stay on screen.
        If _Source Is Nothing Then
            Return
        End If

        ' Rows are rebuilt from scratch, so a collection of any other type leaves the grid empty.
        ' The old rows are disposed, which frees their handles and click handlers.
        For i As Integer = Me.Controls.Count - 1 To 0 Step -1
            Me.Controls(i).Dispose()
        Next
        Me.Controls.Clear()

        If TypeOf _Source Is ActionRuleCollection Then
            DataBindActionRules()
        ElseIf TypeOf _Source Is PropertyRuleCollection Then
            DataBindPropertyRules()
        End If
    End Sub

    Private Sub DataBindActionRules()
        AddHeader("Action Id:")

        ' Numbering starts at 1 because index 0 is the header row, so the first rule sits at top
        ' 29.
        Dim index As Integer = 1
        Dim rule As ActionRule
        For Each rule In CType(_Source, ActionRuleCollection)
            AddRow(index, rule.Action.Id, rule.IsVisible, rule.IsEnabled, True)
            index += 1
        Next
    End Sub

    Private Sub DataBindPropertyRules()
        AddHeader("Property Id:")

        Dim index As Integer = 1
        Dim rule As PropertyRule
        For Each rule In CType(_Source, PropertyRuleCollection)
            AddRow(index, rule.Property.Id, rule.IsVisible, rule.IsEnabled, False)
            index += 1
        Next
    End Sub

    Private Sub AddHeader(ByVal caption As String)
        Dim lbl As Label = GetLabel(0, caption)
        ' Header columns start at 0, 85 and 150, roughly above the id, first check box (105) and
        ' second check box (165).
        lbl.Width = 70
        Me.Controls.Add(lbl)

        lbl = GetLabel(0, "Is Visible:")
        lbl.Left = 85
        lbl.Width = 65
        Me.Controls.Add(lbl)

        lbl = GetLabel(0, "Is Enabled:")
        lbl.Left = 150
        lbl.Width = 65
        Me.Controls.Add(lbl)
    End Sub

    Private Sub AddRow(ByVal index As Integer, ByVal id As String, ByVal isVisible As Boolean, ByVal isEnabled As Boolean, ByVal showButton As Boolean)
        Me.Controls.Add(GetLabel(index, id))

        ' The first box keeps GetCheckBox's left 105 and width 60; the second is narrowed and
        ' moved so it ends at 195, clear of the button at 200.
        Dim box As CheckBox = GetCheckBox(index, isVisible)
        Me.Controls.Add(box)

        box = GetCheckBox(index, isEnabled)
        box.Left = 165
        box.Width = 30
        Me.Controls.Add(box)

        ' Only action rows pass True here; property rows have no button and never raise Execute.
        If showButton Then
            Dim btn As Button = GetButton(index, id)
            AddHandler btn.Click, New EventHandler(AddressOf Me.Button_Click)

            Me.Controls.Add(btn)
        End If
    End Sub

    Private Function GetLabel(ByVal index As Integer, ByVal id As String) As Label
        Dim lbl As New Label()
        ' Rows are 24 pixels apart with a 5 pixel margin, so index 3 sits at top 77.
        lbl.Top = index * 24 + 5
        lbl.Left = 0
        lbl.Width = 100
        lbl.Height = 20

        lbl.Text = id

        Return lbl
    End Function

    Private Function GetCheckBox(ByVal index As Integer, ByVal checked As Boolean) As CheckBox
        Dim box As New CheckBox()
        box.Top = index * 24 + 5
        box.Left = 105
        box.Width = 60
        box.Height = 20

        box.Checked = checked
        ' Boxes are disabled, so the grid displays rule flags but offers no way to change them.
        box.Enabled = False

        Return box
    End Function

    Private Function GetButton(ByVal index As Integer, ByVal id As String) As Button
        Dim btn As New System.Windows.Forms.Button()
        btn.Top = index * 24 + 5
        btn.Left = 200
        btn.Width = 64
        btn.Height = 23

        btn.Text = "Execute"
        ' The id travels in Tag so one shared click handler can tell which row was pressed.
        btn.Tag = id

        Return btn
    End Function

    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The id is read back from the clicked button's Tag, the same string AddRow received.
        RaiseEvent Execute(CStr(CType(sender, Button).Tag))
    End Sub

#End Region

#Region " Public properties and methods "

    Public Event Execute(ByVal id As String)

#End Region

End Class
