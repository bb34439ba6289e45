Imports System.Reflection

''' <summary>
''' ContextMenu.Show tracks the menu modally, so the test sets the source control that Show
''' sets (Mono's field) and raises Popup as Show does.
''' </summary>
Friend Class ShownMenu
    Inherits MsdnMag.TextBoxContextMenu
    Public Sub PopupFor(ByVal Box As TextBox)
        ' If this runtime has no field named src_control, GetField returns Nothing and the call
        ' throws.
        GetType(ContextMenu).GetField("src_control", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Me, Box)
        ' OnPopup runs the menu's own Popup handling, which sets each item's Enabled from the box.
        OnPopup(EventArgs.Empty)
    End Sub
End Class

Public Class TextBoxContextMenuTests
    ''' <summary>
    ''' xUnit creates a new box with the text abcdef and a new menu for each test.
    ''' </summary>
    Private ReadOnly Box As New TextBox With {.Text = "abcdef"}
    Private ReadOnly Menu As New ShownMenu

    Public Sub New()
        Box.ContextMenu = Menu
    End Sub

    <Fact>
    Public Sub EachItemActsOnTheBox()
        Using h As New Host(Box)
            ' "bc" is copied and pasted at the end, giving abcdefbc.
            Box.Select(1, 2)
            Menu.PopupFor(Box)
            Menu.MenuItemCopy.PerformClick()
            Box.Select(6, 0)
            Menu.MenuItemPaste.PerformClick()
            Assert.Equal("abcdefbc", Box.Text)
            Box.Select(0, 1)
            ' Cutting "a" and then undoing restores the text and leaves nothing more to undo.
            Menu.MenuItemCut.PerformClick()
            Assert.Equal("bcdefbc", Box.Text)
            Menu.MenuItemUndo.PerformClick()
            Assert.Equal("abcdefbc", Box.Text)
            Assert.False(Box.CanUndo)
            ' Deleting "cde" from abcdefbc leaves abfbc, with the caret at the start of the
            ' removed text.
            Box.Select(2, 3)
            Menu.MenuItemDelete.PerformClick()
            Assert.Equal("abfbc", Box.Text)
            Assert.Equal(2, Box.SelectionStart)
            Menu.MenuItemSelectAll.PerformClick()
            Assert.Equal(5, Box.SelectionLength)
        End Using
    End Sub

    <Fact>
    Public Sub PopupEnablesTheItemsByTheBoxesState()
        Using h As New Host(Box)
            Box.Select(2, 0)
            ' The clipboard is shared by the whole system, so it is emptied to make the Paste
            ' state known.
            Clipboard.Clear()
            Menu.PopupFor(Box)
            ' With no selection, Cut, Copy and Delete are off, and an empty clipboard also
            ' disables Paste. Select All stays on because not all of the text is selected.
            Assert.False(Menu.MenuItemCut.Enabled Or Menu.MenuItemCopy.Enabled Or Menu.MenuItemDelete.Enabled)
            Assert.False(Menu.MenuItemPaste.Enabled)
            Assert.True(Menu.MenuItemSelectAll.Enabled)
            Box.SelectAll()
            Clipboard.SetText("clip")
            Menu.PopupFor(Box)
            Assert.True(Menu.MenuItemCut.Enabled And Menu.MenuItemCopy.Enabled And Menu.MenuItemDelete.Enabled)
            ' With everything selected, Select All is off, and Paste turns on once the clipboard
            ' holds text.
            Assert.False(Menu.MenuItemSelectAll.Enabled)
            Assert.True(Menu.MenuItemPaste.Enabled)
        End Using
    End Sub
End Class
