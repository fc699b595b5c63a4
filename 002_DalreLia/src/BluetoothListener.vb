' Wraps a Bluetooth service listener so that callers receive each incoming connection as an event.
' The constructor checks once whether a default radio exists and is powered on. StartListening
' then opens a listener for the service GUID and hands the accept work to a background thread.
' StopListening and Dispose tear the listener down. Each accepted client is wrapped with its
' stream, passed to the ConnectionReceived handlers, and closed afterwards.
Imports InTheHand.Net.Bluetooth
Imports InTheHand.Net.Sockets

Public Class BluetoothListener
    Implements IDisposable

    Public Class ConnectionReceivedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Client() As BluetoothClient
        Public ReadOnly Property Stream() As System.Net.Sockets.NetworkStream

        Public Sub New(bcClient As BluetoothClient)
            _Client = bcClient
            ' The stream is fetched when the args are built, before any handler runs.
            _Stream = bcClient.GetStream()
        End Sub
    End Class

    Public Delegate Sub ConnectionReceivedEventHandler(ByVal sender As Object, ByVal e As ConnectionReceivedEventArgs)

    Public Event ConnectionReceived As ConnectionReceivedEventHandler

    Private m_gServiceIdentifier As Guid
    ''' <summary>
    ''' Set only in the constructor. It stays False when there is no default radio, when the radio
    ''' is powered off, or when the check throws, and in those cases StartListening does nothing.
    ''' </summary>
    Private m_blnBluetoothOkay As Boolean
    Private m_tListenThread As System.Threading.Thread
    Private m_blListener As InTheHand.Net.Sockets.BluetoothListener
    Private m_blnDisposed As Boolean

    Public Sub New(gServiceIdentifier As Guid)
        m_gServiceIdentifier = gServiceIdentifier

        Try
            If InTheHand.Net.Bluetooth.BluetoothRadio.Default Is Nothing Then
                ' OS doesn't support Bluetooth.
            Else
                If InTheHand.Net.Bluetooth.BluetoothRadio.Default.Mode = RadioMode.PowerOff Then
                    ' Radio is switched off.
                Else
                    m_blnBluetoothOkay = True
                End If
            End If
        Catch
        End Try
    End Sub

    Public Sub StartListening()
        ' Stopping first means a second call replaces the previous listener instead of leaving two
        ' open on the same service.
        StopListening()

        If m_blnBluetoothOkay Then
            ' Create Listener.
            m_blListener = New InTheHand.Net.Sockets.BluetoothListener(m_gServiceIdentifier)

            ' Start Listening.
            m_blListener.Start()

            ' Accept connections in a separate thread.
            m_tListenThread = New System.Threading.Thread(AddressOf ListenThreadProc)
            m_tListenThread.Start()
        End If
    End Sub

    Public Sub StopListening()
        If m_blListener IsNot Nothing Then
            m_blListener.Stop()
            m_blListener.Dispose()
            m_blListener = Nothing
        End If
    End Sub

    Private Sub ListenThreadProc()
        Try
            Do
                ' Blocks until a device connects; an exception here is caught by the outer Catch,
                ' which ends the loop and the thread.
                Dim bDevice As BluetoothClient = m_blListener.AcceptBluetoothClient

                ' Raise Event.
                Try
                    ' Handlers run on the listener thread, not the UI thread, and their exceptions
                    ' are swallowed so the loop keeps accepting. The handlers are done with the
                    ' client when they return, so it is closed then.
                    RaiseEvent ConnectionReceived(Me, New ConnectionReceivedEventArgs(bDevice))
                Catch
                Finally
                    bDevice.Close()
                End Try
            Loop
        Catch
        End Try
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls harmless, and the listener is stopped only on the
        ' path where disposing is True.
        If Not Me.m_blnDisposed Then
            If disposing Then
                StopListening()
            End If

            m_blnDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
