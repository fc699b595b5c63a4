Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Net
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Keeps the device list: configured devices from the database plus every device that answered a
''' probe. Events are raised outside the list lock. Events from discovery replies arrive on the
''' client's receive thread, while timer-driven events arrive on the UI thread.
''' </summary>
Public Class DiscoveryManager
  Implements IDisposable

#Region " Static Variables "

  '' Settings
  Private Const DISCOVERY_INTERVAL As Int32 = 5000
  ''' <summary>
  ''' Ticks come every 5000 ms. A device whose last reply was at 0 s is first found lost on the tick
  ''' between 15 s and 20 s, which is about three missed probes.
  ''' </summary>
  Private Const DEVICE_LOST_TIMEOUT As Int32 = 15000

#End Region

#Region " Member Variables "

  '' Events
  Public Event DeviceDiscovered(ByVal sender As Object, ByVal e As DeviceDiscoveredEventArgs)
  Public Event DeviceChanged(ByVal sender As Object, ByVal e As DeviceChangedEventArgs)
  Public Event DeviceLost(ByVal sender As Object, ByVal e As DeviceLostEventArgs)

  '' Lists
  Private m_lstDevices As New List(Of Device)()

  '' Objects
  Private WithEvents m_dcClient As DiscoveryClient
  Private WithEvents m_tTimer As System.Windows.Forms.Timer

  '' Variables
  Private m_blnDisposed As Boolean

#End Region

#Region " Event Arg Classes "

  Public Class DeviceDiscoveredEventArgs
    Inherits EventArgs

#Region " Member Variables "

    Private _Device As Device

#End Region

#Region " Constructors "

    Public Sub New(ByVal dDevice As Device)
      '' Set the object values
      _Device = dDevice
    End Sub


#End Region

#Region " Properties "

    Public ReadOnly Property Device() As Device
      Get
        Return _Device
      End Get
    End Property

#End Region

  End Class

  Public Class DeviceChangedEventArgs
    Inherits EventArgs

#Region " Member Variables "

    Private _Device As Device

#End Region

#Region " Constructors "

    Public Sub New(ByVal dDevice As Device)
      '' Set the object values
      _Device = dDevice
    End Sub


#End Region

#Region " Properties "

    Public ReadOnly Property Device() As Device
      Get
        Return _Device
      End Get
    End Property

#End Region

  End Class

  Public Class DeviceLostEventArgs
    Inherits EventArgs

#Region " Member Variables "

    Private _Device As Device

#End Region

#Region " Constructors "

    Public Sub New(ByVal dDevice As Device)
      '' Set the object values
      _Device = dDevice
    End Sub


#End Region

#Region " Properties "

    Public ReadOnly Property Device() As Device
      Get
        Return _Device
      End Get
    End Property

#End Region

  End Class

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Known devices are loaded before the client exists, so the first replies update them instead of
  ''' adding duplicates. The Windows Forms timer only ticks while a message loop runs on this
  ''' thread.
  ''' </summary>
  Public Sub New()
    '' Preload the list of known devices
    PreloadDevices()

    '' Create the discovery client
    m_dcClient = New DiscoveryClient()

    '' Send the discovery probe for any other device
    m_dcClient.SendDiscoveryProbe()

    '' Create the cleanup timer
    m_tTimer = New System.Windows.Forms.Timer()
    m_tTimer.Interval = DISCOVERY_INTERVAL
    m_tTimer.Enabled = True
  End Sub

#End Region

#Region " Exposed Methods "

  ''' <summary>
  ''' Returns a snapshot array of the list. The Device objects are shared, so their fields keep
  ''' changing after return.
  ''' </summary>
  Public Function GetCurrentDeviceList() As Device()
    Dim adDevices() As Device
    SyncLock m_lstDevices
      adDevices = m_lstDevices.ToArray()
    End SyncLock
    Return adDevices
  End Function

  ''' <summary>
  ''' Stores the device in the database, reusing the last entry with the same DeviceID or adding a
  ''' new one. The device is marked present and configured, and DeviceChanged is raised, only when
  ''' this exact instance is in the list; an equal copy does not match. The save runs on the calling
  ''' thread after the event.
  ''' </summary>
  Public Sub ConfigureDevice(ByVal dDevice As Device)
    Dim blnDeviceListed As Boolean

    Dim dbdDevice As DalreLia.Database.Device = Nothing

    '' Search for a device object
    For Each dbdTestDevice As DalreLia.Database.Device In Database.Database.Devices
      If dbdTestDevice.DeviceID = dDevice.DeviceID Then dbdDevice = dbdTestDevice
    Next

    If dbdDevice Is Nothing Then
      '' Create a new entry in the database
      dbdDevice = New DalreLia.Database.Device()
      Database.Database.Devices.Add(dbdDevice)
    End If

    dbdDevice.DeviceID = dDevice.DeviceID
    dbdDevice.DeviceType = dDevice.DeviceType
    dbdDevice.DeviceName = dDevice.MachineName
    dbdDevice.SyncHost = dDevice.SyncEndpoint.Address
    dbdDevice.SyncPort = dDevice.SyncEndpoint.Port

    '' Check if the device is in our list
    SyncLock m_lstDevices
      For Each dCheckDevice As Device In m_lstDevices
        If dCheckDevice Is dDevice Then
          blnDeviceListed = True
          Exit For
        End If
      Next
    End SyncLock

    '' Mark a listed device as configured and fire a device changed event
    If blnDeviceListed Then
      dDevice.Present = True
      dDevice.Configured = True

      RaiseEvent DeviceChanged(Me, New DeviceChangedEventArgs(dDevice))
    End If

    '' Save the database
    Using cnDatabase As New SqlConnection(modMain.Settings.ConnectionString)
      cnDatabase.Open()
      Database.Database.Save(cnDatabase)
      cnDatabase.Close()
    End Using
  End Sub

  ''' <summary>
  ''' Removes every database entry with this ID and saves, then clears Configured on matching listed
  ''' devices. Present devices get DeviceChanged. Absent ones get DeviceLost but stay listed until
  ''' RemoveLostDevices drops them as unconfigured, once their age reaches the timeout.
  ''' </summary>
  Public Sub UnconfigureDevice(ByVal gDeviceID As Guid)
    '' Unconfigure a device entry
    Dim lstConfigDevices As New List(Of Device)()
    Dim lstDbdDevice As New List(Of Database.Device)()

    '' Search for devices with the same device ID
    For Each dbdDevice As Database.Device In Database.Database.Devices
      If dbdDevice.DeviceID = gDeviceID Then lstDbdDevice.Add(dbdDevice)
    Next

    '' Remove the devices from the database
    For Each dbdDevice As Database.Device In lstDbdDevice
      Database.Database.Devices.Remove(dbdDevice)
    Next

    '' Save the database
    Using cnDatabase As New SqlConnection(modMain.Settings.ConnectionString)
      cnDatabase.Open()
      Database.Database.Save(cnDatabase)
      cnDatabase.Close()
    End Using

    '' Mark the devices in the list as unconfigured
    SyncLock m_lstDevices
      For Each dDevice As Device In m_lstDevices
        If dDevice.DeviceID = gDeviceID Then lstConfigDevices.Add(dDevice)
      Next
      For Each dDevice As Device In lstConfigDevices
        dDevice.Configured = False
      Next
    End SyncLock

    '' Broadcast device changed events for each found device
    For Each dDevice As Device In lstConfigDevices
      If dDevice.Present Then
        RaiseEvent DeviceChanged(Me, New DeviceChangedEventArgs(dDevice))
      Else
        RaiseEvent DeviceLost(Me, New DeviceLostEventArgs(dDevice))
      End If
    Next
  End Sub

#End Region

#Region " Timer Methods "

  ''' <summary>
  ''' Lost devices are pruned before each probe. The first probe is sent by the constructor.
  ''' </summary>
  Private Sub m_tTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tTimer.Tick
    '' Cleanup lost devices
    RemoveLostDevices()

    '' Send the discovery probe for any other device
    m_dcClient.SendDiscoveryProbe()
  End Sub

#End Region

#Region " Discovery Client Methods "

  ''' <summary>
  ''' The sync endpoint combines the reply's source address with its advertised SyncPort.
  ''' UpdateRequired is True when the device's product data predates the last stock file import; for
  ''' example, a device stamp one hour older than the import time gives True. Only changes to the
  ''' compared fields raise DeviceChanged. CurrentStocktakeID and LastSeen are updated without an
  ''' event.
  ''' </summary>
  Private Sub m_dcClient_DiscoveryReceived(ByVal sender As Object, ByVal e As DiscoveryClient.DiscoveryReceivedEventArgs) Handles m_dcClient.DiscoveryReceived
    Dim blnNewDevice As Boolean
    Dim blnDeviceChanged As Boolean
    Dim dDevice As Device

    '' Update the list of devices
    SyncLock m_lstDevices
      '' Get the device sync host and port
      Dim iepSyncEndpoint As New IPEndPoint(e.Source.Address, e.DiscoveryResponse.SyncPort)

      '' Get the device entry if it already exists
      dDevice = GetDeviceEntry(e.DiscoveryResponse.DeviceID)

      '' Check the data timestamp
      Dim blnUpdateRequired As Boolean = e.DiscoveryResponse.ProductDataTimestamp < Database.Database.Settings.LastStockFilesImportTimestamp

      If dDevice IsNot Nothing Then
        '' Mark that the device is present
        If Not dDevice.Present Then
          dDevice.Present = True
          blnDeviceChanged = True
        End If

        '' Mark whether the device is available
        If dDevice.Available <> e.DiscoveryResponse.Available Then
          dDevice.Available = e.DiscoveryResponse.Available
          blnDeviceChanged = True
        End If

        '' Mark whether or not the device needs an update
        If dDevice.UpdateRequired <> blnUpdateRequired Then
          dDevice.UpdateRequired = blnUpdateRequired
          blnDeviceChanged = True
        End If

        '' Mark when the device type has been changed
        If dDevice.DeviceType <> e.DiscoveryResponse.DeviceType Then
          dDevice.DeviceType = e.DiscoveryResponse.DeviceType
          blnDeviceChanged = True
        End If

        '' Mark when the end point has been changed
        If Not CompareIPEndPoint(dDevice.SyncEndpoint, iepSyncEndpoint) Then
          dDevice.SyncEndpoint = iepSyncEndpoint
          blnDeviceChanged = True
        End If

        '' Mark when the machine name has been changed
        If (dDevice.MachineName <> e.DiscoveryResponse.MachineName) Then
          dDevice.MachineName = e.DiscoveryResponse.MachineName
          blnDeviceChanged = True
        End If

        '' Mark when the version has been changed
        If dDevice.Version <> e.DiscoveryResponse.Version Then
          dDevice.Version = e.DiscoveryResponse.Version
          blnDeviceChanged = True
        End If

        '' Mark when the product data timestamp has been changed
        If dDevice.ProductDataTimestamp <> e.DiscoveryResponse.ProductDataTimestamp Then
          dDevice.ProductDataTimestamp = e.DiscoveryResponse.ProductDataTimestamp
          blnDeviceChanged = True
        End If

        '' Always take over the current stocktake ID, as the device may have been switched between hosts with and without a stocktake in session
        dDevice.CurrentStocktakeID = e.DiscoveryResponse.CurrentStocktakeID


        '' Update the LastSeen timestamp
        dDevice.LastSeen = DateTime.UtcNow
      Else
        '' New device discovered
        ' Create a new device object
        dDevice = New Device()
        dDevice.DeviceID = e.DiscoveryResponse.DeviceID
        dDevice.Present = True
        dDevice.Available = e.DiscoveryResponse.Available
        dDevice.UpdateRequired = blnUpdateRequired
        dDevice.DeviceType = e.DiscoveryResponse.DeviceType
        dDevice.SyncEndpoint = iepSyncEndpoint
        dDevice.MachineName = e.DiscoveryResponse.MachineName
        dDevice.Version = e.DiscoveryResponse.Version
        dDevice.ProductDataTimestamp = e.DiscoveryResponse.ProductDataTimestamp
        dDevice.CurrentStocktakeID = e.DiscoveryResponse.CurrentStocktakeID
        dDevice.LastSeen = DateTime.UtcNow

        ' Add the entry to the list of known devices
        m_lstDevices.Add(dDevice)

        ' Fire the device discovered event
        blnNewDevice = True
      End If
    End SyncLock

    ' At most one event is raised per reply; a new device raises only DeviceDiscovered.
    If blnNewDevice Then
      RaiseEvent DeviceDiscovered(Me, New DeviceDiscoveredEventArgs(dDevice))
    ElseIf blnDeviceChanged Then
      RaiseEvent DeviceChanged(Me, New DeviceChangedEventArgs(dDevice))
    End If
  End Sub

  ''' <summary>
  ''' Preloaded devices start absent and unavailable. Configured keeps them in the list when
  ''' RemoveLostDevices finds them stale. This runs only from the constructor, before the lock is
  ''' needed.
  ''' </summary>
  Private Sub PreloadDevices()
    For Each dbdDevice As Database.Device In Database.Database.Devices
      Dim dDevice As New Device()

      dDevice.DeviceID = dbdDevice.DeviceID
      dDevice.DeviceType = dbdDevice.DeviceType
      dDevice.MachineName = dbdDevice.DeviceName
      dDevice.SyncEndpoint = New IPEndPoint(dbdDevice.SyncHost, dbdDevice.SyncPort)
      dDevice.Present = False
      dDevice.Available = False
      dDevice.UpdateRequired = False
      dDevice.Configured = True

      m_lstDevices.Add(dDevice)
    Next
  End Sub

  ''' <summary>
  ''' Linear search by DeviceID. Callers must hold the m_lstDevices lock.
  ''' </summary>
  Private Function GetDeviceEntry(ByVal gDeviceID As Guid) As Device
    '' Search the list of devices, matching the device ID
    For Each dDevice As Device In m_lstDevices
      If dDevice.DeviceID = gDeviceID Then Return dDevice
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Lost devices are collected first because the list cannot change while it is enumerated.
  ''' Unconfigured ones are removed and get DeviceLost. Configured ones stay and get one
  ''' DeviceChanged when Present goes False, and none on later ticks.
  ''' </summary>
  Private Sub RemoveLostDevices()
    Dim lstLostDevices As New List(Of Device)
    Dim lstRemovedDevices As New List(Of Device)
    Dim lstChangedDevices As New List(Of Device)
    Dim dtNow As DateTime = DateTime.UtcNow

    '' Find the lost devices
    SyncLock m_lstDevices
      For Each dDevice As Device In m_lstDevices
        Dim tsDeviceAge As TimeSpan = dtNow - dDevice.LastSeen

        If tsDeviceAge.TotalMilliseconds >= DEVICE_LOST_TIMEOUT Then lstLostDevices.Add(dDevice)
      Next

      '' Remove the lost devices from the device list and mark whether to
      '' fire a device lost or device changed event
      For Each dDevice As Device In lstLostDevices
        If Not dDevice.Configured Then
          m_lstDevices.Remove(dDevice)
          lstRemovedDevices.Add(dDevice)
        ElseIf dDevice.Present Then
          dDevice.Present = False
          lstChangedDevices.Add(dDevice)
        End If
      Next
    End SyncLock

    '' Fire the device lost events
    For Each dDevice As Device In lstRemovedDevices
      RaiseEvent DeviceLost(Me, New DeviceLostEventArgs(dDevice))
    Next

    '' Fire the device changed events
    For Each dDevice As Device In lstChangedDevices
      RaiseEvent DeviceChanged(Me, New DeviceChangedEventArgs(dDevice))
    Next
  End Sub

#End Region

#region " IDisposable Methods "

  ''' <summary>
  ''' The timer is stopped first so no Tick calls SendDiscoveryProbe, which throws once the client
  ''' is disposed.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    ' Check for multiple calls
    If Not m_blnDisposed Then
      If disposing Then
        '' Dispose of managed resources
        m_tTimer.Enabled = False
        m_tTimer.Dispose()
        m_tTimer = Nothing

        m_dcClient.Dispose()
        m_dcClient = Nothing
      End If

      '' Dispose of unmanaged resources
      '' None
    End If
    m_blnDisposed = True
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    ' Call the private Dispose(Boolean) helper method.
    Dispose(True)
  End Sub

#End Region

End Class
