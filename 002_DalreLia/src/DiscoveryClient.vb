Option Explicit On

Imports System
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

''' <summary>
''' Broadcasts discovery probes from every IPv4 address of each running network interface, and
''' raises DiscoveryReceived for each parsed reply from another machine. The event is raised from
''' the receive callback, so handlers run on a thread-pool thread.
''' </summary>
Public Class DiscoveryClient
  Implements IDisposable

#Region " Static Variables "

  '' Constants
  Private Const MAGIC_NUMBER As UInt32 = &H8450C258UI
  Private Const MAX_PACKET_SIZE As Int32 = 1024
  Private Const REQUEST_UDP_PORT As Int32 = 6789   ' UDP port number for search request
  Private Const RESPONSE_UDP_PORT As Int32 = 6789   ' UDP port number Client will listen to incoming response

  '' Globals
  Private Shared ms_eEncoding As New UTF8Encoding(False)

#End Region

#Region " Member Variables "

  '' Events
  Public Event DiscoveryReceived(ByVal sender As Object, ByVal e As DiscoveryReceivedEventArgs)

  '' Objects
  Private m_dicClients As New Dictionary(Of IPAddress, UdpClient)()

  '' Variables
  Private m_blnActive As Boolean = True
  Private m_blnDisposed As Boolean

#End Region

#Region " Event Arg Classes "

  Public Class DiscoveryReceivedEventArgs
    Inherits EventArgs

#Region " Member Variables "

    Private _DiscoveryResponse As DiscoveryResponse
    Private _Source As IPEndPoint

#End Region

#Region " Constructors "

    Public Sub New(ByVal drResponse As DiscoveryResponse, ByVal iepSource As IPEndPoint)
      '' Set the object values
      _DiscoveryResponse = drResponse
      _Source = iepSource
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property DiscoveryResponse() As DiscoveryResponse
      Get
        Return _DiscoveryResponse
      End Get
    End Property

    Public ReadOnly Property Source() As IPEndPoint
      Get
        Return _Source
      End Get
    End Property

#End Region

  End Class

#End Region

#Region " Exposed Methods "

  ''' <summary>
  ''' Throws ObjectDisposedException once Dispose has run. The request carries this machine's name
  ''' and the application version.
  ''' </summary>
  Public Sub SendDiscoveryProbe()
    '' Check if the discovery request can be sent
    If m_blnDisposed Or Not m_blnActive Then Throw New ObjectDisposedException("Cannot send device discovery probe after discovery client has been disposed")

    '' Compose the packet
    Dim drPacket As New DiscoveryRequest(REQUEST_UDP_PORT, My.Computer.Name, My.Application.Info.Version)

    '' Encode the packet
    Dim abytPacket() As Byte = drPacket.Compile()

    '' Broadcast the packet
    BroadcastUdpPacket(abytPacket, REQUEST_UDP_PORT)
  End Sub

#End Region

#Region " Internal Methods "

  ''' <summary>
  ''' One UdpClient per local IPv4 address is created on first use and kept for later probes.
  ''' IPAddress compares by value, so an address seen again on the next probe finds its cached
  ''' client.
  ''' </summary>
  Private Sub BroadcastUdpPacket(ByVal abytPacket() As Byte, ByVal intPort As Int32)
    '' Go through each network interface
    For Each nicNIC As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
      '' Make sure the NIC is up
      If nicNIC.OperationalStatus <> OperationalStatus.Up Then Continue For

      '' Get the IP address info
      Dim picPIC As UnicastIPAddressInformationCollection = nicNIC.GetIPProperties().UnicastAddresses

      '' Make sure there are IP addresses
      If picPIC.Count <= 0 Then Continue For

      '' Get the broadcast address-mask pairs
      For Each piaPIA As UnicastIPAddressInformation In picPIC
        '' Only use InterNetwork IPs
        If piaPIA.Address.AddressFamily <> AddressFamily.InterNetwork Then Continue For

        ' A failure on one address, such as a bind conflict, is ignored so the remaining addresses
        ' still get the probe. A client whose bind failed is closed and never cached, so that
        ' address is tried again on the next probe.
        Try
          '' Check if an existing client exists (for reuse)
          Dim ucClient As UdpClient
          If m_dicClients.ContainsKey(piaPIA.Address) Then
            ucClient = m_dicClients(piaPIA.Address)
          Else
            '' Create the client
            ucClient = New UdpClient
            ucClient.EnableBroadcast = True
            ' ReuseAddress lets the bind succeed even when another socket already holds this port
            ' on the address.
            ucClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            ucClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)

            '' Bind the client to the server port; a client that can't bind is closed
            Try
              ucClient.Client.Bind(New IPEndPoint(piaPIA.Address, intPort))
            Catch
              ucClient.Close()
              Throw
            End Try

            '' Add it to the cache
            m_dicClients.Add(piaPIA.Address, ucClient)

            '' Start reading
            ucClient.BeginReceive(AddressOf UdpReceived, ucClient)
          End If

          '' Send the packet to the broadcast address
          ucClient.Send(abytPacket, abytPacket.Length, New IPEndPoint(IPAddress.Broadcast, intPort))
        Catch
        End Try
      Next
    Next
  End Sub

  ''' <summary>
  ''' Receive callback for every cached client. Probes go to the same port the clients listen on, so
  ''' each client also hears this machine's own broadcasts. The address check drops those.
  ''' </summary>
  Private Sub UdpReceived(ByVal ar As IAsyncResult)
    '' Parse AsyncState for the corresponding UDP client
    Dim ucReceiver As UdpClient = CType(ar.AsyncState, UdpClient)
    Dim abytBuffer() As Byte
    Dim iepSender As IPEndPoint = Nothing

    '' Check for a valid client
    If ucReceiver IsNot Nothing AndAlso m_blnActive Then
      ' Unparseable packets and exceptions, including from EndReceive, are ignored. The Finally
      ' starts the next receive, so one bad packet does not stop listening. Once m_blnActive is
      ' False this whole block is skipped and no further receive is started.
      Try
        '' Get the message and store the sender's IPAddress and Port
        abytBuffer = ucReceiver.EndReceive(ar, iepSender)

        '' Check if the packet was sent by this machine
        If IsIPAddressMine(iepSender.Address) Then Exit Try

        '' Parse the data
        Dim drResponse As DiscoveryResponse = DiscoveryResponse.Parse(abytBuffer)

        '' Check if the response is valid
        If drResponse Is Nothing Then Exit Try

        '' Fire the event
        RaiseEvent DiscoveryReceived(Me, New DiscoveryReceivedEventArgs(drResponse, iepSender))
      Catch ex As Exception
      Finally
        Try
          '' Make sure the client keeps receiving further data
          If ucReceiver IsNot Nothing Then ucReceiver.BeginReceive(AddressOf UdpReceived, ucReceiver)
        Catch ex As Exception
        End Try
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Returns True if the address equals any IPv4 address on this machine. Every interface is
  ''' checked, whatever its status.
  ''' </summary>
  Private Function IsIPAddressMine(ByVal iaAddress As IPAddress) As Boolean
    Dim abyAddress() As Byte = iaAddress.GetAddressBytes()

    '' Go through each network interface
    For Each nicNIC As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
      '' Get the IP address info
      Dim picPIC As UnicastIPAddressInformationCollection = nicNIC.GetIPProperties().UnicastAddresses

      '' Make sure there are IP addresses
      If picPIC.Count <= 0 Then Continue For

      '' Check each IP address info
      For Each piaPIA As UnicastIPAddressInformation In picPIC
        '' Only use InterNetwork IPs
        If piaPIA.Address.AddressFamily <> AddressFamily.InterNetwork Then Continue For

        '' Compare the IP addresses
        Dim abyPIA() As Byte = piaPIA.Address.GetAddressBytes()
        ' An IPv6 sender never matches, because only 4-byte IPv4 addresses are compared.
        If abyAddress.Length <> abyPIA.Length Then Continue For
        Dim blnSame As Boolean = True
        For intIndex As Int32 = 0 To abyAddress.Length - 1
          If abyAddress(intIndex) <> abyPIA(intIndex) Then
            blnSame = False
            Exit For
          End If
        Next

        '' Check if this IP address is the same as this machine's
        If blnSame Then Return True
      Next
    Next

    Return False
  End Function

#End Region

#Region " IDisposable Methods "

  ''' <summary>
  ''' Clearing m_blnActive first stops later receive callbacks from starting another receive.
  ''' m_blnDisposed is set even when disposing is False.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    '' Check for multiple calls
    If Not m_blnDisposed Then
      '' Check for managed resources
      If disposing Then
        '' Stop listening
        m_blnActive = False

        '' Close all UDP clients
        If m_dicClients IsNot Nothing Then
          For Each cpPair As KeyValuePair(Of IPAddress, UdpClient) In m_dicClients
            cpPair.Value.Dispose()
          Next
          m_dicClients = Nothing
        End If
      End If

      '' Clean up unmanaged resources
      '' No unmanaged resources
    End If
    m_blnDisposed = True
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    '' Pass the object to the helper function
    Dispose(True)
  End Sub

#End Region

End Class
