' Provides a list editor for a collection of named objects. Its buttons and text box raise
' ClickAdd, ClickRemove and ClickClearAll for a subclass to act on. The subclass supplies the
' collection through AuthorizationObjects and reports edits by overriding Changed. DataBind
' refills the list from that collection. Enter, Space, a right-click or a double-click on an item
' opens a NamedObjectEditor for it, and when that editor deactivates, the panel calls Changed,
' closes the editor and restores the selection.
Imports QuabeTro.Constable.Model

Public Class ListPanel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private WithEvents _NamedObjectEditor As NamedObjectEditor
    Public Delegate Sub ClickAddEventHandler(ByVal sender As Object, _
        ByVal e As System.EventArgs)
    Public Event ClickAdd As ClickAddEventHandler
    Public Delegate Sub ClickClearAllEventHandler(ByVal sender As Object, _
        ByVal e As System.EventArgs)
    Public Event ClickClearAll As ClickClearAllEventHandler
    Public Delegate Sub ClickRemoveEventHandler(ByVal sender As Object, _
        ByVal e As System.EventArgs)
    Public Event ClickRemove As ClickRemoveEventHandler

    ''' <summary>
    ''' Hook for subclasses to report an edit; the base does nothing. It runs when an editor window
    ''' deactivates, as well as wherever subclasses call it.
    ''' </summary>
    Protected Overridable Sub Changed()
    End Sub

    ''' <summary>
    ''' Collection shown in the list; the base returns Nothing, which makes DataBind a no-op until a
    ''' subclass overrides it.
    ''' </summary>
    Protected Overridable ReadOnly Property AuthorizationObjects() As NamedObjectCollectionBase
        Get
            Return Nothing
        End Get
    End Property

    Public Property TextButtonAdd() As String
        Get
            Return ctlAdd.Text
        End Get
        Set(ByVal Value As String)
            ctlAdd.Text = Value
        End Set
    End Property

    Public Property TextButtonRemove() As String
        Get
            Return ctlRemove.Text
        End Get
        Set(ByVal Value As String)
            ctlRemove.Text = Value
        End Set
    End Property


    ''' <summary>
    ''' Nothing when no item is selected; the cast fails if an entry that is not a NamedObjectBase
    ''' was added through ListBox.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As NamedObjectBase
        Get
           Return CType(ctlList.SelectedItem, NamedObjectBase)
        End Get
    End Property
    Public Property NewValue() As String
        Get
            Return ctlNewText.Text
        End Get
        Set(ByVal Value As String)
            ctlNewText.Text = Value
        End Set
    End Property
    Public Property Caption() As String
        Get
            Return ctlCaption.Text
        End Get
        Set(ByVal Value As String)
            ctlCaption.Text = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the item collection, not the ListBox control, so callers can add or remove entries
    ''' directly.
    ''' </summary>
    Public ReadOnly Property ListBox() As System.Windows.Forms.ListBox.ObjectCollection
        Get
            Return ctlList.Items
        End Get
    End Property


    Private Sub ctlAdd_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles ctlAdd.Click
        Try
            ' An empty text box cancels the add, so ClickAdd handlers can rely on NewValue being
            ' non-empty.
            If NewValue.Length = 0 Then Exit Sub
            RaiseEvent ClickAdd(sender, e)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlRemove_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles ctlRemove.Click
        Try
            ' Remove handlers read SelectedItem, so the event is not raised without a selection.
            If SelectedItem Is Nothing Then Exit Sub
            RaiseEvent ClickRemove(sender, e)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Protected Sub DataBind()
        If AuthorizationObjects Is Nothing Then Exit Sub
        ' Rebuilds the list from scratch, so it holds exactly the collection's items in
        ' enumeration order and any selection is lost.
        ctlList.ClearSelected()
        ctlList.Items.Clear()
        Dim obj As NamedObjectBase
        For Each obj In AuthorizationObjects
            ctlList.Items.Add(obj)
        Next
    End Sub

    Private Sub ctlClearAll_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ctlClearAll.Click

        Try
            RaiseEvent ClickClearAll(sender, e)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlList_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles ctlList.KeyDown
        Try
            ' Only Enter or Space pressed without Shift, Ctrl or Alt opens the editor; any other
            ' key leaves the list's normal handling alone.
            If Not (e.Modifiers = 0 AndAlso e.KeyCode = Keys.Enter) AndAlso _
                    Not (e.Modifiers = 0 AndAlso e.KeyCode = Keys.Space) _
            Then Exit Sub
            If ctlList.SelectedIndex < 0 Then Exit Sub
            ' Location is in the parent's client coordinates, so converting through the parent
            ' gives the list's top-left corner on screen, where the editor is placed.
            Dim listPosition As Point = ctlList.Parent.PointToScreen(ctlList.Location)
            ShowNamedObjectEditor(ctlList.SelectedIndex, listPosition.Y, listPosition.X)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub


    Private Sub ctlList_MouseDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles ctlList.MouseDown
        Dim selectedItemIndex As Integer
        Try
            ' For any button, the list takes focus and the item under the pointer is selected;
            ' only the right button goes on to open the editor.
            ctlList.Select()
            ' Below the last item it returns -1 or, from the Windows list control, an index past
            ' the last item.
            selectedItemIndex = ctlList.IndexFromPoint(e.X, e.Y)
            ' A click on empty space leaves the selection unchanged.
            If selectedItemIndex < 0 OrElse selectedItemIndex >= ctlList.Items.Count Then Exit Sub
            ctlList.SelectedIndex = selectedItemIndex
            If e.Button <> MouseButtons.Right Then Exit Sub
            ' MousePosition is in screen coordinates, so the editor opens at the pointer.
            ShowNamedObjectEditor(selectedItemIndex, MousePosition.Y, MousePosition.X)
        Catch exc As Exception
            WinExplorerHelper.ThrowError(exc)
        End Try
    End Sub

    Private Sub ctlList_DoubleClick(ByVal sender As Object, _
            ByVal e As EventArgs) _
            Handles ctlList.DoubleClick
        Try
            ctlList.Select()
            ' A double-click on empty space can leave no selection, and then nothing opens.
            If ctlList.SelectedIndex < 0 Then Exit Sub
            ShowNamedObjectEditor(ctlList.SelectedIndex, MousePosition.Y, MousePosition.X)
        Catch exc As Exception
            WinExplorerHelper.ThrowError(exc)
        End Try
    End Sub

    Private Sub _NamedObjectEditor_Deactivate(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) _
            Handles _NamedObjectEditor.Deactivate
        ' The index is saved first because a subclass's Changed may lead, through the dispatcher,
        ' to DataBind, which clears the selection; the index is restored after the editor closes.
        Dim selectedIndex As Integer = ctlList.SelectedIndex
        Changed()
        _NamedObjectEditor.Close()

        ' Clearing the WithEvents field drops the Deactivate hookup to the closed form.
        _NamedObjectEditor = Nothing
        ctlList.SelectedIndex = selectedIndex

    End Sub

    Private Sub ShowNamedObjectEditor(ByVal itemIndex As Integer, ByVal topPosition As Integer, ByVal leftPosition As Integer)
        If itemIndex < 0 Then Exit Sub


        Dim namedObject As NamedObjectBase = CType(ctlList.Items.Item(itemIndex), NamedObjectBase)
        Me._NamedObjectEditor = New NamedObjectEditor(namedObject)
        ' The title joins the panel caption and the object's Id; for example, a caption of "Role"
        ' and an Id of "Admin" give "Role Admin".
        Me._NamedObjectEditor.Caption = String.Format("{0} {1}", Caption, namedObject.Id)
        ' A manual start position makes the form honour the Top and Left set next instead of
        ' choosing its own location.
        Me._NamedObjectEditor.StartPosition = FormStartPosition.Manual
        Me._NamedObjectEditor.Top = topPosition
        Me._NamedObjectEditor.Left = leftPosition
        ' Show is modeless and returns at once, so the panel learns that the edit is over only
        ' through the Deactivate handler.
        _NamedObjectEditor.Show()
    End Sub

End Class
