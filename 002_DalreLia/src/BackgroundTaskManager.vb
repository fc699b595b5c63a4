''' <summary>
''' Runs queued actions one at a time, in the order they were added, on a single background thread,
''' and sends each task's completion or error handler back to the dispatcher of the thread that
''' built the manager. A task's completion or error handler runs before the next task starts,
''' because the worker waits for the handler to finish on that dispatcher. It also holds the status,
''' progress and data-available state that the UI reads, and raises change events for it. After the
''' worker empties the queue it clears the status. Dispose stops the worker and keeps pumping
''' messages until the thread has exited.
''' </summary>
Public Class BackgroundTaskManager
	Implements IDisposable

	' Because our UI is largely defined in terms of its relationship with loaded data, we need to track whether we have
	' data loaded or not. We can't just test the collection for zero elements as some reconciliation reports can have
	' zero elements as a successful report.
	Public Event DataAvailableChanged As DataAvailableChangedEventHandler
	''' <summary>
	''' Raised by every SetStatus overload and by ClearStatus, and ClearStatus also runs on the
	''' worker thread after each batch, so handlers can be called from either thread.
	''' </summary>
	Public Event StatusChanged As StatusChangedEventHandler

	''' <summary>
	''' Captured in the constructor, so the manager must be created on the UI thread for completion
	''' and error handlers to run there.
	''' </summary>
	Private m_dDispatcher As Windows.Threading.Dispatcher

	''' <summary>
	''' Every access locks the queue object itself, because EnqueueTask and the worker both touch
	''' it.
	''' </summary>
	Private m_qTaskQueue As New Generic.Queue(Of WorkTask)
	''' <summary>
	''' One Set can stand for several enqueued tasks, because an auto-reset event does not count
	''' signals. No task is lost, because the worker empties the whole queue on each wake-up.
	''' </summary>
	Private m_areTaskAdded As New Threading.AutoResetEvent(False)
	''' <summary>
	''' Manual reset, so once Dispose sets it, it stays signalled for every later wait.
	''' </summary>
	Private m_mreExitRequested As New Threading.ManualResetEvent(False)
	''' <summary>
	''' Set only by the worker as its last step. Dispose waits on it before it releases the wait
	''' handles.
	''' </summary>
	Private m_mreThreadExited As New Threading.ManualResetEvent(False)
	Private m_tWorkThread As Threading.Thread

	Private m_blnDataAvailable As Boolean
	Private m_blnDoingWork As Boolean
	Private m_strStatus As String
	''' <summary>
	''' -1 in both progress fields means no progress value is known.
	''' </summary>
	Private m_intProgressStep As Integer
	Private m_intProgressMax As Integer

	Private m_blnDisposed As Boolean

	Public ReadOnly Property DataAvailable As Boolean
		Get
			Return m_blnDataAvailable
		End Get
	End Property

	Public ReadOnly Property DoingWork As Boolean
		Get
			Return m_blnDoingWork
		End Get
	End Property

	Public ReadOnly Property Status As String
		Get
			Return m_strStatus
		End Get
	End Property

	Public ReadOnly Property ProgressStep As Integer
		Get
			Return m_intProgressStep
		End Get
	End Property

	Public ReadOnly Property ProgressMax As Integer
		Get
			Return m_intProgressMax
		End Get
	End Property

	Public Sub New()
		' CurrentDispatcher creates a dispatcher for the calling thread if it has none, so
		' building the manager on a worker thread would quietly capture that thread instead.
		m_dDispatcher = Windows.Threading.Dispatcher.CurrentDispatcher

		m_tWorkThread = New Threading.Thread(AddressOf WorkThreadProc)
		' A background thread does not keep the process alive if Dispose is never called.
		m_tWorkThread.IsBackground = True
		m_tWorkThread.Name = "Background data thread"
		m_tWorkThread.Start()
	End Sub

	' Keeps popping work tasks off the queue and executing them, until we can't find anything else to do
	Private Sub WorkThreadProc()
		' The outer Try swallows anything the wait or the batch throws, so the worker keeps
		' serving later tasks.
		While True
			Try
				' Wait for a task to be added to the queue
				Dim intEvent As Integer = Threading.WaitHandle.WaitAny(New Threading.WaitHandle() {m_mreExitRequested, m_areTaskAdded})
				' WaitAny returns the lowest signalled index, so an exit request wins over pending
				' tasks, and any tasks still queued are never run.
				If intEvent = 0 Then
					' Exit requested
					Exit While
				ElseIf intEvent = 1
					' Task added...
					While True
						Dim wt As WorkTask
						' The lock covers only the dequeue, so a long-running action does not
						' block callers of EnqueueTask.
						SyncLock m_qTaskQueue
							' Anything left of the queue?
							If m_qTaskQueue.Count = 0 Then
								' Nope
								Exit While
							End If
							' Yep, dequeue the item
							wt = m_qTaskQueue.Dequeue()
						End SyncLock
						' Process the work item
						Try
							' Only exceptions from the action reach OnError, because
							' InvokeOnComplete swallows its own. A task without OnError loses its
							' exception, and the loop moves on.
							wt.Action.Invoke()
							' Call completion handler, if any
							If wt.OnComplete IsNot Nothing Then
								InvokeOnComplete(wt.OnComplete)
							End If
						Catch ex As Exception
							If wt.OnError IsNot Nothing Then
								InvokeOnError(wt.OnError, ex)
							End If
						End Try
					End While

					' Ensure status gets cleared
					ClearStatus()
				End If
			Catch ex As Exception
			End Try
		End While

		m_mreThreadExited.Set()
	End Sub

	Public Sub EnqueueTask(aAction As Action)
		SyncLock m_qTaskQueue
			m_qTaskQueue.Enqueue(New WorkTask(aAction))
			' Signalling inside the lock means the worker cannot see the signal before the task is
			' in the queue.
			m_areTaskAdded.Set()
		End SyncLock
	End Sub

	Public Sub EnqueueTask(aAction As Action, aOnComplete As Action)
		SyncLock m_qTaskQueue
			m_qTaskQueue.Enqueue(New WorkTask(aAction, aOnComplete))
			m_areTaskAdded.Set()
		End SyncLock
	End Sub

	Public Sub EnqueueTask(aAction As Action, aOnComplete As Action, aOnError As Action(Of Exception))
		SyncLock m_qTaskQueue
			m_qTaskQueue.Enqueue(New WorkTask(aAction, aOnComplete, aOnError))
			m_areTaskAdded.Set()
		End SyncLock
	End Sub

	''' <summary>
	''' Raises the event even when the value has not changed.
	''' </summary>
	Public Sub SetDataAvailable(blnDataAvailable As Boolean)
		m_blnDataAvailable = blnDataAvailable
		OnDataAvailableChanged(New DataAvailableChangedEventArgs(blnDataAvailable))
	End Sub

	''' <summary>
	''' A new message resets progress to -1. The progress-only overload keeps the last message and
	''' changes only the numbers.
	''' </summary>
	Public Sub SetStatus(strStatus As String)
		m_blnDoingWork = True
		m_strStatus = strStatus
		m_intProgressStep = -1
		m_intProgressMax = -1
		OnStatusChanged(New StatusChangedEventArgs(m_blnDoingWork, m_strStatus, m_intProgressStep, m_intProgressMax))
	End Sub

	Public Sub SetStatus(intProgressStep As Integer, intProgressMax As Integer)
		m_blnDoingWork = True
		m_intProgressStep = intProgressStep
		m_intProgressMax = intProgressMax
		OnStatusChanged(New StatusChangedEventArgs(m_blnDoingWork, m_strStatus, m_intProgressStep, m_intProgressMax))
	End Sub

	Public Sub SetStatus(strStatus As String, intProgressStep As Integer, intProgressMax As Integer)
		m_blnDoingWork = True
		m_strStatus = strStatus
		m_intProgressStep = intProgressStep
		m_intProgressMax = intProgressMax
		OnStatusChanged(New StatusChangedEventArgs(m_blnDoingWork, m_strStatus, m_intProgressStep, m_intProgressMax))
	End Sub

	Public Sub ClearStatus()
		m_blnDoingWork = False
		m_strStatus = String.Empty
		m_intProgressStep = -1
		m_intProgressMax = -1
		OnStatusChanged(New StatusChangedEventArgs(m_blnDoingWork, m_strStatus, m_intProgressStep, m_intProgressMax))
	End Sub

	Private Delegate Sub InvokeOnCompleteDelegate(aAction As Action)

	' Helper function to push call the completion event handler on the UI thread
	Private Sub InvokeOnComplete(aAction As Action)
		Try
			' Dispatcher.Invoke is synchronous, so the worker blocks until the UI thread runs the
			' handler. If that thread is not pumping messages, the worker stalls.
			m_dDispatcher.Invoke(aAction)
		Catch ex As Exception
		End Try
	End Sub

	Private Delegate Sub InvokeOnErrorDelegate(aAction As Action(Of Exception), ex As Exception)

	' Helper function to push call the error event handler on the UI thread
	Private Sub InvokeOnError(aAction As Action(Of Exception), ex As Exception)
		Try
			m_dDispatcher.Invoke(aAction, ex)
		Catch ex2 As Exception
		End Try
	End Sub

	Private Sub OnDataAvailableChanged(e As DataAvailableChangedEventArgs)
		Dim dEventHandler As ComponentModel.ISynchronizeInvoke

		' The delegate is copied first, so a handler removed during the loop cannot change the
		' list being walked.
		Dim evtPrivate As DataAvailableChangedEventHandler = DataAvailableChangedEvent
		If (evtPrivate Is Nothing) Then Return
		For Each dDelegate As [Delegate] In evtPrivate.GetInvocationList
			dEventHandler = TryCast(dDelegate.Target, ComponentModel.ISynchronizeInvoke)

			Try
				' Handlers whose target is an ISynchronizeInvoke that needs marshalling are queued
				' with BeginInvoke, and the raiser does not wait for them. All other handlers run
				' right away on the raising thread. Each handler's exceptions are swallowed
				' separately, so one failure does not stop the rest.
				If (dEventHandler IsNot Nothing) AndAlso dEventHandler.InvokeRequired Then
					dEventHandler.BeginInvoke(dDelegate, New Object() {Me, e})
				Else
					dDelegate.DynamicInvoke(New Object() {Me, e})
				End If
			Catch ex As Exception
			End Try
		Next
	End Sub

	Private Sub OnStatusChanged(e As StatusChangedEventArgs)
		Dim dEventHandler As ComponentModel.ISynchronizeInvoke

		' Uses the same marshalling and per-handler exception rules as OnDataAvailableChanged.
		Dim evtPrivate As StatusChangedEventHandler = StatusChangedEvent
		If (evtPrivate Is Nothing) Then Return
		For Each dDelegate As [Delegate] In evtPrivate.GetInvocationList
			dEventHandler = TryCast(dDelegate.Target, ComponentModel.ISynchronizeInvoke)

			Try
				If (dEventHandler IsNot Nothing) AndAlso dEventHandler.InvokeRequired Then
					dEventHandler.BeginInvoke(dDelegate, New Object() {Me, e})
				Else
					dDelegate.DynamicInvoke(New Object() {Me, e})
				End If
			Catch ex As Exception
			End Try
		Next
	End Sub

	Protected Overridable Sub Dispose(disposing As Boolean)
		If m_blnDisposed = False Then
			If disposing Then
				' The worker checks the exit request only between batches, so a task that is
				' already running, and the rest of its batch, finish first.
				m_mreExitRequested.Set()
				' The worker may be waiting for this thread to run a completion or error handler, so
				' messages are pumped while it finishes.
				Do Until m_mreThreadExited.WaitOne(50)
					Windows.Forms.Application.DoEvents()
				Loop

				' The handles are released only after the worker has signalled its exit, so the
				' worker never waits on a disposed handle.
				m_areTaskAdded.Dispose()
				m_mreExitRequested.Dispose()
				m_mreThreadExited.Dispose()
			End If
		End If
		' Set even when disposing is False, so any later call does nothing.
		m_blnDisposed = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
	End Sub

	''' <summary>
	''' An immutable bundle of the action and its optional handlers. Nothing marks the unused
	''' handlers, which are simply Nothing.
	''' </summary>
	Private Class WorkTask
		Private _Action As Action
		Private _OnComplete As Action
		Private _OnError As Action(Of Exception)

		Public ReadOnly Property Action As Action
			Get
				Return _Action
			End Get
		End Property

		Public ReadOnly Property OnComplete As Action
			Get
				Return _OnComplete
			End Get
		End Property

		Public ReadOnly Property OnError As Action(Of Exception)
			Get
				Return _OnError
			End Get
		End Property

		Public Sub New(aAction As Action)
			_Action = aAction
			_OnComplete = Nothing
			_OnError = Nothing
		End Sub

		Public Sub New(aAction As Action, aOnComplete As Action)
			_Action = aAction
			_OnComplete = aOnComplete
			_OnError = Nothing
		End Sub

		Public Sub New(aAction As Action, aOnComplete As Action, aOnError As Action(Of Exception))
			_Action = aAction
			_OnComplete = aOnComplete
			_OnError = aOnError
		End Sub

	End Class

	''' <summary>
	''' Carries the new flag value. It is raised on every SetDataAvailable call, not only when the
	''' value changes.
	''' </summary>
	Public Class DataAvailableChangedEventArgs
		Inherits EventArgs

		Private _DataAvailable As Boolean

		Public ReadOnly Property DataAvailable As Boolean
			Get
				Return _DataAvailable
			End Get
		End Property

		Public Sub New(blnDataAvailable As Boolean)
			_DataAvailable = blnDataAvailable
		End Sub

	End Class

	Public Delegate Sub DataAvailableChangedEventHandler(sender As Object, e As BackgroundTaskManager.DataAvailableChangedEventArgs)

	''' <summary>
	''' A snapshot of all four status fields taken when the event is raised, so handlers see
	''' consistent values even if the manager's fields change afterwards.
	''' </summary>
	Public Class StatusChangedEventArgs
		Inherits EventArgs

		Private _DoingWork As Boolean
		Private _Status As String
		Private _ProgressStep As Integer
		Private _ProgressMax As Integer

		Public ReadOnly Property DoingWork As Boolean
			Get
				Return _DoingWork
			End Get
		End Property

		Public ReadOnly Property Status As String
			Get
				Return _Status
			End Get
		End Property

		Public ReadOnly Property ProgressStep As Integer
			Get
				Return _ProgressStep
			End Get
		End Property

		Public ReadOnly Property ProgressMax As Integer
			Get
				Return _ProgressMax
			End Get
		End Property

		Public Sub New(blnDoingWork As Boolean, strStatus As String, intProgressStep As Integer, intProgressMax As Integer)
			_DoingWork = blnDoingWork
			_Status = strStatus
			_ProgressStep = intProgressStep
			_ProgressMax = intProgressMax
		End Sub

	End Class

	Public Delegate Sub StatusChangedEventHandler(sender As Object, e As BackgroundTaskManager.StatusChangedEventArgs)
End Class
