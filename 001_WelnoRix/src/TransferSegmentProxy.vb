<Serializable()> Public Class TransferSegmentProxy
    Implements ITransferSegment

    Protected mComplete As Boolean

    Protected mOffset As Long
    Protected mBytes As Long

    Protected mBytesTransferred As Long
    Protected mBytesBuffered As Long

    Public ReadOnly Property Active() As Boolean Implements ITransferSegment.Active
        Get
            Return False
        End Get
    End Property

    Public Property BytesTransferred() As Long Implements ITransferSegment.BytesTransferred
        Get
            Return mBytesTransferred
        End Get
        Set(ByVal value As Long)
            ' No active-transfer check, since nothing ever runs on a proxy.
            mBytesTransferred = value
        End Set
    End Property

    Public Property BytesBuffered() As Long Implements ITransferSegment.BytesBuffered
        Get
            Return mBytesBuffered
        End Get
        Set(ByVal value As Long)
            mBytesBuffered = value
        End Set
    End Property

    Public Property Bytes() As Long Implements ITransferSegment.Bytes
        Get
            Return mBytes
        End Get
        Set(ByVal value As Long)
            mBytes = value
        End Set
    End Property

    Public Property Offset() As Long Implements ITransferSegment.Offset
        Get
            Return mOffset
        End Get
        Set(ByVal value As Long)
            mOffset = value
        End Set
    End Property

    ' states whether the transfer was comlete
    Public Property Complete() As Boolean Implements ITransferSegment.Complete
        Get
            Return mComplete
        End Get
        Set(ByVal value As Boolean)
            mComplete = value
        End Set
    End Property


End Class
