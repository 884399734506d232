''' <summary>
''' A scrolling list of TransferListItem rows in the chosen order. A click selects a row (Ctrl
''' adds to the selection), a right-click raises Context, and a row's double-click, keys and
''' drops reach the list's own events.
''' </summary>
Public Class TransferList
    Inherits UserControl

    ''' <summary>
    ''' ResizeItems picks a comparer for each value, and Recent is also the fallback used there.
    ''' </summary>
    Public Enum TransferListOrder
        Recent
        Progress
        Name
    End Enum

    ''' <summary>
    ''' Raised for a right-click on a row or on the empty area below the rows, always in the list's
    ''' own coordinates.
    ''' </summary>
    Public Event Context(ByVal sender As Object, ByVal e As MouseEventArgs)

    Private mItems As New TransferListItemCollection
    ''' <summary>
    ''' This can be the very same object as mItems after Select All, which RemoveItem and
    ''' ItemMouseDown both allow for.
    ''' </summary>
    Private mSelectedItems As New TransferListItemCollection
    Private mOrder As TransferListOrder = TransferListOrder.Recent

    Public Sub New()
        MyBase.New()
        AutoScroll = True
        mItems.Control = Me
    End Sub

#Region " Properties "

    Public ReadOnly Property Items() As TransferListItemCollection
        Get
            Return mItems
        End Get
    End Property

    ''' <summary>
    ''' Select All hands in Items itself; the next click replaces it with a new collection.
    ''' </summary>
    Public Property SelectedItems() As TransferListItemCollection
        Get
            Return mSelectedItems
        End Get
        Set(ByVal value As TransferListItemCollection)
            mSelectedItems = value
            For Each item As TransferListItem In mItems
                ' Every row is repainted, not just the changed ones, because the old and new
                ' selections are not compared.
                item.Invalidate()
            Next
        End Set
    End Property

    Public Property Order() As TransferListOrder
        Get
            Return mOrder
        End Get
        Set(ByVal value As TransferListOrder)
            mOrder = value
            ' Setting the order re-sorts and restacks the rows at once.
            ResizeItems()
        End Set
    End Property

#End Region

#Region " Items "

    Public Sub AddItem(ByVal item As TransferListItem)
        AddHandler item.MouseDown, AddressOf ItemMouseDown
        AddHandler item.DoubleClick, AddressOf ItemDoubleClick
        AddHandler item.KeyDown, AddressOf ItemKeyDown
        AddHandler item.DragEnter, AddressOf ItemDragEnter
        AddHandler item.DragDrop, AddressOf ItemDragDrop
        ' A row copies the list's AllowDrop only when it is added, so rows added earlier keep
        ' their old value.
        item.AllowDrop = AllowDrop
        Controls.Add(item)
        ResizeItems()
    End Sub

    Public Sub RemoveItem(ByVal item As TransferListItem)
        RemoveHandler item.MouseDown, AddressOf ItemMouseDown
        RemoveHandler item.DoubleClick, AddressOf ItemDoubleClick
        RemoveHandler item.KeyDown, AddressOf ItemKeyDown
        RemoveHandler item.DragEnter, AddressOf ItemDragEnter
        RemoveHandler item.DragDrop, AddressOf ItemDragDrop
        ' When the selection is Items itself it is left untouched, so this line never removes from
        ' Items; otherwise the row leaves the selection.
        If mSelectedItems IsNot mItems AndAlso mSelectedItems.IndexOf(item) >= 0 Then mSelectedItems.Remove(item)
        Controls.Remove(item)
        ResizeItems()
    End Sub

    ''' <summary>
    ''' Sorts the rows in the list's order and stacks them from the top, full width.
    ''' </summary>
    Public Sub ResizeItems()
        Select Case mOrder
            Case TransferListOrder.Progress
                mItems.Sort(New TransferListItemProgressComparer)
            Case TransferListOrder.Name
                mItems.Sort(New TransferListItemNameComparer)
            Case Else
                mItems.Sort(New TransferListItemRecentComparer)
        End Select

        SuspendLayout()
        Dim width As Integer = ClientSize.Width
        ' Once the rows stacked together are taller than the client area a vertical scroll bar
        ' appears, so its width is taken off to keep the rows from running under it.
        If mItems.Count * TransferListItem.ItemHeight > ClientSize.Height Then width -= SystemInformation.VerticalScrollBarWidth
        For i As Integer = 0 To mItems.Count - 1
            ' AutoScrollPosition.Y is zero or negative, so after scrolling 40 px down row 0 is
            ' placed at -40 and the rows keep their scrolled place.
            mItems(i).SetBounds(0, i * TransferListItem.ItemHeight + AutoScrollPosition.Y, Math.Max(0, width), TransferListItem.ItemHeight)
        Next
        ResumeLayout()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ResizeItems()
    End Sub

#End Region

#Region " Item Events "

    Private Sub ItemMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim item As TransferListItem = CType(sender, TransferListItem)
        ' Focus goes to the list itself, whose OnKeyDown also receives the keys forwarded from the
        ' rows.
        Focus()

        Dim selected As New TransferListItemCollection
        ' Ctrl toggles a row: the old selection is copied without it and it is added back only if
        ' it was not selected, so Ctrl-clicking a selected row deselects it.
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            For Each other As TransferListItem In mSelectedItems
                If other IsNot item Then selected.Add(other)
            Next
            If mSelectedItems.IndexOf(item) < 0 Then selected.Add(item)
        ElseIf e.Button = MouseButtons.Right AndAlso mSelectedItems.IndexOf(item) >= 0 Then
            ' A right-click inside the selection keeps it, so the menu acts on all of it.
            selected = mSelectedItems
        Else
            selected.Add(item)
        End If
        ' A new collection is assigned rather than the old one changed, so a Select All that
        ' handed in Items never alters Items.
        SelectedItems = selected

        If e.Button = MouseButtons.Right Then
            ' Row coordinates are shifted by the row's position, e.g. a click at (5, 3) on a row
            ' whose Top is 60 reaches Context as (5, 63).
            RaiseEvent Context(Me, New MouseEventArgs(e.Button, e.Clicks, e.X + item.Left, e.Y + item.Top, e.Delta))
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Focus()
        ' A right-click on the empty area raises Context without changing the selection.
        If e.Button = MouseButtons.Right Then RaiseEvent Context(Me, e)
        MyBase.OnMouseDown(e)
    End Sub

    Private Sub ItemDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Forwarding a row's event raises the list's own event, so handlers attach once to the
        ' list rather than to each row.
        OnDoubleClick(e)
    End Sub

    Private Sub ItemKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        OnKeyDown(e)
    End Sub

    Private Sub ItemDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        OnDragEnter(e)
    End Sub

    Private Sub ItemDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OnDragDrop(e)
    End Sub

#End Region

End Class
