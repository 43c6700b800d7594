''' <summary>
''' Base editor window that can be dragged by its caption control and hidden with Escape. A
''' left-button MouseDown on the caption records the screen cursor and the form's location, each
''' MouseMove while held shifts the form by the cursor's movement, and MouseUp ends the drag.
''' </summary>
Public Class EditorBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Property Caption() As String
        Get
            Return ctlCaption.Text
        End Get
        Set(Value As String)
            ctlCaption.Text = Value
        End Set
    End Property


#Region "Private"

    Private MouseCurrentPos, MouseNewPos As Point
    Private formPos, formNewPos As Point
    Private mouseClickDown As Boolean = False

    Private Sub EditorBase_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only Escape with no modifier keys hides the window, so Shift+Escape or Ctrl+Escape does
        ' nothing here.
        If e.Modifiers = Keys.None AndAlso e.KeyCode = Keys.Escape Then
            Hide()
        End If
    End Sub

    Private Sub ctlCaption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlCaption.MouseDown
        If e.Button = MouseButtons.Left Then
            mouseClickDown = True
            ' Screen coordinates are used rather than e.Location, because the caption moves with
            ' the form and client-relative positions would shift under the cursor.
            MouseCurrentPos = MousePosition()
            formPos = Location
        End If
    End Sub

    Private Sub ctlCaption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlCaption.MouseUp
        If e.Button = MouseButtons.Left Then mouseClickDown = False
    End Sub

    Private Sub ctlCaption_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlCaption.MouseMove

        ' Moves without a left-button press are ignored.
        If Not mouseClickDown Then Exit Sub

        MouseNewPos = MousePosition()
        ' For example, if the cursor goes from (100,100) to (110,95) with the form at (300,200),
        ' the form moves to (310,195).
        formNewPos.X = MouseNewPos.X - MouseCurrentPos.X + formPos.X
        formNewPos.Y = MouseNewPos.Y - MouseCurrentPos.Y + formPos.Y

        Location = formNewPos
        ' Both anchors are reset so the next move applies only the new step, not the total
        ' movement since MouseDown.
        formPos = formNewPos
        MouseCurrentPos = MouseNewPos
    End Sub

#End Region
End Class
