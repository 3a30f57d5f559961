Imports System.ComponentModel


Public Class AdvancedComboBox
    ''' <summary>
    ''' Public item list. Its Cleared, ItemInserted, ItemRemoved and ItemChanged events are handled
    ''' below to copy every change into the base ComboBox list, so an index means the same item in
    ''' both lists.
    ''' </summary>
    Private WithEvents mItems As AdvancedComboBoxItemCollection
    ''' <summary>
    ''' Last index whose item was enabled when selected. OnSelectedIndexChanged falls back to it
    ''' when a disabled item gets picked, and -1 means there is no selection to return to, as after
    ''' the selection or the list is cleared.
    ''' </summary>
    Private mPreviousIndex As Integer = -1


    Public Sub New()
        mItems = New AdvancedComboBoxItemCollection(Me)
        ' Owner-draw fixed mode makes the base class raise DrawItem for each row, which is where
        ' the greyed text and pictures are painted. DropDownList stops free typing into the box.
        MyBase.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Public ReadOnly Property Items() As AdvancedComboBoxItemCollection
        Get
            Return mItems
        End Get
    End Property


    ''' <summary>
    ''' Optional. When Nothing, every row is drawn as text only, whatever the items' ImageIndex.
    ''' </summary>
    Private mImageList As ImageList
    Public Property ImageList() As ImageList
        Get
            Return mImageList
        End Get
        Set(ByVal Value As ImageList)
            mImageList = Value
        End Set
    End Property

    ''' <summary>
    ''' Paints one row. An index outside the base list, such as -1 for no selection, gets only its
    ''' background. Otherwise the text colour is chosen from the selected and enabled state, and an
    ''' image from mImageList is drawn before the text when the item has one.
    ''' </summary>
    Private Sub AdvancedComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MyBase.DrawItem
        Dim myBrush As Brush

        If e.Index = -1 Or e.Index > MyBase.Items.Count - 1 Then
            e.DrawBackground()
        Else
            If Not ((e.State And DrawItemState.Selected) Or Not Items.Item(e.Index).Enabled) Then
                e.DrawBackground()
            End If

            ' Disabled items use InactiveCaption whether selected or not. Enabled rows use
            ' HighlightText when selected and ControlText otherwise.
            If (e.State And DrawItemState.Selected) <> 0 Then
                If Items.Item(e.Index).Enabled = False Then
                    myBrush = SystemBrushes.InactiveCaption
                Else
                    myBrush = SystemBrushes.HighlightText
                End If
            Else
                If Items.Item(e.Index).Enabled = False Then
                    myBrush = SystemBrushes.InactiveCaption
                Else
                    myBrush = SystemBrushes.ControlText
                End If
            End If

            If mImageList Is Nothing Or Items.Item(e.Index).ImageIndex = -1 Then
                e.Graphics.DrawString(Items.Item(e.Index).Text, Me.Font, myBrush, e.Bounds.X, e.Bounds.Y)
            Else
                ' The picture is stretched to the image list's width and the full row height, and
                ' the text starts right after it. For example, with 16-pixel images the text
                ' begins at Bounds.X + 16.
                e.Graphics.DrawImage(mImageList.Images(Items.Item(e.Index).ImageIndex), e.Bounds.X, e.Bounds.Y, mImageList.ImageSize.Width, e.Bounds.Height)
                e.Graphics.DrawString(Items.Item(e.Index).Text, Me.Font, myBrush, e.Bounds.X + mImageList.ImageSize.Width, e.Bounds.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a getter is exposed, so through this type the owner-draw mode set in the constructor
    ''' cannot be changed.
    ''' </summary>
    Public Overloads ReadOnly Property DrawMode() As Windows.Forms.DrawMode
        Get
            Return MyBase.DrawMode
        End Get
    End Property

    ''' <summary>
    ''' Read-only for the same reason as DrawMode: the list style set in the constructor stays fixed
    ''' through this type.
    ''' </summary>
    Public Overloads ReadOnly Property DropDownStyle() As Windows.Forms.ComboBoxStyle
        Get
            Return MyBase.DropDownStyle
        End Get
    End Property
    ''' <summary>
    ''' Rejects disabled picks from any source, mouse or code, by putting the index back to
    ''' mPreviousIndex. That assignment re-enters this method with an enabled item or -1. With item
    ''' 0 enabled and item 1 disabled, choosing 1 after 0 returns the selection to 0. Only accepted
    ''' picks and -1 are handed on to the SelectedIndexChanged event.
    ''' </summary>
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        If Not SelectedIndex = -1 Then
            If Not Items.Item(MyBase.SelectedIndex).Enabled Then
                MyBase.SelectedIndex = mPreviousIndex
                Exit Sub
            Else
                mPreviousIndex = MyBase.SelectedIndex
            End If
        Else
            mPreviousIndex = -1
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub

    Private Sub mItems_Cleared() Handles mItems.Cleared
        MyBase.Items.Clear()
        mPreviousIndex = -1
    End Sub

    ''' <summary>
    ''' Writing Items(i) replaces the base entry at the same position, keeping both lists aligned.
    ''' </summary>
    Private Sub mItems_ItemChanged(ByVal index As Integer, ByVal OldValue As AdvancedComboBoxItem, ByVal NewValue As AdvancedComboBoxItem) Handles mItems.ItemChanged
        MyBase.Items.Item(index) = NewValue
    End Sub
    Private Sub mItems_ItemInserted(ByVal index As Integer, ByVal Value As AdvancedComboBoxItem) Handles mItems.ItemInserted
        MyBase.Items.Insert(index, Value)
    End Sub

    Private Sub mItems_ItemRemoved(ByVal index As Integer, ByVal Value As AdvancedComboBoxItem) Handles mItems.ItemRemoved
        MyBase.Items.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' Handles the navigation keys itself so that disabled items are skipped, and passes any other
    ''' key to the base class. Each branch marks the key handled and leaves the selection unchanged
    ''' when no enabled target exists.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim iIndex As Integer
        If e.KeyCode = Keys.Up Then
            e.Handled = True

            ' With nothing selected, Up selects the first enabled item rather than moving upward.
            If SelectedIndex = -1 Then
                For iIndex = 0 To Items.Count - 1
                    If Items.Item(iIndex).Enabled Then
                        SelectedIndex = iIndex
                        Exit Sub
                    End If
                Next
            Else
                iIndex = SelectedIndex - 1

                If iIndex < 0 Then
                    Exit Sub
                End If

                ' Walks upward over disabled items. With selection 3 and items 2 and 1 disabled it
                ' stops at 0; if item 0 were disabled too, the selection would stay at 3.
                While iIndex >= 0 And Not Items.Item(iIndex).Enabled
                    iIndex = iIndex - 1
                    If iIndex = -1 Then
                        Exit Sub
                    End If
                End While

                SelectedIndex = iIndex
                Exit Sub
            End If

        ElseIf e.KeyCode = Keys.Down Then
            e.Handled = True

            If SelectedIndex = -1 Then
                For iIndex = 0 To Items.Count - 1
                    If Items.Item(iIndex).Enabled Then
                        SelectedIndex = iIndex
                        Exit Sub
                    End If
                Next
            Else
                iIndex = SelectedIndex + 1

                If iIndex > Items.Count - 1 Then
                    Exit Sub
                End If

                ' Walks downward over disabled items. With five items, selection 1 and items 2 and
                ' 3 disabled, the loop ends at 4 because 4 is not below Count - 1. If item 4 were
                ' disabled too, the check inside exits without moving.
                While iIndex < Items.Count - 1 And Not Items.Item(iIndex).Enabled
                    iIndex = iIndex + 1
                    If iIndex = Items.Count - 1 AndAlso Not Items.Item(iIndex).Enabled Then
                        Exit Sub
                    End If
                End While

                SelectedIndex = iIndex
                Exit Sub
            End If

        ElseIf e.KeyCode = Keys.Home Then
            e.Handled = True
            For iIndex = 0 To Items.Count - 1
                If Items.Item(iIndex).Enabled Then
                    SelectedIndex = iIndex
                    Exit Sub
                End If
            Next

        ElseIf e.KeyCode = Keys.End Then
            e.Handled = True
            For iIndex = Items.Count - 1 To 0 Step -1
                If Items.Item(iIndex).Enabled Then
                    SelectedIndex = iIndex
                    Exit Sub
                End If
            Next

        ElseIf e.KeyCode = Keys.PageDown Then
            e.Handled = True
            ' Pages by seven rows. With ten items and selection 5, the target 12 is past the end,
            ' so the scan below picks the last enabled item counting back from 9.
            iIndex = SelectedIndex + 7
            If iIndex > Items.Count - 1 Then
                iIndex = Items.Count - 1
                While iIndex >= 0
                    If Items.Item(iIndex).Enabled Then
                        SelectedIndex = iIndex
                        Exit Sub
                    Else
                        iIndex = iIndex - 1
                    End If
                End While

            Else
                ' Within range, the target moves forward past disabled items, using the same
                ' end-of-list rule as the Down key.
                While iIndex < Items.Count - 1 And Not Items.Item(iIndex).Enabled
                    iIndex = iIndex + 1
                    If iIndex = Items.Count - 1 AndAlso Not Items.Item(iIndex).Enabled Then
                        Exit Sub
                    End If
                End While
                SelectedIndex = iIndex
                Exit Sub
            End If


        ElseIf e.KeyCode = Keys.PageUp Then
            e.Handled = True
            ' Pages up by seven rows. With selection 4 the target is -3, so the first enabled item
            ' is chosen instead. With selection 10 the target 3 is walked back over disabled
            ' items, and nothing changes if no enabled item is left above.
            iIndex = SelectedIndex - 7
            If iIndex < 0 Then
                For iIndex = 0 To Items.Count - 1
                    If Items.Item(iIndex).Enabled Then
                        SelectedIndex = iIndex
                        Exit Sub
                    End If
                Next
                Exit Sub
            End If

            If iIndex < 0 Then
                Exit Sub
            End If

            While iIndex >= 0 And Not Items.Item(iIndex).Enabled
                iIndex = iIndex - 1
                If iIndex = -1 Then
                    Exit Sub
                End If
            End While

            SelectedIndex = iIndex
            Exit Sub
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    ''' <summary>
    ''' Hides the base property so callers get an AdvancedComboBoxItem. A disabled item that is
    ''' still selected is not returned.
    ''' </summary>
    Public Shadows Property SelectedItem() As AdvancedComboBoxItem
        Get
            If MyBase.SelectedItem Is Nothing Then
                Return MyBase.SelectedItem
            End If

            ' Reading the property has a side effect: a disabled selection is cleared by setting
            ' SelectedIndex to -1 before Nothing is returned.
            If Not DirectCast(MyBase.SelectedItem, AdvancedComboBoxItem).Enabled Then
                SelectedIndex = -1
                Return Nothing
            End If
            Return MyBase.SelectedItem
        End Get
        Set(ByVal Value As AdvancedComboBoxItem)
            MyBase.SelectedItem = Value
        End Set
    End Property
    Public Overloads Function FindString(ByVal s As String) As Integer
        Return FindString(s, 0)
    End Function
    ''' <summary>
    ''' Prefix search over item Text, starting at startIndex inclusive, and disabled items are not
    ''' skipped. For example, "Ap" matches "Apple". Returns -1 when nothing from startIndex on
    ''' matches.
    ''' </summary>
    Public Overloads Function FindString(ByVal s As String, ByVal startIndex As Integer) As Integer
        Dim i As Integer = startIndex
        For i = startIndex To Items.Count - 1
            ' Left takes as many characters as s has, so a Text shorter than s cannot match.
            If Strings.Left(Items(i).Text, Len(s)) = s Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Overloads Function FindStringExact(ByVal s As String) As Integer
        Return FindStringExact(s, 0)
    End Function
    ''' <summary>
    ''' Same scan as FindString, but the whole Text must equal s.
    ''' </summary>
    Public Overloads Function FindStringExact(ByVal s As String, ByVal startIndex As Integer) As Integer
        Dim i As Integer = startIndex
        For i = startIndex To Items.Count - 1
            If Items(i).Text = s Then
                Return i
            End If
        Next
        Return -1
    End Function
End Class
