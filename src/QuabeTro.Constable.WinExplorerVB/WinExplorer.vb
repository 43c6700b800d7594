Public Class WinExplorer

    Private _NotificationDispatcher As PanelNotificationDispatcher

    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New WinExplorer())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        InitializeAuthorizationPolicy()
    End Sub

    ''' <summary>
    ''' Errors here are shown in a message box, leaving the form open without a dispatcher.
    ''' </summary>
    Private Sub InitializeAuthorizationPolicy()
        Try
            Dim policy As AuthorizationPolicy = LoadPolicyFromResource()
            _NotificationDispatcher = New PanelNotificationDispatcher(Me, policy)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlClearModel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlClearModel.Click
        Try
            ' Clear starts from a freshly loaded policy and empties it, so the policy the panels
            ' hold is replaced rather than changed.
            Dim policy As AuthorizationPolicy = LoadPolicyFromResource()
            policy.Clear()
            _NotificationDispatcher.OnChange(policy)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlResetModel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlResetModel.Click
        Try
            ' Reset reloads the embedded sample, discarding every edit made in the panels.
            _NotificationDispatcher.OnChange(LoadPolicyFromResource())
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Function LoadPolicyFromResource() As AuthorizationPolicy
        ' The embedded resource name is the form's namespace followed by "._dam.xml".
        Dim resourceName As String = GetType(WinExplorer).Namespace & "._dam.xml"
        Return AuthorizationPolicyLoader.LoadFromXmlResource(resourceName)
    End Function

End Class
