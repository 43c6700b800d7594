' Provides a form for editing a named object's name and description. The constructor copies both
' values into text boxes. When the form loses activation, the texts are written back and the form
' hides itself.
Imports QuabeTro.Constable.Model

Public Class NamedObjectEditor

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal namedObject As NamedObjectBase)
        ' Me.New runs InitializeComponent first, so the text boxes exist before they are filled.
        Me.New()

        Try
            _NamedObject = namedObject
            ctlName.Text = _NamedObject.Name
            ctlDescription.Text = _NamedObject.Description

        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

#Region "Private"

    Private _NamedObject As NamedObjectBase

    Private Sub NamedObjectEditor_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            ' Values are written back only on Deactivate, so typing has no effect on the object
            ' until focus leaves the form.
            _NamedObject.Name = ctlName.Text
            _NamedObject.Description = ctlDescription.Text
            Hide()
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

#End Region
End Class
