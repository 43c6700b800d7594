Option Compare Text

''' <summary>
''' Editable list panel. The add and remove buttons do not change the list. They only raise AddClick
''' or RemoveClick, and the host page must update the items.
''' </summary>
Public Class ListPanel
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents ctlCaption As System.Web.UI.WebControls.Label
    Protected WithEvents ctlNewName As System.Web.UI.WebControls.TextBox
    Protected WithEvents ctlAdd As System.Web.UI.WebControls.Button
    Protected WithEvents ctlList As System.Web.UI.WebControls.ListBox
    Protected WithEvents ctlRemove As System.Web.UI.WebControls.Button

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Public Property Caption() As String
        Get
            Return Me.ctlCaption.Text
        End Get
        Set(ByVal Value As String)
            Me.ctlCaption.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' This exposes the inner ListBox so the host can set its items or data source directly.
    ''' </summary>
    Public ReadOnly Property [List]() As System.Web.UI.WebControls.ListBox
        Get
            Return Me.ctlList
        End Get
    End Property

    Public Property NewValue() As String
        Get
            Return Me.ctlNewName.Text
        End Get
        Set(ByVal Value As String)
            Me.ctlNewName.Text = Value
        End Set
    End Property

    Public Property SelectedValue() As String
        Get
            ' This is an empty string when no item is selected.
            Return Me.ctlList.SelectedValue
        End Get
        Set(ByVal Value As String)
            Me.ctlList.SelectedValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the inner list is bound, and the base DataBind is not called. Binding expressions on
    ''' the caption or text box are not evaluated.
    ''' </summary>
    Public Overrides Sub DataBind()
        Me.ctlList.DataBind()
    End Sub

    Public Event RemoveClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event AddClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' The sender is the inner button, not this panel. A host that shares one handler across
    ''' several panels cannot tell them apart by sender.
    ''' </summary>
    Private Sub ctlAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlAdd.Click
        RaiseEvent AddClick(sender, e)
    End Sub

    Private Sub ctlRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlRemove.Click
        RaiseEvent RemoveClick(sender, e)
    End Sub

End Class
