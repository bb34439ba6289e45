Imports System
Imports System.Windows.Forms

Namespace MsdnMag
Public Class TextBoxContextMenu
    Inherits ContextMenu

    Public MenuItemUndo, MenuItemCut _
        , MenuItemCopy, MenuItemDelete, MenuItemPaste _
        , MenuItemSelectAll As MenuItem

    ''' <summary>
    ''' Undo, Cut, Copy, Paste, Delete and Select All, with a separator after Undo and one before
    ''' Select All.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.MenuItemUndo = MyBase.MenuItems.Add("Undo", AddressOf Me.TextBox_Undo)
        MyBase.MenuItems.Add("-")
        Me.MenuItemCut = MyBase.MenuItems.Add("Cut", AddressOf Me.TextBox_Cut)
        Me.MenuItemCopy = MyBase.MenuItems.Add("Copy", AddressOf Me.TextBox_Copy)
        Me.MenuItemPaste = MyBase.MenuItems.Add("Paste", AddressOf Me.TextBox_Paste)
        Me.MenuItemDelete = MyBase.MenuItems.Add("Delete", AddressOf Me.TextBox_Delete)
        MyBase.MenuItems.Add("-")
        Me.MenuItemSelectAll = MyBase.MenuItems.Add("Select All", AddressOf Me.TextBox_SelectAll)
    End Sub

    ' Handles Popup event.
    Private Sub ConfigureContextMenu(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Popup


        Dim Tbox As TextBox
        ' The menu must only be attached to a TextBox. Any other source control makes CType throw.
        Tbox = CType(Me.SourceControl, TextBox)

        ' Set the enabled state of the menu items based on the state of the 
        ' TextBox.

        ' The following line of code checks if there are actions to undo, and
        '  sets the Undo menu item state appropriately.
        Me.MenuItemUndo.Enabled = Tbox.CanUndo

        ' The following line checks if all the text is selected. If not, it enables
        ' the Select All menu item.
        Me.MenuItemSelectAll.Enabled = (Tbox.SelectedText <> Tbox.Text)

        ' The following lines check if text is selected in the TextBox. If
        ' not, they disable the Cut, Copy, and Delete menu items.
        Me.MenuItemCut.Enabled = Tbox.SelectionLength > 0
        Me.MenuItemCopy.Enabled = Tbox.SelectionLength > 0

        ' The following line checks if there is text in the clipboard. If not,
        ' this disables the Paste menu item.
        Me.MenuItemPaste.Enabled = Clipboard.ContainsText()

        Me.MenuItemDelete.Enabled = Tbox.SelectionLength > 0

    End Sub

    Private Sub TextBox_Undo(ByVal sender As Object, ByVal e As EventArgs)
        Dim Tbox As TextBox
        Tbox = CType(Me.SourceControl, TextBox)
        Tbox.Undo()
        ' Clearing the buffer leaves CanUndo false, so the next popup disables Undo instead of
        ' letting a second Undo reverse the first.
        Tbox.ClearUndo()
    End Sub

    Private Sub TextBox_Cut(ByVal sender As Object, ByVal e As EventArgs)
        Dim Tbox As TextBox
        Tbox = CType(Me.SourceControl, TextBox)
        Tbox.Cut()
    End Sub

    Private Sub TextBox_Copy(ByVal sender As Object, ByVal e As EventArgs)
        Dim Tbox As TextBox
        Tbox = CType(Me.SourceControl, TextBox)
        Tbox.Copy()
    End Sub

    Private Sub TextBox_Paste(ByVal sender As Object, ByVal e As EventArgs)
        Dim Tbox As TextBox
        Tbox = CType(Me.SourceControl, TextBox)
        Tbox.Paste()
    End Sub

    Private Sub TextBox_Delete(ByVal sender As Object, ByVal e As EventArgs)
        Dim Tbox As TextBox
        Dim pos As Integer
        Tbox = CType(Me.SourceControl, TextBox)
        pos = Tbox.SelectionStart

        ' The selection is removed by position. "abcdef" with start 2 and length 3 becomes "abf",
        ' and the caret goes back to 2. An empty selection removes nothing.
        Tbox.Text = Tbox.Text.Remove(pos, Tbox.SelectedText.Length)
        Tbox.SelectionStart = pos

    End Sub

    Private Sub TextBox_SelectAll(ByVal sender As Object, ByVal e As EventArgs)
        Dim Tbox As TextBox
        Tbox = CType(Me.SourceControl, TextBox)
        Tbox.SelectAll()
    End Sub
End Class
End Namespace
