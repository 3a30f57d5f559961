Imports System.Collections


''' <summary>
''' Typed list behind AdvancedComboBox.Items. Every change through it raises one of the events
''' below, which the control mirrors into its base list, and then repaints the control.
''' </summary>
Public Class AdvancedComboBoxItemCollection
    Inherits System.Collections.CollectionBase

#Region " Events "
    Public Event ItemChanged(ByVal index As Integer, ByVal OldValue As AdvancedComboBoxItem, ByVal NewValue As AdvancedComboBoxItem)
    Public Event ItemRemoved(ByVal index As Integer, ByVal Value As AdvancedComboBoxItem)
    Public Event ItemInserted(ByVal index As Integer, ByVal Value As AdvancedComboBoxItem)
    Public Event Cleared()
#End Region
    ''' <summary>
    ''' Owning control, refreshed after each change. It is set only by the first constructor; a
    ''' collection copied from an ICollection has none and skips the refresh.
    ''' </summary>
    Private mControl As AdvancedComboBox
    Public Sub New(ByVal oControl As AdvancedComboBox)
        mControl = oControl
    End Sub
    ''' <summary>
    ''' Returns the new item's index, which is also its index in the control's base list once
    ''' ItemInserted is handled.
    ''' </summary>
    Public Overloads Function Add(ByVal Value As AdvancedComboBoxItem) As Integer
        Return Me.List.Add(Value)
    End Function

    ''' <summary>
    ''' Wraps the text in a new enabled item without an image.
    ''' </summary>
    Public Overloads Function Add(ByVal text As String) As Integer
        Return Add(New AdvancedComboBoxItem(text))
    End Function

    Public Overloads Function Remove(ByVal Value As AdvancedComboBoxItem)
        List.Remove(Value)
    End Function

    Default Public Property Item(ByVal index As Integer) As AdvancedComboBoxItem
        Get
            Return DirectCast(Me.List(index), AdvancedComboBoxItem)
        End Get
        Set(ByVal Value As AdvancedComboBoxItem)
            ' Replacing an entry raises ItemChanged through OnSetComplete with both the old and
            ' the new item.
            Me.List(index) = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies only elements that are AdvancedComboBoxItem, skipping others.
    ''' </summary>
    Public Sub New(ByVal oCollection As System.Collections.ICollection)
        Dim val As Object
        For Each val In oCollection
            If TypeOf val Is AdvancedComboBoxItem Then
                Me.List.Add(val)
            End If
        Next
    End Sub

    Public Sub Insert(ByVal oIndex As Integer, ByVal Value As AdvancedComboBoxItem)
        Me.List.Insert(oIndex, Value)
    End Sub

    Public Function IndexOf(ByVal Value As AdvancedComboBoxItem) As Integer
        Return Me.List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As AdvancedComboBoxItem) As Boolean
        Return Me.List.Contains(Value)
    End Function


    ''' <summary>
    ''' Each Complete hook runs after the inner list has changed. The raised event therefore reports
    ''' the final index, so the base list can be updated at that position before the repaint.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
        If Not mControl Is Nothing Then mControl.Refresh()
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent ItemInserted(index, DirectCast(value, AdvancedComboBoxItem))
        If Not mControl Is Nothing Then mControl.Refresh()
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent ItemRemoved(index, DirectCast(value, AdvancedComboBoxItem))
        If Not mControl Is Nothing Then mControl.Refresh()
    End Sub

    Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        RaiseEvent ItemChanged(index, DirectCast(oldValue, AdvancedComboBoxItem), DirectCast(newValue, AdvancedComboBoxItem))
        If Not mControl Is Nothing Then mControl.Refresh()
    End Sub

End Class
