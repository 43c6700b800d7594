' Panel that displays the current policy as XML and lets the user paste XML to replace it. The
' load button hands the text to the dispatcher, which parses it, gives every panel the new policy
' and broadcasts a change; this panel's PolicyChanged handler re-serializes the policy into the
' current-XML box. Every handler except the key handler passes exceptions to
' WinExplorerHelper.ThrowError instead of letting them escape.
Option Compare Text

Imports QuabeTro.Constable
Imports QuabeTro.Constable.Abstract
Imports QuabeTro.Constable.Model

Public Class XmlPanel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Private properties and implementation "

    ''' <summary>
    ''' These caption properties expose only the two caption controls' Text, not the controls.
    ''' </summary>
    Public Property CaptionUp() As String
        Get
            Return Me.ctlCaptionUp.Text
        End Get
        Set(ByVal value As String)
            Me.ctlCaptionUp.Text = value
        End Set
    End Property

    Public Property CaptionDown() As String
        Get
            Return Me.ctlCaptionDown.Text
        End Get
        Set(ByVal value As String)
            Me.ctlCaptionDown.Text = value
        End Set
    End Property

    Private Sub ctlLoadXml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlLoadXml.Click
        Try
            ' Parsing and the broadcast to every panel run synchronously inside this call, so a
            ' malformed document lands in the catch below with the previous policy left in place.
            Me.NotificationDispatcher.OnChange(Me.ctlXmlToLoad.Text)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub XmlPanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles MyBase.PolicyChanged
        Try
            ' Policy stays Nothing until a dispatcher assigns one; the box then keeps its earlier
            ' text.
            If Me.Policy Is Nothing Then
                Return
            End If

            Me.ctlCurrentXml.Text = AuthorizationPolicyLoader.GetXml(Me.Policy)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlCurrentXml_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlCurrentXml.Click
        Try
            ' Selecting everything on click lets the whole policy XML be copied in one step.
            Me.ctlCurrentXml.SelectAll()
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlXmlToLoad_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ctlXmlToLoad.KeyDown
        ' The modifier test requires Control alone, so Ctrl+Shift+A does not select.
        If e.Modifiers = Keys.Control AndAlso e.KeyCode = Keys.A Then
            Me.ctlXmlToLoad.SelectAll()
        End If
    End Sub

#End Region

End Class
