Imports System.Windows.Forms
Imports QuabeTro.Constable.Model

''' <summary>
''' Which part of the policy a notification is about.
''' </summary>
Public Enum PolicyObjectChanged
    PolicyBase
    States
    Roles
    Actions
    Properties
    ActionRules
    PropertyRules
End Enum

Public Class WinExplorerHelper

    ''' <summary>
    ''' Despite the name this does not throw; it shows the message and full exception text in a
    ''' critical message box.
    ''' </summary>
    Public Shared Sub ThrowError(ByVal ex As Exception)
        MsgBox(String.Format("{0}{1}{2}", ex.Message, Environment.NewLine, ex.ToString()), MsgBoxStyle.Critical, Nothing)
    End Sub

    Public Shared Sub FillCombobox(ByVal combo As ComboBox, ByVal dataSource As NamedObjectCollectionBase)
        ' Captured before the items are cleared so the selection can be restored.
        Dim current As NamedObjectBase = CType(combo.SelectedItem, NamedObjectBase)

        combo.DisplayMember = "Id"
        ' DataSource must be unset before Items can be changed directly.
        combo.DataSource = Nothing
        combo.Items.Clear()
        For Each item As NamedObjectBase In dataSource
            combo.Items.Add(item)
        Next

        ' Keeps the previous selection when it is still present, else picks the first item; an
        ' empty source leaves no selection.
        If dataSource.Count > 0 Then
            If dataSource.Contains(current) Then
                combo.SelectedItem = current
            Else
                combo.SelectedIndex = 0
            End If
        End If
    End Sub

End Class
