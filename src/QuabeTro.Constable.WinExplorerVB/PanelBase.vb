' Holds the policy and change dispatcher that the explorer panels share. It turns both a newly
' assigned policy and forwarded change notices into the protected PolicyChanged event, which
' subclasses handle to refresh themselves.
Imports System.ComponentModel
Imports System.Windows.Forms
Public Class PanelBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private _Policy As AuthorizationPolicy

    Private _NotificationDispatcher As PanelNotificationDispatcher
    Protected Delegate Sub PolicyChangedEventHandler(ByVal objectChanged As PolicyObjectChanged)
    Protected Event PolicyChanged As PolicyChangedEventHandler
    Public Property Policy() As AuthorizationPolicy
        Get
            Return _Policy
        End Get
        Set(ByVal Value As AuthorizationPolicy)
            ' Assigning a policy reports PolicyBase, which subclass handlers treat as a full
            ' refresh.
            _Policy = Value
            RaiseEvent PolicyChanged(PolicyObjectChanged.PolicyBase)
        End Set
    End Property
    Public Property NotificationDispatcher() As PanelNotificationDispatcher
        Get
            Return _NotificationDispatcher
        End Get
        Set(ByVal Value As PanelNotificationDispatcher)
            _NotificationDispatcher = Value
        End Set
    End Property
    ''' <summary>
    ''' Public entry point through which an outside caller passes a change kind on to this panel's
    ''' subclass handlers.
    ''' </summary>
    Public Sub OnChange(ByVal objectChanged As PolicyObjectChanged)
        RaiseEvent PolicyChanged(objectChanged)
    End Sub


End Class
