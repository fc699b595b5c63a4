' Detects whether another process already owns a named system-wide event and, if not, listens on
' it. The first instance creates the auto-reset event and starts a background thread that waits on
' it. A later instance finds the event already present (Exists is True) and can call
' SignalOtherApp to wake the first. Each wake raises Signaled on the dispatcher captured at
' construction. Dispose stops the listener thread and waits for it to finish before releasing the
' handles.
Imports System.Threading

<Security.SecurityCritical()> _
Public Class AppCommunication : Implements IDisposable
    Public Event Signaled(sender As Object, e As EventArgs)

    Private Const WAIT_HANDLE_NAME As String = "Global\ValtatiaProductManagerWaitHandle"
    ''' <summary>
    ''' Captured when the object is built, so Signaled runs on the constructing thread's dispatcher.
    ''' </summary>
    Private m_dDispatcher As Windows.Threading.Dispatcher = Windows.Threading.Dispatcher.CurrentDispatcher
    Private m_ewhsSecurity As System.Security.AccessControl.EventWaitHandleSecurity
    Private m_ewhEvent As EventWaitHandle
    Private m_mreExitThread As ManualResetEvent
    Private m_mreThreadExited As ManualResetEvent
    Private m_tThread As Thread
    Private m_blnExists As Boolean

    Private m_blnDisposed As Boolean

    Public ReadOnly Property Exists() As Boolean
        Get
            Return m_blnExists
        End Get
    End Property

    Public Sub New()
        m_ewhsSecurity = New System.Security.AccessControl.EventWaitHandleSecurity
        Try
            m_ewhsSecurity.AddAccessRule(New System.Security.AccessControl.EventWaitHandleAccessRule(System.Environment.UserDomainName & "\" & System.Environment.UserName, System.Security.AccessControl.EventWaitHandleRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
        Catch ex As System.Security.Principal.IdentityNotMappedException
            ' Mono can't map the account name; the handle keeps its default access.
        End Try

        Dim blnCreated As Boolean
        ' blnCreated comes back False when another process already holds an event of this name.
        m_ewhEvent = New EventWaitHandle(False, EventResetMode.AutoReset, WAIT_HANDLE_NAME, blnCreated, m_ewhsSecurity)

        m_blnExists = Not blnCreated

        ' Only the creating instance listens; a later instance gets no thread and only signals.
        If blnCreated Then
            m_mreExitThread = New ManualResetEvent(False)
            m_mreThreadExited = New ManualResetEvent(False)
            m_tThread = New Thread(AddressOf WaitThread)
            m_tThread.IsBackground = True
            m_tThread.Name = "IPC Wait Thread"
            m_tThread.Start()
        End If
    End Sub

    Public Sub SignalOtherApp()
        m_ewhEvent.Set()
    End Sub

    Private Sub WaitThread()
        Try
            While True
                Try

                    ' The exit event is at index 0; WaitAny reports the lowest signaled index, so
                    ' exit wins when both are set.
                    Dim intIndex As Integer = WaitHandle.WaitAny(New WaitHandle() {m_mreExitThread, m_ewhEvent})

                    If intIndex = 0 Then
                        Exit While
                    ElseIf intIndex = 1 Then
                        OnSignaled()
                    End If

                Catch
                End Try
            End While
        Catch

        End Try

        ' Releases Dispose, which blocks on this event before disposing the wait handles.
        m_mreThreadExited.Set()
    End Sub

    Private Sub OnSignaled()
        ' Invoke blocks the wait thread until handlers return; a signal arriving meanwhile stays
        ' set on the auto-reset event and is handled on the next loop.
        m_dDispatcher.Invoke(Sub()
                                 Try
                                     RaiseEvent Signaled(Me, EventArgs.Empty)
                                 Catch
                                 End Try
                             End Sub)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                ' Non-null only in the listening instance.
                If m_mreExitThread IsNot Nothing Then
                    m_mreExitThread.Set()
                    m_mreThreadExited.WaitOne()
                    m_mreExitThread.Dispose()
                    m_mreExitThread = Nothing
                    m_mreThreadExited.Dispose()
                    m_mreThreadExited = Nothing
                End If

                If m_ewhEvent IsNot Nothing Then
                    m_ewhEvent.Dispose()
                    m_ewhEvent = Nothing
                End If

            End If
        End If
        m_blnDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
End Class
