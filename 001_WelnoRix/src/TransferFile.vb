Imports System.IO

''' <summary>
''' Serializable so queued transfers can be saved and restored. The NonSerialized fields come back
''' as Nothing or 0, so Loaded must run and TransferManager must be set before the object is used
''' again.
''' </summary>
<Serializable()> Public MustInherit Class TransferFile

    'Define file transfer statuses
    Public Enum FileStatus
        ''' <summary>
        ''' No member has the value 0, so a status of 0 means it was never set; Loaded turns that
        ''' into Queued.
        ''' </summary>
        Killed = 1
        Failed = 2
        Complete = 3
        Stopped = 4
        Queued = 5
        Connecting = 6
        Transferring = 7
    End Enum
    'Define transfer types
    Public Enum TransferTypes
        Upload = 0
        Download = 1
    End Enum

#Region "Variables"

    'Event delegates
    <NonSerialized()> Protected mTransferManager As TransferManager
    <NonSerialized()> Protected mSocketConnection As SocketConnection
    'Threads
    <NonSerialized()> Protected mSyncroniseThread As System.Threading.Thread 'new threads for communication and disconnecting
    Protected mSynchronised As Boolean
    Protected mNegotiated As Boolean
    'Variables/Objects
    Protected mSegments As New ArrayList
    Protected mSegmentCount As Integer
    Protected mName As String
    Protected mFileLength As Long
    Protected mPriority As Integer
    Protected mSegmentBufferLength As Long
    Protected mSegmentChunkLength As Long
    Protected mFileIndex As Long
    Protected mStatus As FileStatus
    Protected mUpdateNeeded As Boolean
    Protected mFirstSegmentPass As Boolean
    'File transfer rates
    Protected mPreviousBytesTransferred As Long
    Protected mPreviousUpdateTime As Long
    Protected mTransferRate As Long
    Protected mTransferRateCalculate As Long
    'File disconnect
    Protected mExceptionWaitTime As Long
    Protected mNonFatalExceptionCount As Long

    'Graphical variables
    <NonSerialized()> Protected mBytesTransferred As Long
    <NonSerialized()> Protected mControl As TransferListItem
    'Exceptions
    Protected mException As Exception

#End Region

#Region "MustOverride Functions"

    Public MustOverride Sub SyncroniseTransfer()
    Public MustOverride Sub NegotiateTransfer()
    Public MustOverride Sub CompleteTransfer()
    Public MustOverride Function GetTransferSegment(ByRef file As TransferFile, ByVal offset As Long, ByVal bytes As Long) As TransferSegment
    Public MustOverride Sub GoToFile()

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The file index is the UTC creation time in 100-nanosecond ticks. It identifies the item in
    ''' the list control and breaks priority ties, with newer files first. The buffer, chunk and
    ''' count setters throw if the stored settings fall outside their ranges.
    ''' </summary>
    Public Sub New(ByRef transferManager As TransferManager)

        'Set the throttle property
        mTransferManager = transferManager
        'Set the file status
        mStatus = FileStatus.Queued
        'Defaults
        mNegotiated = False
        mSynchronised = False
        mFirstSegmentPass = True
        mExceptionWaitTime = 0
        mNonFatalExceptionCount = 0
        SegmentCount = 0
        Priority = 2
        'Set segment buffer settings
        SegmentBufferLength = My.Settings.TransferFileSegmentBufferLength
        SegmentChunkLength = My.Settings.TransferFileSegmentChunkLength
        'Set the file index
        mFileIndex = DateTime.UtcNow.ToFileTimeUtc

    End Sub

#End Region

#Region "Segments"

    ''' <summary>
    ''' Determine a maximum segment size, the upper bound that
    ''' a segmnet can increase to
    ''' </summary>
    ''' <returns>Integer, bytes that is the maximum size</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaximumSegmentSize() As Long

        Get

            ' SegmentCount must be above zero here. Example: 10,000,000 bytes over 4 segments
            ' gives 2,500,000. That is clamped to the max setting and then to the min setting, so
            ' the minimum wins if the two settings cross.
            Dim result As Long = Math.Round(FileLength / SegmentCount)
            If result > My.Settings.TransferFileSegmentMaxSize Then result = My.Settings.TransferFileSegmentMaxSize
            If result < My.Settings.TransferFileSegmentMinSize Then result = My.Settings.TransferFileSegmentMinSize

            Return result

        End Get
    End Property

    ''' <summary>
    ''' Load all segment child objects (if any exist) with the transfer file reference
    ''' and call the segment loaded function
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Loaded()

        'Zero the bytes transferred
        mBytesTransferred = 0
        mUpdateNeeded = True
        mSynchronised = False
        mExceptionWaitTime = 0
        mNonFatalExceptionCount = 0

        If mStatus = Nothing Then mStatus = FileStatus.Queued
        ' Reattach each restored segment to this file; entries that are not TransferSegment are
        ' left as they are.
        For Each segment As ITransferSegment In mSegments
            If TypeOf segment Is TransferSegment Then
                Dim localSegment As TransferSegment = segment
                localSegment.TransferFile = Me
                localSegment.Loaded()
            End If
        Next


    End Sub

    ''' <summary>
    ''' Ensures that the correct number of file segments exist, which can
    ''' be equal, more or less than the original number specified.  Takes
    ''' into account the file status for the amount of segments available.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub UpdateSegments()

        'Check if segmentation is possible
        If SegmentCount = 0 Then
            'Set the segmnetation status to queued
            mStatus = FileStatus.Queued
        ElseIf ActiveSegments > SegmentCount Then
            'Decrease active segment count if necessary
            Do While ActiveSegments > SegmentCount
                ' StopSegment stops one segment and returns False, so one surplus segment is taken
                ' out per Update; it ends at its next chunk and the file keeps transferring.
                If Not StopSegment() Then Exit Do
            Loop
        Else
            'Create new segments if necessary
            Dim s As Integer = 0
            ' Outside the Transferring status ActiveSegments equals SegmentCount, so neither loop
            ' runs. s caps the starts at SegmentCount per call, and the loop ends early once
            ' StartSegment finds nothing left to schedule.
            Do While ActiveSegments < SegmentCount AndAlso s < SegmentCount
                If Not StartSegment() Then Exit Do
                s += 1
            Loop
        End If

        mFirstSegmentPass = False

    End Sub

    Protected Function StopSegment() As Boolean

        For Each segment As ITransferSegment In mSegments
            If segment.Active And TypeOf segment Is TransferSegment Then
                'Take out a segment
                DirectCast(segment, TransferSegment).StopTransfer()
                Exit For
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Starts at most one new segment at the first unscheduled byte range and returns whether it
    ''' did. Segments are sorted by offset first because both the merge pass and the coverage scan
    ''' walk the list in order.
    ''' </summary>
    Protected Overridable Function StartSegment() As Boolean

        'Get the current segments in the queue
        If mSegments.Count > 1 Then mSegments.Sort(New TransferSegmentOffsetComparer)


        'Variables used to store details about the next segment in the file to download
        'bytes = file index, remaining bytes
        'segmentBytes = file index
        'highest = the highest byte extent to which there are no segments running
        'remaining = number of remaining unscheduled segments
        'extent = the furthest byte reached by any segment
        Dim bytes, segmentBytes As Long
        ' highest is the end of the range covered without gaps from byte 0. remaining is the size
        ' of the first gap after it, or 0 if there is none.
        Dim highest, remaining, extent As Long

        ' A zero-length file still needs one segment so the transfer runs and completes; the Count
        ' check stops it being created twice.
        If FileLength = 0 Then
            'Only download a zero length file once
            If mSegments.Count > 0 Then Return False
            'Create a new segment
            Dim segment As TransferSegment = GetTransferSegment(Me, 0, 0)
            'Start the segment
            segment.StartTransfer()
            'Add the segment
            mSegments.Add(segment)
            mSegmentCount = 1
            mUpdateNeeded = True
            'Return success
            Return True

        End If

        Dim currentSegment, nextSegment As ITransferSegment
        Dim segmentTemp As TransferSegmentProxy

        'Consolidate any neighbouring segments before we update
        For sx As Integer = 0 To mSegments.Count - 2

            ' The loop bound is fixed when the loop starts, but RemoveAt shrinks the list, so this
            ' exits once sx runs past the new end.
            If sx > mSegments.Count - 2 Then Exit For

            currentSegment = mSegments.Item(sx)
            nextSegment = mSegments.Item(sx + 1)

            'If the current segment is not active and the extent of its
            'transferfile is adjacent to the start of the next segment
            If Not currentSegment.Active AndAlso
                (Not nextSegment.Active AndAlso currentSegment.Offset + currentSegment.BytesTransferred = nextSegment.Offset) Then

                'Consolidate the segments
                segmentTemp = New TransferSegmentProxy
                ' Two stopped neighbours, where the first reached the start of the second, become
                ' one proxy. Example: offset 0 with 500 transferred and offset 500 with 300
                ' transferred become offset 0 with 800 transferred. Only pairs merge in one pass,
                ' so stopped segments A, B and C leave AB and C until the next call.
                segmentTemp.Complete = False
                segmentTemp.Bytes = nextSegment.Bytes + currentSegment.Bytes
                segmentTemp.Offset = currentSegment.Offset
                segmentTemp.BytesTransferred = currentSegment.BytesTransferred + nextSegment.BytesTransferred
                mSegments.Item(sx) = segmentTemp
                'Remove the next segment, we are carrying on with the range in the first segment
                mSegments.RemoveAt(sx + 1)

            End If

        Next

        'Careful analysis of the results is necassary, the assumptions being:
        '- One frame exists in blocks of at least one segment:
        '  - If no unscheduled subsequent frame to the extent of FileLength then schedule the remainder of the file
        '- If frame blocks do not fully extend to FileLength, but the segments extend
        '  an equal length: Cancel the last segment and create a new segment to exend to FileLength

        'Find the highest current scheduled byte
        highest = 0
        'Find the number of remaining unscheduled segments
        remaining = 0
        'Find the furthest extent of all segments
        extent = 0

        ' Active segments count with their full scheduled range, stopped ones only with the bytes
        ' actually received. An unfinished stopped range is therefore treated as unscheduled
        ' again.
        For Each segment As ITransferSegment In mSegments

            'Check segment validity
            segmentBytes = 0
            bytes = 0

            'Get the extent of the current segment
            If segment.Active Then
                bytes = segment.Offset
                segmentBytes = segment.Bytes
            Else
                bytes = segment.Offset
                segmentBytes = segment.BytesTransferred
            End If

            'Test whether the segment fits within any current frame
            If bytes <= highest Then
                'Test whether the segment increases the frame length
                If bytes + segmentBytes > highest Then highest = bytes + segmentBytes
            Else
                'The segment occurs beyond the current highest frame, segments are arranged incorrectly
                remaining = bytes - highest
                ' The first gap ends the scan. Example: an active segment over bytes 0 to 999
                ' followed by one at offset 1500 gives highest 1000 and remaining 500. extent is
                ' only tracked up to this point.
                Exit For
            End If

            'Increase the extent of the file segments
            extent = Math.Max(extent, bytes + segmentBytes)

        Next

        'Test if the file is scheduled (use a bitwise And comparison to force evaluation of the complete comparison) 
        If (highest = 0 And remaining = 0 And extent < FileLength) Or (highest = 0 And remaining > 0) Or (highest > 0 And highest < FileLength) Then

            'Set up the remaining segment length and byte index
            If remaining = 0 Then remaining = FileLength - highest
            ' A segment is scheduled in three cases: nothing is covered and the segments fall
            ' short of the file, there is a gap before the first segment, or coverage stops before
            ' FileLength. remainingTemp keeps the true gap size, so raising to the minimum never
            ' runs past the gap or the end of the file. Example: a 10,000,000-byte file with 4
            ' segments and nothing scheduled gets a segment at 0 of 2,500,000 bytes, then clamped
            ' by the size settings.
            Dim remainingTemp As Long = remaining
            'Create segments using the highest amount, no larger than the remaining file length
            'divided by the number of available segments
            If remaining > (FileLength / SegmentCount) Then remaining = Math.Floor(FileLength / SegmentCount)
            'Offset the segments within certain bounds
            'Check that remaining is not greater than the segment maximum size
            Dim segmentMaximum As Long = MaximumSegmentSize
            If remaining > segmentMaximum Then remaining = segmentMaximum
            If remaining < My.Settings.TransferFileSegmentMinSize Then remaining = Math.Min(remainingTemp, My.Settings.TransferFileSegmentMinSize)

            'Create a new segment
            Dim segment As TransferSegment = GetTransferSegment(Me, highest, remaining)
            'Start the segment
            segment.StartTransfer()
            'Add the segment
            mSegments.Add(segment)
            ' The new segment is appended unsorted; the sort at the start of the next call
            ' restores offset order.
            mUpdateNeeded = True
            'Return success
            Return True

        Else
            Return False
        End If

    End Function

    Protected Function CleanFileName(ByVal fileName As String) As String
        fileName = CleanName(fileName, New String(System.IO.Path.GetInvalidFileNameChars))
        ' The directory separator is also stripped so the result stays a single path component.
        fileName = fileName.Replace(System.IO.Path.DirectorySeparatorChar, "")
        Return fileName
    End Function

    Protected Function CleanFolderName(ByVal folderName As String) As String
        Return CleanName(folderName, New String(System.IO.Path.GetInvalidPathChars))
    End Function

    ''' <summary>
    ''' Characters are removed, not replaced, so a name made only of invalid characters comes back
    ''' empty.
    ''' </summary>
    Private Function CleanName(ByVal name As String, ByVal invalidCharacters As String) As String

        For Each c As Char In invalidCharacters
            'Remove characters from the filename
            name = name.Replace(c, "")
        Next
        Return name

    End Function

#End Region

#Region "Connection"

    ''' <summary>
    ''' Start the transfer of this file object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartTransfer()

        ' A finished or running transfer is not queued again.
        If Status = FileStatus.Complete OrElse Status = FileStatus.Transferring Then Return

        ' Reset when the status no longer allows a start (Killed or Failed) or when progress
        ' exists that cannot be resumed. KillTransfer returns at once for Killed and Failed
        ' because Complete covers them, so the Clear does the reset. The Killed status it sets is
        ' overwritten with Queued below. Errors are swallowed so the file is always queued again.
        Try

            'Check if the files should be reset or resumed
            If Not CanStart OrElse (Not CanResume AndAlso (mSegments.Count > 0 OrElse mNegotiated)) Then
                'Reset the segments
                mBytesTransferred = 0
                mNegotiated = False
                'Kill any active connections for this transfer
                KillTransfer()
                'Clear the segments
                mSegments.Clear()
            Else
                PrintSegments()
            End If

            'Prepare for transfer
        Catch ex As Exception
        End Try

        'Flag to update the transfer details
        mUpdateNeeded = True
        'Reset any previous exceptions
        mException = Nothing
        'Set synchronised to false
        mSynchronised = False
        'Set the high level file status
        mStatus = FileStatus.Queued
        'Add current object to the pending queue
        mTransferManager.AddFileToPendingQueue(Me)

    End Sub

    Protected Sub StartSynchronisation()

        ' With no segment slots the file waits in Queued; the update flag is set only when the
        ' status actually changes.
        If SegmentCount = 0 Then

            'Set the synchronisation status to queued
            If mStatus <> FileStatus.Queued Then
                mUpdateNeeded = True
                mStatus = FileStatus.Queued
            End If

        ElseIf mSynchronised AndAlso mNegotiated Then

            mUpdateNeeded = True
            mStatus = FileStatus.Transferring

        Else

            'Ensure that the syncronise thread is inactive
            If mSyncroniseThread Is Nothing OrElse Not mSyncroniseThread.IsAlive Then

                'Transfer is not active...
                'Attempt to start the synchronisation process
                Try
                    'Set up the thread
                    mStatus = FileStatus.Connecting
                    mUpdateNeeded = True
                    ' Only one background thread runs at a time. Negotiation runs first, and
                    ' synchronisation starts only once mNegotiated is set. The status stays
                    ' Connecting while the thread runs, and each Update call returns here until
                    ' both flags are set. A failed thread start clears the reference so the next
                    ' call tries again.
                    If mNegotiated Then
                        mSyncroniseThread = New System.Threading.Thread(AddressOf SyncroniseTransfer)
                        mSyncroniseThread.Start()
                    Else
                        mSyncroniseThread = New System.Threading.Thread(AddressOf NegotiateTransfer)
                        mSyncroniseThread.Start()
                    End If

                Catch ex As Exception
                    'Kill the thread and return
                    mSyncroniseThread = Nothing

                End Try

            End If

        End If

    End Sub

    Public ReadOnly Property Syncronising() As Boolean

        Get
            If mSyncroniseThread Is Nothing OrElse Not mSyncroniseThread.IsAlive Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Decides if resuming is possible and stops the syncronisation thread
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub StopTransfer()

        'Check if the task has already completed
        If Complete Then Exit Sub

        mUpdateNeeded = True
        mStatus = FileStatus.Stopped
        ' The field is set directly, bypassing the setter; with a count of 0 no new segments are
        ' started until a new count is set.
        mSegmentCount = 0
        If mSyncroniseThread IsNot Nothing AndAlso mSyncroniseThread.IsAlive Then mSyncroniseThread.Abort()

        'Stop all segments
        For i As Integer = 0 To mSegments.Count - 1
            If TypeOf mSegments.Item(i) Is TransferSegment Then
                DirectCast(mSegments.Item(i), TransferSegment).StopTransfer()
            End If
        Next

    End Sub

    Public Overridable Sub Cleanup()

    End Sub

    Public Overridable Sub KillTransfer()

        'Check if the task has already completed
        If Complete Then Exit Sub

        ' Each segment is killed in its own Try so one failure does not stop the rest; Finally
        ' marks the file Killed even when something throws.
        Try

            'Stop the communication thread
            If mSyncroniseThread IsNot Nothing AndAlso mSyncroniseThread.IsAlive Then mSyncroniseThread.Abort()

            'Kill segments
            For i As Integer = 0 To mSegments.Count - 1
                Try
                    If TypeOf mSegments.Item(i) Is TransferSegment Then
                        DirectCast(mSegments.Item(i), TransferSegment).KillTransfer()
                    End If
                Catch eX As Exception
                    'Destroy

                End Try
            Next

        Catch ex As Exception
            'Destroy
        Finally
            'Change the file status
            mStatus = FileStatus.Killed
            mUpdateNeeded = True
        End Try

    End Sub

    ''' <summary>
    ''' Updates the transfer segments and fully synchronises once all segments
    ''' have been complete
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Update()

        Select Case Status
            Case FileStatus.Queued
                StartSynchronisation()
            Case FileStatus.Connecting
                StartSynchronisation()
            Case FileStatus.Transferring
                ' Clearing the cached total makes BytesTransferred sum the segments again on this
                ' call.
                mBytesTransferred = 0
                UpdateSegments()
                ' After the last segment completes, clearing mSynchronised makes the
                ' synchronisation step run once more.
                If SegmentsComplete Then
                    mSynchronised = False
                    StartSynchronisation()
                End If
        End Select

        ' mExceptionWaitTime counts Update calls. Each segment error adds 25, so growth is blocked
        ' for 25 calls per error.
        If mExceptionWaitTime > 0 Then mExceptionWaitTime -= 1

    End Sub

#End Region

#Region "Graphic"

    Public Overridable Sub DrawGrid()

        'Check whether the grid needs to be drawn
        If Not mUpdateNeeded Or mControl Is Nothing Then Exit Sub

        mControl.SuspendLayout()

        Try

            ' Keep redrawing on every call only while transferring; other states draw once per
            ' change.
            mUpdateNeeded = (Status = FileStatus.Transferring)

            'Update all the default visualised values for the transfer list item
            Dim elapsed As Long = Environment.TickCount - mPreviousUpdateTime
            ' Rate samples are taken only between 50 ms and 2 s apart. A negative gap after
            ' TickCount wraps also fails the test, but the baseline below is still reset.
            If elapsed < 2000 And elapsed > 50 Then

                If BytesTransferred > 0 Then
                    ' Bytes per second from the latest sample only, with no averaging. Example:
                    ' 300,000 new bytes over 1,500 ms gives 200,000.
                    Dim result As Long = (1000 * (BytesTransferred - mPreviousBytesTransferred)) / elapsed
                    If mTransferRate = 0 Then
                        mTransferRate = result
                        mTransferRateCalculate = 1
                    Else
                        mTransferRate = result
                        mTransferRateCalculate += 1
                    End If
                Else
                    mTransferRateCalculate = 0
                    mTransferRate = 0
                End If

            End If

            mPreviousUpdateTime = Environment.TickCount
            mPreviousBytesTransferred = BytesTransferred
            ' Time left is shown only after three samples in a row. Example: 4,000,000 bytes left
            ' at 200,000 per second shows 20 seconds.
            If mTransferRate > 0 And mTransferRateCalculate > 2 Then
                Dim sec As Long = (FileLength - BytesTransferred) / mTransferRate
                mControl.SecondsLeft = sec
            End If

            'Update the properties for the transfer item control
            mControl.Message = Message
            mControl.FileStatus = Status
            mControl.Bytes = FileLength
            mControl.BytesTransferred = BytesTransferred
            mControl.Priority = Priority
            mControl.SupportResume = CanResume
            mControl.TransferRate = mTransferRate
            mControl.Text = Name

        Finally

            mControl.ResumeLayout()

        End Try

    End Sub

    Protected Sub PrintSegments()

        'Check each segment
        For Each segment As ITransferSegment In mSegments
        Next

    End Sub

    Protected Sub PrintProgress()

        'Draw the progress values for perusing
        Dim highestMap As Long = 0
        'Check through each segment
        For Each segment As ITransferSegment In mSegments
            If segment.BytesTransferred > 0 AndAlso highestMap < segment.Offset + segment.BytesTransferred Then
                highestMap = segment.Offset + segment.BytesTransferred
            End If
        Next

    End Sub

#End Region

#Region "Exceptions"

    ''' <summary>
    ''' Each lost segment frees one slot and delays growth by 25 Update calls. More than 10 in a row
    ''' without SegmentSuccess fails the file through the Exception setter. Otherwise, losing the
    ''' last slot sends the file back to Queued.
    ''' </summary>
    Public Sub NonFatalSegmentException(Optional ByVal ex As Exception = Nothing)

        'Offset the exception count
        mNonFatalExceptionCount += 1
        'Wait before increasing the segments again
        mExceptionWaitTime += 25
        mSegmentCount -= 1

        If mNonFatalExceptionCount > 10 Then
            'Record the exception and fail the transfer
            Exception = IIf(ex IsNot Nothing, ex, New Exception("The connection to the remote server was lost"))
        ElseIf mSegmentCount <= 0 Then
            'Reset so it is queued
            mStatus = FileStatus.Queued
        End If

    End Sub

    Public Sub SegmentSuccess(Optional ByVal Segment As TransferSegment = Nothing)
        'Reset on success
        mNonFatalExceptionCount = 0
    End Sub

    Public ReadOnly Property CanIncreaseSegmentCount() As Boolean
        Get
            Return (mExceptionWaitTime <= 0)
        End Get
    End Property

#End Region

#Region "Properties"

    Public Property Control() As TransferListItem

        Get

            Return mControl

        End Get
        Set(ByVal value As TransferListItem)
            'Set the file control and create a link
            Try
                ' Binds the list control and draws it at once; errors are swallowed so this setter
                ' never throws.
                mControl = value
                mControl.Text = Name
                'Set the file index
                mControl.TransferFileIndex = FileIndex
                'Draw the latest details
                mUpdateNeeded = True
                DrawGrid()
            Catch ex As Exception
                'Do nothing
            End Try
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Return mPriority
        End Get
        Set(ByVal value As Integer)
            'Set the priority
            mPriority = value
            DrawGrid()
        End Set
    End Property

    ''' <summary>
    ''' Accepts 0 to 1,048,576 inclusive.
    ''' </summary>
    Public Property SegmentBufferLength() As Long
        'The buffer length is the number of segment chunks to read before storing
        'Ie. This allows the transfer to manager how much data it has to read into memory
        'before filestream'ing
        Get
            Return mSegmentBufferLength
        End Get
        Set(ByVal value As Long)
            'Set the segment buffer length
            If value <= 1048576 And value >= 0 Then
                mSegmentBufferLength = value
            Else
                Throw New Exception("Invalid segment buffer length specified")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Accepts 1 to 1,048,575; zero is rejected.
    ''' </summary>
    Public Property SegmentChunkLength() As Long
        Get
            Return mSegmentChunkLength
        End Get
        Set(ByVal value As Long)
            'Set the segment chunk length
            If value < 1048576 And value > 0 Then
                mSegmentChunkLength = value
            Else
                Throw New Exception("Invalid segment chunk length specified")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Accepts 0 to 999; 0 leaves no slots and keeps the file queued.
    ''' </summary>
    Public Property SegmentCount() As Integer
        Get
            Return mSegmentCount
        End Get
        Set(ByVal value As Integer)
            'Set the segment count
            If value < 1000 And value >= 0 Then
                mSegmentCount = value
            Else
                Throw New Exception("Invalid segment count specified")
            End If
        End Set
    End Property

    Public Property TransferManager() As TransferManager
        Get
            Return mTransferManager
        End Get
        Set(ByVal value As TransferManager)
            'Set the file source
            mTransferManager = value
        End Set
    End Property

    Public Property Exception() As Exception

        Get
            Return mException
        End Get
        Set(ByVal value As Exception)

            'Check for the difference
            If mException Is value Then Exit Property
            'Set the last recorded exception
            mUpdateNeeded = True
            ' Compared by reference. Setting an exception marks the file Failed; clearing it to
            ' Nothing leaves the status unchanged.
            mException = value
            'Update the status
            If mException IsNot Nothing Then mStatus = FileStatus.Failed

        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property FileLength() As Long
        Get
            Return mFileLength
        End Get
    End Property

    ''' <summary>
    ''' 0 doubles as "not computed", so a file with no bytes yet is summed again on every read.
    ''' Buffered bytes count as transferred.
    ''' </summary>
    Public ReadOnly Property BytesTransferred() As Long
        Get
            'Check if the value has already been calculated
            If mBytesTransferred = 0 Then
                mBytesTransferred = 0
                'If segments have been set, calculate the derived value
                If mSegments IsNot Nothing Then
                    'Calcualte the bytes tranferred
                    For Each segment As ITransferSegment In mSegments
                        mBytesTransferred += segment.BytesTransferred + segment.BytesBuffered
                    Next
                End If
            End If
            'Return the bytes transferred
            Return mBytesTransferred
        End Get
    End Property

    ''' <summary>
    ''' Outside Transferring this returns the slot count rather than live segments, so
    ''' UpdateSegments sees a balance and does nothing.
    ''' </summary>
    Public ReadOnly Property ActiveSegments() As Integer
        Get

            Dim result As Integer = 0
            If Status = FileStatus.Transferring Then
                For Each segment As ITransferSegment In mSegments
                    If segment.Active Then result += 1
                Next
                Return result
            Else
                Return SegmentCount
            End If

        End Get
    End Property

    Public ReadOnly Property Transferring() As Boolean
        Get
            'Check if one segment is active
            For Each segment As ITransferSegment In mSegments
                If segment.Active Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True only when no segment is active and the sorted segments cover 0 to FileLength without a
    ''' gap. Example: for 1,000 bytes, 0..599 and 600..999 pass, while 0..599 followed by a segment
    ''' at 700 fails.
    ''' </summary>
    Public ReadOnly Property SegmentsComplete() As Boolean
        Get

            ' An empty list is never complete, even for a zero-length file.
            If mSegments.Count = 0 Then Return False

            If BytesTransferred < FileLength Then Return False

            'Get the current segments in the queue
            If mSegments.Count > 1 Then mSegments.Sort(New TransferSegmentOffsetComparer)

            Dim maxTransferOffset As Long = 0
            Dim maxTransferLength As Long = 0
            Dim isStartSegment As Boolean = True

            For Each segment As ITransferSegment In mSegments
                'Check that all segments are complete and that the
                'cumulative length of the completed transferred segments
                'equals total file length
                If segment.Active Then
                    'Segments are stll active, therefore the file transfer is nto complete
                    Return False
                ElseIf isStartSegment And segment.Offset > 0 Then
                    'The first segment must have an offset value of zero
                    Return False
                ElseIf maxTransferOffset + maxTransferLength < segment.Offset Then
                    'The current max transfer extent is less than the start of the next segment
                    Return False
                ElseIf maxTransferOffset + maxTransferLength < segment.Offset + segment.BytesTransferred Then
                    maxTransferOffset = segment.Offset
                    maxTransferLength = segment.BytesTransferred
                End If

                isStartSegment = False

            Next

            If maxTransferOffset + maxTransferLength < FileLength Then Return False
            Return True


        End Get
    End Property

    Public ReadOnly Property Status() As FileStatus
        Get
            Return mStatus
        End Get
    End Property

    ''' <summary>
    ''' True for any finished state, successful or not; StopTransfer and KillTransfer return early
    ''' on it.
    ''' </summary>
    Public ReadOnly Property Complete() As Boolean
        Get
            If Status <> FileStatus.Complete AndAlso
                Status <> FileStatus.Killed AndAlso
                Status <> FileStatus.Failed Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property FileIndex() As Long
        Get
            Return mFileIndex
        End Get
    End Property

    ''' <summary>
    ''' Reads from the manager, which is Nothing after deserialization until reassigned.
    ''' </summary>
    Public ReadOnly Property Throttle() As Double
        Get
            Return mTransferManager.Throttle
        End Get
    End Property

    Public Overridable ReadOnly Property Message() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property CanResume() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Killed, Failed, Complete and Transferring all return False here.
    ''' </summary>
    Public Overridable ReadOnly Property CanStart() As Boolean
        Get
            'Returns true if the file transfer can be started or resumed
            Return (Status = FileStatus.Connecting Or Status = FileStatus.Stopped Or Status = FileStatus.Queued)
        End Get
    End Property

#End Region

End Class
