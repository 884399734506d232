''' <summary>
''' Abstract base for a persistent transfer queue. mFiles holds every transfer. mActiveFiles and
''' mPendingFiles hold the same objects, so a file in either queue must also be in mFiles.
''' Subclasses such as UploadManager change which "go to" items the context menu offers.
''' </summary>
<Serializable()> _
Public MustInherit Class TransferManager
	#Region "Class Variables"
	' File control variables
	Protected mSegmentCount As Integer ' The number of segments that the manager allows to be used.
	Protected mFileSegmentCount As Integer ' The number of segments which each file will be allocated
	Protected mFiles As ArrayList = New ArrayList ' The files we want to transfer.
	Protected mTransferLimit As Long ' Transfer limit.
	Protected mThrottle As Double ' The throttling factor.

	' Current variables (maintained between session but not serialized)
	<NonSerialized()> Protected mActiveFiles As ArrayList ' THe files which are currently being actively transfered, list of the same data file objects as mFiles.
	''' <summary>
	''' NonSerialized fields come back as Nothing or zero when the manager itself is deserialized,
	''' because BinaryFormatter runs no constructor or field initialiser. GridRows recreates its
	''' table lazily for that reason.
	''' </summary>
	<NonSerialized()> Protected mPendingFiles As ArrayList ' The files which are queued to begin transfering as and when an active file completes.
	<NonSerialized()> Protected mFilesMutex As System.Threading.Mutex = New System.Threading.Mutex ' A mutex used to prevent concurrent access to the files arraylist.
	<NonSerialized()> Protected mSaveFilesMutex As System.Threading.Mutex = New System.Threading.Mutex ' A mutex used to prevent two concurrent sessions saving at once.
	<NonSerialized()> Protected mSaveFails As Integer ' The number of times we've tried and failed to save this specific session.
	<NonSerialized()> Protected mPreviousBytesTransferred As Long ' Used to store the number of bytes transfered durring the last interval.
	<NonSerialized()> Protected mPreviousUpdateTime As Long ' Used to record the last time we called update.
	<NonSerialized()> Protected mTransferRate As Long ' Rate transferred during previous update cycle.
	<NonSerialized()> Protected mSmoothTransferRate As Long ' Transfer rate reported to the user.
	<NonSerialized()> Protected mTransferRateHistory As ArrayList ' The transfer rate over the past few cycles.
	<NonSerialized()> Protected mUpdatesSinceSave As Long ' The numbers of update calls since we last saved the files.
	<NonSerialized()> Protected mUpdatesSinceThrottle As Long ' The number of update calls since we last calculated throttling
	<NonSerialized()> Protected mDataFile As String = Nothing ' Filename assigned to the file where this manager's state is stored.

	' Grid control which is displaying the files info.
	<NonSerialized()> Protected mGridControl As TransferList
	<NonSerialized()> Protected mGridRows As Hashtable = New Hashtable ' So we can know which files each row represents
	#End Region

	#Region "Constructor"
	''' <summary>
	''' Initialises the manager with empty queues.
	''' </summary>
	Public Sub New()
		' 1 is the base throttle, also used when nothing is transferring.
		mThrottle = 1
		mSaveFails = 0
		mUpdatesSinceSave = 0
		mUpdatesSinceThrottle = 0
		mTransferRateHistory = New ArrayList
		mActiveFiles = New ArrayList
		mPendingFiles = New ArrayList
	End Sub
	#End Region

	#Region "Public Methods"
	''' <summary>
	''' Re-starts all file transfers.
	''' </summary>
	Public Sub StartTransfers()
		Dim lngFile As Integer

		' Start all files
		For lngFile = 0 To mFiles.Count - 1
			' Each file has its own Try, so one failing file does not stop the rest.
			Try
				Dim theFile As TransferFile = mFiles.Item(lngFile)
				If (theFile Is Nothing) Then Continue For
				theFile.StartTransfer()
			Catch
				' Do nothing
			End Try
		Next lngFile
	End Sub

	''' <summary>
	''' Stops all file transfers.
	''' </summary>
	Public Sub StopTransfers()
		Dim lngFile As Integer

		' Stop all files
		For lngFile = 0 To mFiles.Count - 1
			Try
				Dim theFile As TransferFile = mFiles.Item(lngFile)
				If (theFile Is Nothing) Then Continue For
				theFile.StopTransfer()
			Catch
				' Do nothing
			End Try
		Next lngFile
	End Sub

	''' <summary>
	''' Kills all file transfers.
	''' </summary>
	Public Sub KillTransfers()
		Dim lngFile As Integer, objFile As Object

		' Kill all files
		For lngFile = 0 To mFiles.Count - 1
			Try
				objFile = mFiles.Item(lngFile)
				If (Not objFile Is Nothing) Then
					CType(mFiles.Item(lngFile), TransferFile).KillTransfer()
				End If
			Catch
				' Do nothing
			End Try
		Next lngFile
	End Sub

	''' <summary>
	''' Adds a file to the session.
	''' </summary>
	Public Sub AddFile(ByVal file As TransferFile)
		' This requires GridControl to be set first. If it is not, the exception comes before the
		' file reaches any list.
		AddGridRow(file)
		mFiles.Add(file)
		mPendingFiles.Add(file)
		' Segments are assigned only when Update moves the file from pending to active.
		file.SegmentCount = 0
	End Sub

	''' <summary>
	''' Removes a file from the session.
	''' </summary>
	Public Sub RemoveFile(ByVal file As TransferFile)
		' A kill or clean-up that fails does not keep the file in the lists.
		Try
			' Complete files are removed without being killed or cleaned up.
			If Not file.Complete Then
				Try
					file.KillTransfer()
					file.Cleanup()
				Catch ex As Exception
				End Try
			End If
			mFiles.Remove(file)
			GridRows.Remove(file.Control)
			RemoveFileFromActiveQueue(file)
			RemoveFileFromPendingQueue(file)
			mGridControl.Items.Remove(file.Control)
		Catch ex As Exception
			' Do nothing
		End Try
	End Sub

	''' <summary>
	''' Updates all the files, starting new files as and when needed.
	''' </summary>
	Public Sub Update()
		Dim lngFile As Integer
		Dim lngBytesTransferred As Long = 0
		Dim lngAvailableSegments As Integer
		Dim objFile As TransferFile
		Dim lngTransferred As Long
		Dim intNewSegCount As Integer

		' Start any files which can be started.
		lngAvailableSegments = AvailableSegments

		' Update existing files.
		For lngFile = 0 To mActiveFiles.Count - 1
			Try
				' The loop bound is fixed at entry, but RemoveFileFromActiveQueue can shrink the
				' list during the loop.
				If mActiveFiles.Count <= lngFile OrElse mActiveFiles.Item(lngFile) Is Nothing Then Continue For
				objFile = mActiveFiles.Item(lngFile)

				' Calculate bytes transfered.
				If objFile.Complete Then
					RemoveFileFromActiveQueue(objFile)
				Else
					lngBytesTransferred += objFile.BytesTransferred
					If objFile.Status <> TransferFile.FileStatus.Stopped Then
						' Check this file is still only using the correct number of segments
						If objFile.CanIncreaseSegmentCount Then
							If objFile.SegmentCount < FileSegmentCount Then
								If lngAvailableSegments > 0 Then
									' Example: per-file limit 4, file using 1, pool 2. The file
									' grows to 3 and the pool drops to 0.
									intNewSegCount = Math.Min(lngAvailableSegments, FileSegmentCount - objFile.SegmentCount)
									objFile.SegmentCount += intNewSegCount
									lngAvailableSegments -= intNewSegCount
								End If
							ElseIf objFile.SegmentCount > FileSegmentCount Then
								' This shrinks files after the per-file limit has been lowered.
								objFile.SegmentCount = FileSegmentCount
							End If
						End If
					End If
				End If

				' Update the file.
				objFile.Update()
			Catch
				' Do nothing
			End Try
		Next lngFile

		' The sum covers only files still active, so a file leaving the queue can make this delta
		' negative. The speed step below discards negative speeds.
		lngTransferred = lngBytesTransferred - mPreviousBytesTransferred
		mPreviousBytesTransferred = lngBytesTransferred

		' Start new transfers if needed and able.
		If mPendingFiles.Count > 0 AndAlso lngAvailableSegments > 0 Then
			' Make sure that the extra files are in the correct order.
			If mFilesMutex.WaitOne(100, False) Then
				' The wait times out after 100 ms. If the mutex is not acquired, files start in
				' their existing order.
				Try
					If mPendingFiles.Count > 1 Then
						mPendingFiles.Sort(New TransferFilePriorityComparer())
					End If
				Catch
					' Do nothing
				End Try

				' Release the mutex.
				mFilesMutex.ReleaseMutex()
			End If

			' Start new transfers
			For lngFile = 0 To mPendingFiles.Count - 1
				Try
					objFile = mPendingFiles.Item(lngFile)
					If Not objFile Is Nothing Then
						If objFile.Status = TransferFile.FileStatus.Queued Then
							AddFileToActiveQueue(objFile)
							RemoveFileFromPendingQueue(objFile)
							objFile.SegmentCount = Math.Min(lngAvailableSegments, FileSegmentCount)
							objFile.Update()
							' At most one pending file is started per Update.
							Exit For
						Else
							' Pending files no longer Queued are dropped. The index steps back so
							' the file shifted into this slot is still visited.
							mPendingFiles.Remove(objFile)
							lngFile -= 1
						End If
					End If
				Catch
					' Do nothing
				End Try
			Next lngFile
		End If

		' Work out speed of transfer.
		If mPreviousUpdateTime > 0 Then
			' Environment.TickCount is an Int32 that wraps negative. A wrapped or negative reading
			' gives a duration outside the accepted range, so that interval is skipped.
			Dim lngDuration As Long = Environment.TickCount - mPreviousUpdateTime
			If lngDuration < 60000 And lngDuration > 50 Then
				' Bytes times 1000 over milliseconds gives bytes per second. Example: 250,000
				' bytes in 500 ms is 500,000 bytes/s. Intervals of 50 ms or less, or 60 s or more,
				' leave the previous rate in place.
				Dim lngSegSpeed As Long = (lngTransferred * 1000) / lngDuration
				If lngSegSpeed >= 0 Then
					mTransferRate = lngSegSpeed
					mSmoothTransferRate = mTransferRate
				End If
			End If
		End If
		mPreviousUpdateTime = Environment.TickCount

		' Increment throttling counter.
		mUpdatesSinceThrottle += 1

		' Re-work out throttling
		If mUpdatesSinceThrottle > 0 Then
			mUpdatesSinceThrottle = 0

			' Work out if we have an active limit.
			Try
				' A negative limit means unlimited.
				If TransferLimit < 0 Then
					' We are unthrottled, set throttle as low as possible to ensure no throttling happens
					mThrottle = 0
				ElseIf ActiveSegments = 0 Then
					' We aren't transfering anything, set the base throttle value
					mThrottle = 1
				Else
					' Throttle is set, we need to do more calculations
					Dim lngTestRate As Long, dblMultiple As Double
					' The rate is projected from the gap between the current and smoothed rates,
					' but is never taken below the current rate.
					lngTestRate = (mTransferRate * 2) - mSmoothTransferRate
					If lngTestRate < mTransferRate Then lngTestRate = mTransferRate
					' The throttle is an inverse factor: a higher value means slower transfers.
					' Example: limit 100,000 and rate 200,000 give 0.5, so the throttle doubles. A
					' zero rate with a positive limit divides to infinity, which the clamp below
					' turns into 2.
					dblMultiple = TransferLimit / lngTestRate	' The size multiple of the change we need to make to the throttle

					' A dead band of ±5% stops the throttle oscillating around the limit.
					If dblMultiple < 1.05 And dblMultiple > 0.95 Then
						' Don't adjust the throttle at all, it's good enough
						dblMultiple = 1
					ElseIf dblMultiple < 0.5 Then
						' Don't drop the throttle by more than half
						dblMultiple = 0.5
					ElseIf dblMultiple > 2 Then
						' Don't increase the throttle by more than twice
						dblMultiple = 2
					End If

					mThrottle /= dblMultiple

					' The throttle is always kept within 0.01 to 100 after an adjustment.
					If mThrottle > 100 Then
						mThrottle = 100
					End If

					If mThrottle < 0.01 Then
						mThrottle = 0.01
					End If
				End If
			Catch ex As Exception

			End Try

		End If
		mUpdatesSinceSave += 1

		' Only save every 50 update calls to cut down on hard drive access
		If mUpdatesSinceSave > 50 Then
			SaveFiles(False)	' Don't fuss if this save fails
		End If
	End Sub

	''' <summary>
	''' Loads the list of file transfers from disk.
	''' </summary>
	Public Sub LoadFiles()
		Dim objFiles As ArrayList
		Dim intFile As Integer, objFile As TransferFile, lngTotal As Long

		Try
			' Clear the queues
			mActiveFiles = New ArrayList
			mPendingFiles = New ArrayList

			Dim objDeserialise As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
			Dim objStream As New System.IO.FileStream(Main.GetApplicationDataPath(mDataFile), IO.FileMode.Open)

			' Try and get the file transfer information
			Try
				objFiles = objDeserialise.Deserialize(objStream)
			Finally
				objStream.Close()
			End Try

			' Save the info in the files list.
			' Set the mutex to try and stop other sessions updating during the restart process.
			Try
				' The mutex makes the list swap atomic relative to queue changes on other threads.
				mFilesMutex.WaitOne()
				mFiles = objFiles
			Finally
				mFilesMutex.ReleaseMutex()
			End Try

			' Initialise certain variables of each file.
			lngTotal = 0
			For intFile = 0 To objFiles.Count - 1
				objFile = objFiles.Item(intFile)
				' Each loaded file is pointed back at this manager.
				objFile.TransferManager = Me
				objFile.Loaded()

				' If the file was previously transfering, re-start the transfer
				If objFile.Status = TransferFile.FileStatus.Transferring Then
					AddFileToActiveQueue(objFile)
				ElseIf Not objFile.Complete Then
					AddFileToPendingQueue(objFile)
				End If
			Next intFile
		Catch
			' Thats alright, there's nothing there
			objFiles = New ArrayList
		End Try
	End Sub

	''' <summary>
	''' Saves the list of file transfers to disk.
	''' </summary>
	Public Sub SaveFiles(Optional ByVal required As Boolean = True)
		Dim objSerialise As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
		Dim objStream As System.IO.FileStream
		Dim strFile As String = Main.GetApplicationDataPath(mDataFile)
		objStream = Nothing
		objSerialise = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

		Try
			' Lock the save file to prevent corruption from several sessions trying to save at the same time
			mSaveFilesMutex.WaitOne()
			mUpdatesSinceSave = 0

			' Try and save the file transfer information
			objStream = New System.IO.FileStream(strFile, System.IO.FileMode.OpenOrCreate)
			objSerialise.Serialize(objStream, Files)
			objStream.Close()
			mSaveFails = 0
		Catch ex As Exception
			' The counter is checked before it is incremented. Optional saves therefore fail
			' silently six times in a row and alert from the seventh. Any success resets the
			' count.
			If mSaveFails > 5 OrElse required Then
				' Only alert the user if there is a problem with saving the file 5 times or more, or the save is required
				Dialog.ThreadError(String.Format(My.Resources.TransferManagerFileError, strFile, ex.Message), ex, True)
			End If
			mSaveFails += 1
		Finally
			If objStream IsNot Nothing Then objStream.Close()
			' Release the mutex on the save file.
			mSaveFilesMutex.ReleaseMutex()
		End Try
	End Sub
	#End Region

	#Region "Properties"
	''' <summary>
	''' Sets and gets the grid which belongs to this Manager.
	''' </summary>
	Public Property GridControl() As TransferList
		Get
			Return mGridControl
		End Get
		Set(ByVal Value As TransferList)
			mGridControl = Value
			' Setting the grid rebuilds every row. Assigning Nothing throws here.
			mGridControl.SuspendLayout()

			' Clear the existing grid rows.
			mGridControl.Items.Clear()
			GridRows.Clear()

			' Create a new grid rows for each file.
			For Each gfFile As TransferFile In Files
				AddGridRow(gfFile)
			Next gfFile
			mGridControl.ResumeLayout()
		End Set
	End Property

	''' <summary>
	''' Refreshes everything in the grid.
	''' </summary>
	Public Sub DrawGrid()
		Dim lngFile As Integer

		GridControl.SuspendLayout()

		' Re-draw all files
		For lngFile = 0 To mFiles.Count - 1
			Try
				Dim theFile As TransferFile = mFiles.Item(lngFile)
				If theFile Is Nothing Then Continue For
				theFile.DrawGrid()
			Catch
				' Do nothing
			End Try
		Next lngFile
		GridControl.ResumeLayout()
	End Sub

	''' <summary>
	''' Returns the context menu which should be displayed for the selected items in the grid.
	''' </summary>
	Public Function GetGridContext() As ContextMenu
		Dim gfFile As TransferFile, blnContext As Boolean
		Dim blnCancelable As Boolean = False, blnRemoveComplete As Boolean = False, blnGotoable As Boolean = False
		Dim blnPrioritisable As Boolean = False, blnGotoFolderable As Boolean = False, blnErrorable As Boolean = False
		' blnRemoveAll is never cleared, so the remove-all item always appears.
		Dim blnRemoveFailed As Boolean = False, blnRemoveAll As Boolean = True, blnStartable As Boolean = False
		Dim blnStartFailed As Boolean = False
		Dim intPriority As Integer = 0
		Dim aryFiles As ArrayList

		' Look at the selected files to work out what menu to display
		aryFiles = SelectedFiles
		For Each gfFile In aryFiles
			intPriority = gfFile.Priority

			' Check what status the file is in
			Select Case gfFile.Status
				Case TransferFile.FileStatus.Complete
					' Goto and remove options apply
					blnGotoable = True
					blnGotoFolderable = True
					blnRemoveComplete = True
				Case TransferFile.FileStatus.Queued, TransferFile.FileStatus.Transferring, TransferFile.FileStatus.Connecting
					' Pause, cancel and priority options apply
					If gfFile.CanResume Then blnCancelable = True
					blnPrioritisable = True
					blnStartable = True
				Case TransferFile.FileStatus.Failed
					' Retry, remove and error options
					blnRemoveComplete = True
					blnRemoveFailed = True
					blnErrorable = True
				Case TransferFile.FileStatus.Killed
					' Remove option
					blnRemoveComplete = True
				Case TransferFile.FileStatus.Stopped
					' Start, cancel and priority options
					If gfFile.CanResume Then blnStartFailed = True
					blnPrioritisable = True
					blnStartable = True
			End Select
		Next gfFile

		Dim mnuContext As New ContextMenu
		blnContext = False

		' Add the start option
		If blnRemoveFailed Then mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextRetry, AddressOf GridContextStartClick))
		If blnStartFailed Then mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextStart, AddressOf GridContextStartClick))
		If blnCancelable Then mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextPause, AddressOf GridContextPauseClick))
		' The Cancel item appears for queued, transferring, connecting and stopped files, and it
		' kills them.
		If blnStartable Then mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextCancel, AddressOf GridContextCancelClick))
		blnContext = (blnRemoveFailed Or blnStartFailed) Or (blnCancelable Or blnStartable)

		' Priority options.
		If blnPrioritisable Then
			' Add context options for setting the priority of transfers.
			Dim mnuPriorityHigh As MenuItem = New MenuItem(String.Format(My.Resources.TransferContextPriority, My.Resources.TransferPriority3), AddressOf GridContextPriorityHigh)
			Dim mnuPriorityMedium As MenuItem = New MenuItem(String.Format(My.Resources.TransferContextPriority, My.Resources.TransferPriority2), AddressOf GridContextPriorityMedium)
			Dim mnuPriorityLow As MenuItem = New MenuItem(String.Format(My.Resources.TransferContextPriority, My.Resources.TransferPriority1), AddressOf GridContextPriorityLow)

			' intPriority holds the last file's priority, so a check mark is only meaningful for a
			' single selection.
			If aryFiles.Count = 1 Then
				' If just one file is selected, the current priority option should be selected.
				Select Case intPriority
					Case 1
						mnuPriorityLow.Checked = True
					Case 2
						mnuPriorityMedium.Checked = True
					Case 3
						mnuPriorityHigh.Checked = True
				End Select
			End If

			If blnContext Then mnuContext.MenuItems.Add("-")

			mnuContext.MenuItems.Add(mnuPriorityHigh)
			mnuContext.MenuItems.Add(mnuPriorityMedium)
			mnuContext.MenuItems.Add(mnuPriorityLow)
			blnContext = True
		End If

		If blnContext Then mnuContext.MenuItems.Add("-")

		' Add the select all option
		mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextSelectAll, AddressOf GridContextSelectAllClick, Shortcut.CtrlA))

		' Add the details option
		mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextShowLog, AddressOf GridContextDetailsClick))
		blnContext = True	' Set it so we always get the separator appearing.

		' Add the remove options
		If blnRemoveAll Or blnRemoveComplete Then
			mnuContext.MenuItems.Add("-")
			If blnRemoveAll Then
				mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextRemoveAll, AddressOf GridContextRemoveAllClick, Shortcut.Del))
			End If

			If blnRemoveComplete Then
				' Only if there are failed or complete files
				mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextRemoveComplete, AddressOf GridContextRemoveCompleteClick))
			End If
			blnContext = True
		End If

		' Context options when only one transfer is selected
		If aryFiles.Count = 1 Then
			' Error and go-to items need exactly one selected file.
			If blnContext And (blnGotoable Or blnGotoFolderable Or blnErrorable) Then mnuContext.MenuItems.Add("-")
			If blnErrorable Then mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextError, AddressOf GridContextErrorClick))
			If blnGotoable Then
				' For uploads the first item opens the URL and the folder item uses GoToFile.
				If TypeOf Me Is UploadManager Then
					mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextUploadURLGoto, AddressOf GridContextGotoURLClick))
				Else
					mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextDownloadGoto, AddressOf GridContextGotoClick))
				End If
			End If
			If blnGotoFolderable Then
				If TypeOf Me Is UploadManager Then
					mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextUploadGoto, AddressOf GridContextGotoClick))
				Else
					mnuContext.MenuItems.Add(New MenuItem(My.Resources.TransferContextDownloadFolderGoto, AddressOf GridContextGotoFolderClick))
				End If
			End If
		End If

		Return mnuContext
	End Function

	Public Sub GridContextStartClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Start transfers
		For Each objFile In colFiles
			objFile.StartTransfer()
		Next
	End Sub

	Public Sub GridContextPauseClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Stop transfers
		For Each objFile In colFiles
			If objFile.CanResume Then
				objFile.StopTransfer()
			End If
		Next
	End Sub

	Public Sub GridContextCancelClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Cancel transfers
		For Each objFile In colFiles
			objFile.KillTransfer()
		Next
	End Sub

	Public Overridable Sub GridContextDetailsClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile, strText As String
		strText = Nothing

		' Show details
		For Each objFile In colFiles
			strText &= objFile.Name & ControlChars.CrLf & ControlChars.CrLf
		Next

		Main.ShowLog(strText, My.Forms.MainForm)
	End Sub

	Public Sub GridContextRemoveCompleteClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		GridControl.SuspendLayout()

		' Remove file
		For Each objFile In colFiles
			If objFile.Complete Then
				RemoveFile(objFile)
			End If
		Next

		GridControl.ResumeLayout()
		GridControl.ResizeItems()
		DrawGrid()
	End Sub

	Public Sub GridContextRemoveAllClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		GridControl.SuspendLayout()

		' Remove file
		For Each objFile In colFiles
			RemoveFile(objFile)
		Next

		GridControl.ResumeLayout()
		GridControl.ResizeItems()
		DrawGrid()
	End Sub

	Public Sub GridContextSelectAllClick(ByVal sender As Object, ByVal e As EventArgs)
		GridControl.SelectedItems = GridControl.Items
		DrawGrid()
	End Sub

	Public Sub GridContextGotoClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Go to each file
		For Each objFile In colFiles
			objFile.GoToFile()
		Next
	End Sub

	Public Sub GridContextGotoURLClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Go to the URL of each uploaded file
		For Each objFile In colFiles
			If TypeOf objFile Is UploadFile Then
				CType(objFile, UploadFile).GoToURL()
			End If
		Next
	End Sub

	Public Sub GridContextErrorClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile
		Dim strError As String, strServer As String

		' Show file errors
		For Each objFile In colFiles
			If Not objFile.Exception Is Nothing Then
				strError = Nothing
				strServer = Nothing

				If TypeOf objFile.Exception Is TransferFileException Then
					strError = CType(objFile.Exception, TransferFileException).FriendlyErrorDescription
				End If
				' An empty friendly description falls back to the exception message.
				If strError Is Nothing OrElse strError = "" Then
					strError = objFile.Exception.Message
				End If

				If TypeOf objFile Is UploadFile Then
					strServer = CType(objFile, UploadFile).ServerAddress
				ElseIf TypeOf objFile Is DownloadFile Then
					strServer = CType(objFile, DownloadFile).SourceURI.Host
				End If

				' Display the error
				Dialog.ShowError(String.Format(My.Resources.TransferFileErrorMessageBox, objFile.Name, strServer, strError), CustomDialog.CustomDialogStyle.OK, Nothing, Nothing)
			End If
		Next
	End Sub

	Public Sub GridContextGotoFolderClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Move to the file location in windows
		For Each objFile In colFiles
			If TypeOf objFile Is DownloadFile Then
				CType(objFile, DownloadFile).GoToFolder()
			End If
		Next
	End Sub

	Public Sub GridContextDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Perform context double click options
		For Each objFile In colFiles
			' The handlers called here read SelectedFiles themselves and act on every selected
			' file, so the first file's kind chooses the one handler that runs.
			If objFile.Status = TransferFile.FileStatus.Failed Then
				' Failed to transfer, show the error
				GridContextErrorClick(sender, e)
			ElseIf TypeOf objFile Is DownloadFile Then
				' Downloaded to a file, file context click
				GridContextGotoClick(sender, e)
			Else
				' Uploaded to a server, view in browser
				GridContextGotoURLClick(sender, e)
			End If
			Exit For
		Next
	End Sub

	Public Sub GridContextPriorityHigh(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Set the priority of all of the files
		For Each objFile In colFiles
			objFile.Priority = 3
		Next
	End Sub

	Public Sub GridContextPriorityMedium(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Set the priority of all of the files
		For Each objFile In colFiles
			objFile.Priority = 2
		Next
	End Sub

	Protected Sub GridContextPriorityLow(ByVal sender As Object, ByVal e As EventArgs)
		Dim colFiles As ArrayList = SelectedFiles
		Dim objFile As TransferFile

		' Set the priority of all of the files
		For Each objFile In colFiles
			objFile.Priority = 1
		Next
	End Sub

	''' <summary>
	''' Adds a grid row for a specified file.
	''' </summary>
	Public Overloads Sub AddGridRow(ByRef file As TransferFile)
		Dim item As New TransferListItem
		file.Control = item
		mGridControl.Items.Add(item)
		' Rows are keyed by list item. GetGridRow and SelectedFiles depend on this mapping.
		GridRows.Add(item, file)	' Add data to the item
	End Sub
	#End Region

	#Region "Protected Methods"
	Protected Function GetGridRow(ByVal row As TransferListItem) As TransferFile
		Return mGridRows.Item(row)
	End Function
	#End Region

	#Region "State Management"
	''' <summary>
	''' Adds the file transfer to the active queue so that it can be updated
	''' </summary>
	Public Sub AddFileToActiveQueue(ByVal file As TransferFile)
		' Moving a file into one queue removes it from the other. Files not in mFiles are ignored.
		If mFiles.Contains(file) AndAlso Not mActiveFiles.Contains(file) Then
			Try
				RemoveFileFromPendingQueue(file)
				mFilesMutex.WaitOne()
				mActiveFiles.Add(file)
				' Without this, the file's bytes from earlier sessions would count as transferred
				' in the next interval. Example: a file resuming with 5,000,000 bytes done would
				' report all 5,000,000 in one tick.
				mPreviousBytesTransferred += file.BytesTransferred	' Only count the bytes transfered from now on, or the last update will start at massive speed
			Finally
				mFilesMutex.ReleaseMutex()
			End Try
		End If
	End Sub

	''' <summary>
	''' Adds the file transfer to the pending queue so that it can be started later.
	''' </summary>
	Public Sub AddFileToPendingQueue(ByVal file As TransferFile)
		If mFiles.Contains(file) AndAlso Not mPendingFiles.Contains(file) Then
			Try
				RemoveFileFromActiveQueue(file)
				mFilesMutex.WaitOne()
				mPendingFiles.Add(file)
			Finally
				mFilesMutex.ReleaseMutex()
			End Try
		End If
	End Sub

	''' <summary>
	''' Removes the file from the active queue.
	''' </summary>
	Public Sub RemoveFileFromActiveQueue(ByVal file As TransferFile)
		If mActiveFiles.Contains(file) Then
			Try
				mFilesMutex.WaitOne()
				mActiveFiles.Remove(file)
			Finally
				mFilesMutex.ReleaseMutex()
			End Try
		End If
	End Sub

	''' <summary>
	''' Removes the file from the pending queue.
	''' </summary>
	Public Sub RemoveFileFromPendingQueue(ByVal file As TransferFile)
		If mPendingFiles.Contains(file) Then
			Try
				mFilesMutex.WaitOne()
				mPendingFiles.Remove(file)
			Finally
				mFilesMutex.ReleaseMutex()
			End Try
		End If
	End Sub
	#End Region

	#Region "Synchronisation Properties"
	''' <summary>
	''' The number of segments currently being used
	''' </summary>
	Public ReadOnly Property ActiveSegments() As Integer
		Get
			Dim intTotal As Integer = 0
			Dim objFile As TransferFile
			Dim lngFile As Integer

			For lngFile = 0 To mActiveFiles.Count - 1
				Try
					objFile = mActiveFiles.Item(lngFile)
					If objFile Is Nothing Then Continue For
					intTotal += objFile.ActiveSegments
				Catch ex As Exception

				End Try
			Next lngFile

			Return intTotal
		End Get
	End Property

	''' <summary>
	''' The number of segments currently assigned to transfers
	''' </summary>
	Public ReadOnly Property AssignedSegments() As Integer
		Get
			Dim intTotal As Integer = 0
			Dim objFile As TransferFile
			Dim lngFile As Integer

			For lngFile = 0 To mActiveFiles.Count - 1
				Try
					objFile = mActiveFiles.Item(lngFile)
					If objFile Is Nothing Then Continue For
					intTotal += objFile.SegmentCount
					' A synchronising file counts as one extra assigned segment.
					If objFile.Syncronising Then intTotal += 1
				Catch ex As Exception

				End Try
			Next lngFile

			Return intTotal
		End Get
	End Property

	''' <summary>
	''' The number of segments currently being used to synchronise records
	''' </summary>
	Public ReadOnly Property ActiveSyncronisations() As Integer
		Get
			Dim intTotal As Integer = 0
			Dim objFile As TransferFile
			Dim lngFile As Integer

			For lngFile = 0 To mActiveFiles.Count - 1
				Try
					objFile = mActiveFiles.Item(lngFile)
					If objFile Is Nothing Then Continue For
					If objFile.Syncronising Then
						intTotal += 1
					End If
				Catch ex As Exception

				End Try
			Next lngFile

			Return intTotal
		End Get
	End Property

	''' <summary>
	''' The number of segments remaining currently being used
	''' </summary>
	Public ReadOnly Property AvailableSegments() As Integer
		Get
			Dim intTotal As Integer
			' Availability uses segments in use, not those assigned. It is clamped at zero when
			' more are in use than allowed, for example after the limit is lowered.
			intTotal = SegmentCount - ActiveSegments
			If intTotal < 0 Then intTotal = 0
			Return intTotal
		End Get
	End Property

	''' <summary>
	''' The speed of transfer currently achieved.
	''' </summary>
	Public ReadOnly Property TransferRate() As Long
		Get
			Return mSmoothTransferRate
		End Get
	End Property

	''' <summary>
	''' The amount which the transfer speed is being throttled.
	''' </summary>
	Public ReadOnly Property Throttle() As Double
		Get
			Return mThrottle
		End Get
	End Property

	''' <summary>
	''' Gets and sets the number of segments which are allowed to be used.
	''' </summary>
	Public Property SegmentCount() As Integer
		Get
			Return mSegmentCount
		End Get
		Set(ByVal Value As Integer)
			' Only values from 1 to 999 are accepted; anything else throws.
			If Value < 1000 And Value > 0 Then
				mSegmentCount = Value
			Else
				Throw New Exception("Invalid segment count specified")
			End If
		End Set
	End Property

	''' <summary>
	''' Gets and sets the number of segments which each file may use.
	''' </summary>
	Public Property FileSegmentCount() As Integer
		Get
			Return mFileSegmentCount
		End Get
		Set(ByVal Value As Integer)
			If Value < 1000 And Value > 0 Then
				mFileSegmentCount = Value
			Else
				Throw New Exception("Invalid segment count specified")
			End If
		End Set
	End Property
	#End Region

	#Region "Other Properties"
	Public Property GridRows() As Hashtable
		Get
			If mGridRows Is Nothing Then mGridRows = New Hashtable
			Return mGridRows
		End Get
		Set(ByVal Value As Hashtable)
			mGridRows = Value
		End Set
	End Property

	''' <summary>
	''' Gets and sets the transfer limit.
	''' </summary>
	Public Property TransferLimit() As Long
		Get
			Return mTransferLimit
		End Get
		Set(ByVal Value As Long)
			mTransferLimit = Value
		End Set
	End Property
	#End Region

	#Region "Readonly properties"
	''' <summary>
	''' Gets the selected files.
	''' </summary>
	Public ReadOnly Property SelectedFiles() As ArrayList
		Get
			Dim traSelected As TransferListItemCollection = GridControl.SelectedItems
			Dim aryReturn As New ArrayList
			Dim tfTransfer As TransferFile

			' Convert structure into an arraylist
			For Each itmTransfers As TransferListItem In traSelected
				tfTransfer = GetGridRow(itmTransfers)
				' Items with no mapped file are left out of the selection.
				If tfTransfer Is Nothing Then
					' Do nothing
				Else
					aryReturn.Add(tfTransfer)
				End If
			Next

			Return aryReturn
		End Get
	End Property

	''' <summary>
	''' Gets all the transfers which are being managed.
	''' </summary>
	Public ReadOnly Property Files() As ArrayList
		Get
			Return mFiles
		End Get
	End Property

	#End Region
End Class
