Imports System.Threading
Imports System.Net.Sockets
''' <summary>
''' Base for one piece of a file transfer. It covers mBytes bytes starting at mOffset. A subclass
''' supplies Transfer, which runs on a background thread. The other members start that thread, ask
''' it to stop, or abort it, and refuse to change position or size while it runs.
''' </summary>
<Serializable()> Public MustInherit Class TransferSegment
    Implements ITransferSegment

    ''' <summary>
    ''' Not serialized, so after a segment is read back this is Nothing until the TransferFile
    ''' property is set again.
    ''' </summary>
    <NonSerialized()> _
    Protected mTransferFile As TransferFile
    Protected mActive As Boolean
    Protected mStop As Boolean
    Protected mComplete As Boolean

    ''' <summary>
    ''' Start of the segment within the file, with mBytes as its length; progress in
    ''' mBytesTransferred counts from 0 up to mBytes.
    ''' </summary>
    Protected mOffset As Long
    Protected mBytes As Long

    Protected mBytesTransferred As Long
    Protected mBytesBuffered As Long

    ''' <summary>
    ''' Thread and mutex cannot be serialized; Loaded creates a new mutex after the segment is read
    ''' back.
    ''' </summary>
    <NonSerialized()> _
    Protected mThread As Thread
    <NonSerialized()> _
    Protected mMutex As New Mutex

    Public Sub New(ByRef file As TransferFile, ByVal offset As Long, ByVal bytes As Long)

        ' Rejects negative values and any range that runs past the file's end. A FileLength of 0
        ' skips the end check. Example: with FileLength 1000, offset 900 and bytes 200, 1100
        ' exceeds 1000, so it throws.
        If bytes < 0 Or offset < 0 Or ((file.FileLength > 0) And (file.FileLength < (offset + bytes))) Then
            Throw New Exception(String.Format("Invalid offset specified for file {0}. You specified offset: {1} and byte count: {2}.", file.Name, offset, bytes))
        End If

        mTransferFile = file
        mOffset = offset
        mBytes = bytes
        mActive = False
        mComplete = False
        mBytesTransferred = 0
        mBytesBuffered = 0

    End Sub

    Protected MustOverride Sub Transfer()

    ''' <summary>
    ''' Does nothing while Active, so a second call cannot start a second thread over the same
    ''' range.
    ''' </summary>
    Public Sub StartTransfer()
        If Not Active Then
            Try
                mActive = True
                ' Clears any earlier stop request, because Transfer checks mStop before doing any
                ' work.
                mStop = False
                mThread = New Thread(AddressOf Me.Transfer)
                ' Runs at lowest priority; exceptions from creating or starting the thread are
                ' swallowed.
                mThread.Priority = ThreadPriority.Lowest
                mThread.Start()
            Catch ex As Exception
                'a problem occured starting
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Only raises the flag and returns without waiting. The running Transfer sees it between
    ''' chunks and ends on its own.
    ''' </summary>
    Public Sub StopTransfer()
        If mActive Then
            mMutex.WaitOne()
            Try
                mStop = True
            Finally
                mMutex.ReleaseMutex()
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Forcible stop, unlike StopTransfer. mActive is cleared here even when no thread was alive.
    ''' </summary>
    Public Sub KillTransfer()
        If mActive Then
            If mThread IsNot Nothing Then
                If mThread.IsAlive Then
                    Try
                        mThread.Abort()
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
        mActive = False
    End Sub

    ''' <summary>
    ''' Called after the segment is read back. No thread survives that, so the segment is marked
    ''' inactive and stopped.
    ''' </summary>
    Public Sub Loaded()
        mMutex = New Mutex
        mActive = False
        mStop = True
    End Sub

    Public Property TransferFile() As TransferFile
        Get
            Return mTransferFile
        End Get
        Set(ByVal value As TransferFile)
            mTransferFile = value
        End Set
    End Property
    
    Public ReadOnly Property Active() As Boolean Implements ITransferSegment.Active
        Get
            Return mActive
        End Get
    End Property

    Public Property BytesTransferred() As Long Implements ITransferSegment.BytesTransferred
        Get
            Return mBytesTransferred
        End Get
        Set(ByVal value As Long)
            ' Progress, size and offset may only be changed while no thread is transferring, so
            ' the worker never sees them move under it.
            If Not Active Then
                mBytesTransferred = value
            Else
                Throw New Exception("Cannot set property while transfer is active")
            End If
        End Set
    End Property

    Public Property BytesBuffered() As Long Implements ITransferSegment.BytesBuffered
        Get
            Return mBytesBuffered
        End Get

        Set(ByVal value As Long)
            If Not Active Then
                mBytesBuffered = value
            Else
                Throw New Exception("Cannot set property while transfer is active")
            End If
        End Set
    End Property

    Public Property Bytes() As Long Implements ITransferSegment.Bytes
        Get
            Return mBytes
        End Get
        Set(ByVal value As Long)
            If Not Active Then
                mBytes = value
            Else
                Throw New Exception("Cannot set property while transfer is active")
            End If
        End Set
    End Property

    Public Property Offset() As Long Implements ITransferSegment.Offset
        Get
            Return mOffset
        End Get
        Set(ByVal value As Long)
            If Not Active Then
                mOffset = value
            Else
                Throw New Exception("Cannot set property while transfer is active")
            End If
        End Set
    End Property

    Public Property Complete() As Boolean Implements ITransferSegment.Complete
        Get
            Return mComplete
        End Get
        Set(ByVal value As Boolean)
            ' Once Complete is True, any further assignment throws, even assigning True again.
            If Not mComplete Then
                mComplete = value
            Else
                Throw New Exception("Cannot set property while transfer is active")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from the owning file, so every segment of a file shares one throttle; UploadSegment
    ''' sleeps 100 × Throttle ms after each chunk.
    ''' </summary>
    Public ReadOnly Property Throttle() As Double
        Get
            Return mTransferFile.Throttle
        End Get
    End Property


End Class
