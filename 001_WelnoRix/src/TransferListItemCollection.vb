''' <summary>
''' A typed list of transfer items. Once Control is set, each add, remove or replace is also passed
''' to that TransferList, and the item's TransferList reference is set or cleared. Setting Control
''' does not pass along items already in the list.
''' </summary>
Public Class TransferListItemCollection
    Inherits CollectionBase

    Private mControl As TransferList = Nothing

    ''' <summary>
    ''' Sorts the inner list directly, and the control is not told of the new order.
    ''' </summary>
    Public Sub Sort(ByVal comparer As IComparer)
        MyBase.InnerList.Sort(comparer)
    End Sub

    Public Sub Add(ByRef item As TransferListItem)
        MyBase.List.Add(item)
        If mControl Is Nothing = False Then
            item.TransferList = mControl
            mControl.AddItem(item)
        End If
    End Sub

    Public Sub Remove(ByRef item As TransferListItem)
        ' CollectionBase raises ArgumentException for an item not in the list, so the control is
        ' then left as it was.
        MyBase.List.Remove(item)
        If mControl Is Nothing = False Then
            item.TransferList = Nothing
            mControl.RemoveItem(item)
        End If
    End Sub

    Public ReadOnly Property IndexOf(ByVal item As Object) As Integer
        Get
            ' Returns -1 when the item is absent.
            Return MyBase.InnerList.IndexOf(item)
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As TransferListItem
        Get
            Return MyBase.List(index)
        End Get
        Set(ByVal value As TransferListItem)
            ' The old item is read before it is overwritten, so the control can drop it and its
            ' reference can be cleared.
            Dim previous As TransferListItem = MyBase.List(index)
            MyBase.List(index) = value
            If mControl Is Nothing = False Then
                previous.TransferList = Nothing
                mControl.RemoveItem(previous)
                value.TransferList = mControl
                mControl.AddItem(value)
            End If
        End Set
    End Property

    Public Property Control() As TransferList
        Get
            Return Me.mControl
        End Get
        Set(ByVal value As TransferList)
            mControl = value
        End Set
    End Property
End Class
