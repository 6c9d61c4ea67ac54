''' <summary>
''' Checks MenuForm's stacking layout, its opacity when laid out empty, its click handling and its
''' one-based Add/Remove/Clear list. NewMenu builds each menu from titles, with "-" as a separator,
''' and results are read through the indexer's Key, Text and Item and through Controls.
''' </summary>
Public Class MenuFormTests
    Inherits TestFolder

    Private Shared Function NewMenu(ByVal ParamArray Titles() As String) As MenuForm
        Dim menu As New MenuForm
        For i As Integer = 0 To Titles.Length - 1
            ' Keys are "k" plus the zero-based position, so ("a", "-", "b") gives k0, an empty key
            ' for the separator, and k2.
            menu.Add(New MenuForm.ItemData(Titles(i), Nothing, If(Titles(i) = "-", "", "k" & i), Nothing))
        Next
        Return menu
    End Function

    <Fact>
    Public Sub LayoutStacksEntriesAndSeparatorsWithNoTrailingGap()
        Dim menu As MenuForm = NewMenu("a", "-", "b")
        menu.UpdateLayout()

        ' An entry is 42 high and a separator 4, giving tops 0, 42 and 46. The height is 42 + 4 +
        ' 42 = 84, with nothing after the last entry.
        Assert.Equal(New Integer() {0, 42, 46}, menu.Controls.Cast(Of Control).Select(Function(c) c.Top).ToArray)
        Assert.Equal(84, menu.Height)
    End Sub

    <Fact>
    Public Sub MenuLaidOutEmptyIsShownAgainOnceItHasEntries()
        Dim menu As MenuForm = NewMenu()
        menu.UpdateLayout()
        Dim empty As Double = menu.Opacity
        menu.Add(New MenuForm.ItemData("a", Nothing, "k0", Nothing))
        menu.Show(New Point(0, 0))

        Assert.Equal(New Double() {0, 1}, New Double() {empty, menu.Opacity})
        menu.Close()
    End Sub

    <Fact>
    Public Sub ClickHidesMenuAndRaisesEntryKeyButNotForSeparatorOrDisabledEntry()
        Dim menu As MenuForm = NewMenu("a", "-", "b")
        Dim keys As New List(Of String)
        AddHandler menu.ItemClicked, Sub(sender, key) keys.Add(key)
        menu.Show(New Point(0, 0))
        menu(3).Item.Enabled = False

        ' menu(2) is the separator and menu(3) the disabled "b". Neither hides the menu or raises
        ' a key; only clicking the label of menu(1) does, raising k0.
        Raise(menu(2).Item, "OnClick", EventArgs.Empty)
        Raise(menu(3).Item, "OnClick", EventArgs.Empty)
        Assert.True(menu.Visible)
        Raise(CType(menu(1).Item, MenuItem).LabelText, "OnClick", EventArgs.Empty)

        Assert.False(menu.Visible)
        Assert.Equal(New String() {"k0"}, keys)
        menu.Close()
    End Sub

    <Fact>
    Public Sub DuplicateKeyIsRefusedAndRemoveAndClearTakeOneBasedIndexes()
        Dim menu As MenuForm = NewMenu("a", "b", "c")

        Assert.Throws(Of ArgumentException)(Sub() menu.Add(New MenuForm.ItemData("d", Nothing, "k1", Nothing)))
        ' Indexes are one-based: Remove(1) drops "a", leaving "b" at 1 and "c" at 2.
        menu.Remove(1)
        Assert.Equal("b c", menu(1).Text & " " & menu(2).Text)
        menu.Clear()
        Assert.Equal(0, menu.Items.Count)
    End Sub
End Class
