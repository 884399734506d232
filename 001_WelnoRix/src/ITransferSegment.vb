''' <summary>
''' What a file needs to know of each of its segments, whether a live TransferSegment or a
''' TransferSegmentProxy that stands for a range already stopped or merged.
''' </summary>
Public Interface ITransferSegment

    ReadOnly Property Active() As Boolean
    Property BytesTransferred() As Long
    Property BytesBuffered() As Long
    Property Bytes() As Long
    Property Offset() As Long
    Property Complete() As Boolean

End Interface
