''' <summary>
''' Reaches the control's own protected key and paint handling the way the base ComboBox calls it.
''' </summary>
Friend Class HostedBox
    Inherits AdvancedComboBox

    ''' <summary>
    ''' Counts KeyDown events that reach handlers attached from outside; the navigation tests expect
    ''' it to stay at zero for keys the control handles itself.
    ''' </summary>
    Public KeysHeardByHost As Integer

    Public Sub New(ByVal count As Integer, ByVal ParamArray disabled() As Integer)
        For i As Integer = 0 To count - 1
            Items.Add("Item " & i)
            ' Array.IndexOf gives -1 for an index not listed, so every unlisted index stays
            ' enabled, and with no disabled arguments all items are enabled.
            Items(i).Enabled = Array.IndexOf(disabled, i) < 0
        Next
        AddHandler KeyDown, Sub() KeysHeardByHost += 1
    End Sub

    Public Function Press(ByVal key As Keys) As Integer
        ' Calls the protected handler directly, as the base ComboBox would, and returns the
        ' resulting SelectedIndex so each key press can be asserted in one line.
        OnKeyDown(New KeyEventArgs(key))
        Return SelectedIndex
    End Function

    Public Function PaintRow(ByVal index As Integer, ByVal state As DrawItemState) As Bitmap
        Dim row As New Bitmap(120, 20)
        Using g As Graphics = Graphics.FromImage(row)
            ' Single-bit grid-fit text has no antialiasing, so glyph pixels carry the exact brush
            ' colour that FirstColumn compares against.
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
            ' The row bounds start at the bitmap origin, so the columns FirstColumn finds are
            ' offsets within the painted row.
            OnDrawItem(New DrawItemEventArgs(g, Font, New Rectangle(0, 0, 120, 20), index, state))
        End Using
        Return row
    End Function
End Class

Public Class AdvancedComboBoxTests

    ''' <summary>Leftmost column holding a pixel of the colour, or -1.</summary>
    Private Shared Function FirstColumn(ByVal row As Bitmap, ByVal colour As Color) As Integer
        ' Scanning whole columns left to right makes the first match the leftmost column.
        For x As Integer = 0 To row.Width - 1
            For y As Integer = 0 To row.Height - 1
                ' Compares ARGB values because Color equality also compares the colour's name,
                ' which a colour read back from a pixel lacks.
                If row.GetPixel(x, y).ToArgb() = colour.ToArgb() Then Return x
            Next
        Next
        Return -1
    End Function

    Private Shared Sub AssertMirrored(ByVal c As AdvancedComboBox)
        ' The cast reaches the base ComboBox list, the one actually drawn, so each index must hold
        ' the very same item object.
        Dim own As ComboBox.ObjectCollection = DirectCast(c, ComboBox).Items
        Assert.Equal(c.Items.Count, own.Count)
        For i As Integer = 0 To c.Items.Count - 1
            Assert.Same(c.Items(i), own(i))
        Next
    End Sub

    <Fact>
    Public Sub EveryListChangeIsMirroredAtTheSameIndex()
        Dim c As New AdvancedComboBox()
        Dim b As New AdvancedComboBoxItem("b")
        c.Items.Add("a")
        c.Items.Add(b)
        ' Inserting at index 1 gives a, x, b; the Remove and RemoveAt calls below then leave only
        ' x, which is replaced by y.
        c.Items.Insert(1, New AdvancedComboBoxItem("x"))
        AssertMirrored(c)
        Assert.Equal("x", c.Items(1).Text)
        c.Items.Remove(b)
        AssertMirrored(c)
        c.Items.RemoveAt(0)
        c.Items(0) = New AdvancedComboBoxItem("y")
        AssertMirrored(c)
        Assert.Equal("y", c.Items(0).Text)
        c.Items.Clear()
        AssertMirrored(c)
    End Sub

    <Fact>
    Public Sub PaintsThePictureBeforeTheTextOnlyWhenThereIsOne()
        Dim c As New HostedBox(2)
        Dim red As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(red)
            g.Clear(Color.Red)
        End Using
        ' The index is set while there is no ImageList, so the first row paints text only,
        ' starting within the first 16 columns.
        c.Items(0).ImageIndex = 0
        Dim textOnly As Integer = FirstColumn(c.PaintRow(0, DrawItemState.None), SystemColors.ControlText)
        Assert.InRange(textOnly, 0, 15)

        c.ImageList = New ImageList()
        c.ImageList.ImageSize = New Size(16, 16)
        c.ImageList.Images.Add(red)
        Dim row As Bitmap = c.PaintRow(0, DrawItemState.None)
        Assert.Equal(0, FirstColumn(row, Color.Red))
        ' A 16-pixel picture shifts the text by exactly its width, so text at column 2 would move
        ' to column 18.
        Assert.Equal(textOnly + 16, FirstColumn(row, SystemColors.ControlText))
        ' Item 1 never had an ImageIndex set, so no red appears on its row.
        Assert.Equal(-1, FirstColumn(c.PaintRow(1, DrawItemState.None), Color.Red))
        Assert.Equal(DrawMode.OwnerDrawFixed, c.DrawMode)
        Assert.Equal(ComboBoxStyle.DropDownList, c.DropDownStyle)
    End Sub

    <Fact>
    Public Sub DisabledRowsArePaintedGreyEvenWhenSelected()
        Dim c As New HostedBox(2, 1)
        ' An enabled selected row does use HighlightText, so its absence on the disabled row comes
        ' from the Enabled flag, not the state.
        Assert.NotEqual(-1, FirstColumn(c.PaintRow(0, DrawItemState.Selected), SystemColors.HighlightText))
        For Each state As DrawItemState In {DrawItemState.None, DrawItemState.Selected}
            Dim row As Bitmap = c.PaintRow(1, state)
            Assert.NotEqual(-1, FirstColumn(row, SystemColors.InactiveCaption))
            Assert.Equal(-1, FirstColumn(row, SystemColors.ControlText))
            Assert.Equal(-1, FirstColumn(row, SystemColors.HighlightText))
        Next
    End Sub

    <Fact>
    Public Sub ADisabledPickIsRefused()
        Dim c As New HostedBox(2, 1)
        c.SelectedIndex = 1
        Assert.Equal(-1, c.SelectedIndex)
        c.SelectedIndex = 0
        ' A refused pick keeps the previous index, here 0, rather than clearing it.
        c.SelectedIndex = 1
        Assert.Equal(0, c.SelectedIndex)
        c.SelectedIndex = -1
        c.SelectedIndex = 1
        Assert.Equal(-1, c.SelectedIndex)
        c.SelectedIndex = 0
        c.Items.Clear()
        c.Items.Add("a")
        ' The flag is set before the item is added, and the refusal still applies after Clear.
        c.Items.Add(New AdvancedComboBoxItem("b") With {.Enabled = False})
        c.SelectedIndex = 1
        Assert.Equal(-1, c.SelectedIndex)
    End Sub

    <Fact>
    Public Sub NavigationKeysSkipDisabledItems()
        ' The enabled items are 1, 4, 5, 6, 7 and 9. From -1, Down skips 0 to reach 1, the next
        ' Down skips 2 and 3 to reach 4, Up from 1 stays put, and Down at 9 stays put.
        Dim c As New HostedBox(10, 0, 2, 3, 8)
        Assert.Equal(1, c.Press(Keys.Down))
        Assert.Equal(4, c.Press(Keys.Down))
        Assert.Equal(1, c.Press(Keys.Up))
        Assert.Equal(1, c.Press(Keys.Up))
        Assert.Equal(9, c.Press(Keys.End))
        Assert.Equal(9, c.Press(Keys.Down))
        Assert.Equal(1, c.Press(Keys.Home))
        Assert.Equal(9, c.Press(Keys.PageDown))
        Assert.Equal(1, c.Press(Keys.PageUp))
        c.SelectedIndex = 4
        Assert.Equal(9, c.Press(Keys.PageDown))
        c.SelectedIndex = 4
        Assert.Equal(1, c.Press(Keys.PageUp))
        Assert.Equal(0, c.KeysHeardByHost)
    End Sub

    <Fact>
    Public Sub NothingMovesWithoutAnEnabledTargetAndOtherKeysGoToTheBase()
        ' Only item 4 is enabled, so every navigation key from -1 or from 4 ends on 4.
        Dim c As New HostedBox(10, 0, 1, 2, 3, 5, 6, 7, 8, 9)
        Assert.Equal(4, c.Press(Keys.Up))
        For Each key As Keys In {Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End}
            Assert.Equal(4, c.Press(key))
        Next
        Dim none As New HostedBox(3, 0, 1, 2)
        ' With no enabled item, Down leaves the selection at -1.
        Assert.Equal(-1, none.Press(Keys.Down))
        Assert.Equal(0, c.KeysHeardByHost)
        ' A non-navigation key goes to the base handling, which raises KeyDown once.
        c.Press(Keys.A)
        Assert.Equal(1, c.KeysHeardByHost)
    End Sub

    <Fact>
    Public Sub SelectedItemIsTypedAndSelects()
        Dim c As New HostedBox(3)
        c.SelectedItem = c.Items(2)
        Assert.Equal(2, c.SelectedIndex)
        Dim picked As AdvancedComboBoxItem = c.SelectedItem
        Assert.Same(c.Items(2), picked)
    End Sub

    <Fact>
    Public Sub FindStringMatchesPrefixOrWholeTextFromStartIndex()
        Dim c As New AdvancedComboBox()
        For Each text As String In {"Apple", "Apricot", "Banana", "Ap"}
            c.Items.Add(text)
        Next
        c.Items(0).Enabled = False
        ' FindString ignores the Enabled flag and treats the start index as inclusive, so
        ' searching from 1 returns 1.
        Assert.Equal(0, c.FindString("Ap"))
        Assert.Equal(1, c.FindString("Ap", 1))
        Assert.Equal(-1, c.FindString("Apples"))
        ' The exact search skips the prefix matches at 0 and 1; searching from 1 for Apple misses
        ' index 0.
        Assert.Equal(3, c.FindStringExact("Ap"))
        Assert.Equal(-1, c.FindStringExact("Apple", 1))
        Assert.Equal(-1, c.FindString("Cherry"))
    End Sub

    <Fact>
    Public Sub CopyKeepsOnlyItemsAndStaysUsable()
        Dim a As New AdvancedComboBoxItem("a"), b As New AdvancedComboBoxItem("b")
        ' Only the two items survive the copy; the plain string is dropped.
        Dim copy As New AdvancedComboBoxItemCollection(New ArrayList(New Object() {a, "text", b}))
        Assert.Equal(2, copy.Count)
        Assert.Same(a, copy(0))
        Assert.Same(b, copy(1))
        Dim inserted As Integer = -1
        AddHandler copy.ItemInserted, Sub(index, value) inserted = index
        ' The added string becomes item 2 with Text c, and ItemInserted reports that index.
        copy.Add("c")
        Assert.Equal(2, inserted)
        Assert.Equal("c", copy(2).Text)
    End Sub

    <Fact>
    Public Sub HostHearsAcceptedPicksAndNeverADisabledIndex()
        Dim c As New HostedBox(5, 2)
        Dim heard As New List(Of Integer)
        AddHandler c.SelectedIndexChanged, Sub() heard.Add(c.SelectedIndex)
        c.SelectedIndex = 4
        c.SelectedIndex = 2
        ' Up from 4 lands on 3, and the refused pick of 2 raised no event, so 2 is never heard.
        c.Press(Keys.Up)
        Assert.Equal(4, heard(0))
        Assert.Equal(3, heard(heard.Count - 1))
        Assert.DoesNotContain(2, heard)
    End Sub
End Class
