' Shows the devices known to the shared discovery manager in an owner-drawn list and keeps the
' list in step with that manager's discovered, changed and lost events. Each of these handlers may
' be called off the UI thread, so it re-enters itself through BeginInvoke before touching Items.
' Each row draws an icon chosen from the device's configured, present, available and update flags,
' and from whether its type suits CurrentAppMode. Beside the icon it draws the machine name above
' the endpoint address and version. The control raises SelectedDeviceDetailsChanged when the
' selected device changes and DeviceDocked when a newly discovered device has an address in one
' range.
Imports Valtatia.RetailMobility.Scanning
Imports Valtatia.RetailMobility.SyncManagement

Public Class DeviceListBox
    Inherits ListBox

#Region "Constants"
    ''' <summary>
    ''' Fits the 32-pixel icon drawn 2 pixels from the top, plus 2 pixels below it: 2 + 32 + 2 = 36.
    ''' </summary>
    Private Const ENTRY_HEIGHT As Integer = 36
#End Region

#Region "Delegates"
    ''' <summary>
    ''' These delegates let BeginInvoke call the matching Handle method again on the UI thread, with
    ''' the same device.
    ''' </summary>
    Private Delegate Sub HandleDeviceChangedDelegate(ByVal dDevice As Device)
    Private Delegate Sub HandleDeviceDiscoveredDelegate(ByVal dDevice As Device)
    Private Delegate Sub HandleDeviceLostDelegate(ByVal dDevice As Device)
#End Region

#Region "Events"
    Public Event SelectedDeviceDetailsChanged As SelectedDeviceDetailsChangedEventHandler
    Public Event DeviceDocked As DeviceDockedEventHandler
#End Region

#Region "EventHandler Delegates"
    Public Delegate Sub SelectedDeviceDetailsChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub DeviceDockedEventHandler(ByVal sender As Object, ByVal e As DeviceDockedEventArgs)
#End Region

#Region "EventArgs"
    Public Class DeviceDockedEventArgs
        Inherits EventArgs

        Public ReadOnly Property Device As Device

        Public Sub New(ByVal dDevice As Device)
            MyBase.New()
            _Device = dDevice
        End Sub
    End Class
#End Region

#Region "Variables & Objects"
    ''' <summary>
    ''' Assigned from modMain.Discovery in the constructor. Because the field is WithEvents, the
    ''' Handles clauses below attach on assignment and detach when it is set to Nothing.
    ''' </summary>
    Private WithEvents m_dmDiscovery As DiscoveryManager
#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns Nothing when nothing is selected or the selected item is not a Device.
    ''' </summary>
    Public ReadOnly Property SelectedDevice As Device
        Get
            If SelectedItem IsNot Nothing AndAlso TypeOf (SelectedItem) Is Device Then
                Return DirectCast(SelectedItem, Device)
            End If
            Return Nothing
        End Get
    End Property

    Private m_ameAppMode As AppModeEnum

    ''' <summary>
    ''' The setter repaints because IsDeviceInRightMode, and so each icon, depends on this mode.
    ''' </summary>
    Public Property CurrentAppMode As AppModeEnum
        Get
            Return m_ameAppMode
        End Get
        Set(ByVal value As AppModeEnum)
            m_ameAppMode = value
            Invalidate()
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' OwnerDrawFixed with a fixed ItemHeight makes OnDrawItem paint every row at 36 pixels.
        ' Turning IntegralHeight off keeps the control height from snapping to whole rows.
        IntegralHeight = False
        ItemHeight = ENTRY_HEIGHT
        DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed

        m_dmDiscovery = modMain.Discovery
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Devices already known to discovery are added once the handle exists, unless already listed,
    ''' as they are when the handle is recreated or were discovered before it existed. Devices
    ''' found later arrive through the DeviceDiscovered event.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)

        If m_dmDiscovery IsNot Nothing Then
            ' Existing entries are filtered out, so a recreated handle does not list a device
            ' twice.
            Items.AddRange(m_dmDiscovery.GetCurrentDeviceList().Where(Function(dDevice) Not Items.Contains(dDevice)).ToArray())
        End If
    End Sub

    ''' <summary>
    ''' Releases the shared discovery manager's events, which would otherwise keep a disposed list.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then m_dmDiscovery = Nothing
        MyBase.Dispose(disposing)
    End Sub

    Private Sub m_dmDiscovery_DeviceDiscovered(sender As Object, e As DiscoveryManager.DeviceDiscoveredEventArgs) Handles m_dmDiscovery.DeviceDiscovered
        HandleDeviceDiscovered(e.Device)
        If e.Device.SyncEndpoint IsNot Nothing AndAlso e.Device.SyncEndpoint.Address.ToString.StartsWith("169.254.2.") Then
            RaiseEvent DeviceDocked(Me, New DeviceDockedEventArgs(e.Device))
        End If
    End Sub

    Private Sub m_dmDiscovery_DeviceChanged(sender As Object, e As DiscoveryManager.DeviceChangedEventArgs) Handles m_dmDiscovery.DeviceChanged
        HandleDeviceChanged(e.Device)
    End Sub

    Private Sub m_dmDiscovery_DeviceLost(sender As Object, e As DiscoveryManager.DeviceLostEventArgs) Handles m_dmDiscovery.DeviceLost
        HandleDeviceLost(e.Device)
    End Sub

    Private Sub HandleDeviceDiscovered(ByVal dDevice As Device)
        If InvokeRequired Then
            BeginInvoke(New HandleDeviceDiscoveredDelegate(AddressOf HandleDeviceDiscovered), dDevice)
        Else
            ' Added without the Contains check used in OnHandleCreated.
            Items.Add(dDevice)
        End If
    End Sub

    Private Sub HandleDeviceChanged(ByVal dDevice As Device)
        If InvokeRequired Then
            BeginInvoke(New HandleDeviceChangedDelegate(AddressOf HandleDeviceChanged), dDevice)
        Else
            ' Matches by reference, so only that same Device instance is refreshed. Invalidate
            ' then repaints the whole control.
            For intLoop As Integer = 0 To Items.Count - 1
                If Items(intLoop) Is dDevice Then
                    RefreshItem(intLoop)
                End If
            Next
            Invalidate()

            ' Raised on the UI thread, since this branch only runs there. The selection is
            ' compared by reference.
            If dDevice Is SelectedDevice Then
                RaiseEvent SelectedDeviceDetailsChanged(Me, New EventArgs())
            End If
        End If
    End Sub

    Private Sub HandleDeviceLost(ByVal dDevice As Device)
        If InvokeRequired Then
            BeginInvoke(New HandleDeviceLostDelegate(AddressOf HandleDeviceLost), dDevice)
        Else
            ' Does nothing if the device is not listed.
            Items.Remove(dDevice)
        End If
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' Skips index -1, which the list passes when it has no item to draw.
        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            ' Every item is assumed to be a Device. Any other type makes this cast throw.
            Dim dDevice As Device = DirectCast(Items(e.Index), Device)

            e.DrawBackground()
            e.Graphics.DrawImage(GetDeviceIcon(dDevice), e.Bounds.Left + 2, e.Bounds.Top + 2, 32, 32)

            ' Text starts 38 pixels in (a 2-pixel margin, the 32-pixel icon, then a 4-pixel gap),
            ' and width minus 40 leaves a 2-pixel right margin.
            Dim rectText As New Rectangle(e.Bounds.Left + 38, e.Bounds.Top + 2, e.Bounds.Width - 40, e.Bounds.Height - 4)

            Using brsBrush As New SolidBrush(e.ForeColor)
                Using sfFormat As New StringFormat(StringFormatFlags.NoWrap)
                    sfFormat.Alignment = StringAlignment.Near
                    sfFormat.LineAlignment = StringAlignment.Center
                    sfFormat.Trimming = StringTrimming.Character

                    Using fntBold As New Font(e.Font, FontStyle.Bold)
                        ' The name takes the top half of the text area and the address the bottom
                        ' half. With a 36-pixel row each half is CInt(32 / 2) = 16 pixels tall.
                        e.Graphics.DrawString(dDevice.MachineName, fntBold, brsBrush, New Rectangle(rectText.Left, rectText.Top, rectText.Width, CInt(rectText.Height / 2)), sfFormat)
                    End Using

                    ' SyncEndpoint is read without a check, so every listed device needs one.
                    ' "(?)" stands in when the version is unknown.
                    If dDevice.Version IsNot Nothing Then
                        e.Graphics.DrawString(dDevice.SyncEndpoint.Address.ToString() & " (" & dDevice.Version.ToString() & ")", e.Font, brsBrush, New Rectangle(rectText.Left, CInt(rectText.Top + (rectText.Height / 2)), rectText.Width, CInt(rectText.Height / 2)), sfFormat)
                    Else
                        e.Graphics.DrawString(dDevice.SyncEndpoint.Address.ToString() & " (?)", e.Font, brsBrush, New Rectangle(rectText.Left, CInt(rectText.Top + (rectText.Height / 2)), rectText.Width, CInt(rectText.Height / 2)), sfFormat)
                    End If
                End Using
            End Using

            e.DrawFocusRectangle()
        End If
    End Sub

    ''' <summary>
    ''' Configured devices get Regular or Disabled icons, with a Missing variant when not present.
    ''' Unconfigured devices get the Add variants, and an unconfigured absent device shares the
    ''' disabled icon of an unconfigured present one. For example, a device that is configured,
    ''' present and available, in the right mode, with no update, gets Regular. Each choice also has
    ''' an Update variant.
    ''' </summary>
    Private Function GetDeviceIcon(ByVal dDevice As Device) As Bitmap
        Dim itpIcon As DeviceIcons.IconType
        If dDevice.Configured Then
            If dDevice.Present Then
                If dDevice.Available AndAlso IsDeviceInRightMode(dDevice) Then
                    If dDevice.UpdateRequired Then
                        itpIcon = DeviceIcons.IconType.RegularUpdate
                    Else
                        itpIcon = DeviceIcons.IconType.Regular
                    End If
                Else
                    If dDevice.UpdateRequired Then
                        itpIcon = DeviceIcons.IconType.DisabledUpdate
                    Else
                        itpIcon = DeviceIcons.IconType.Disabled
                    End If
                End If
            Else
                If dDevice.UpdateRequired Then
                    itpIcon = DeviceIcons.IconType.DisabledUpdateMissing
                Else
                    itpIcon = DeviceIcons.IconType.DisabledMissing
                End If
            End If
        Else
            If dDevice.Present Then
                If dDevice.Available AndAlso IsDeviceInRightMode(dDevice) Then
                    If dDevice.UpdateRequired Then
                        itpIcon = DeviceIcons.IconType.RegularUpdateAdd
                    Else
                        itpIcon = DeviceIcons.IconType.RegularAdd
                    End If
                Else
                    If dDevice.UpdateRequired Then
                        itpIcon = DeviceIcons.IconType.DisabledUpdateAdd
                    Else
                        itpIcon = DeviceIcons.IconType.DisabledAdd
                    End If
                End If
            Else
                If dDevice.UpdateRequired Then
                    itpIcon = DeviceIcons.IconType.DisabledUpdateAdd
                Else
                    itpIcon = DeviceIcons.IconType.DisabledAdd
                End If
            End If
        End If

        Return DeviceIcons.Icon(dDevice.DeviceType, itpIcon)
    End Function

    ''' <summary>
    ''' CombinedStocktakeShelfLabel suits every mode. Types not listed here never count as in the
    ''' right mode, so they always get disabled icons.
    ''' </summary>
    Private Function IsDeviceInRightMode(ByVal dDevice As Device) As Boolean
        Select Case dDevice.DeviceType
            Case DeviceType.CombinedStocktakeShelfLabel
                Return True
            Case DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2, DeviceType.PriceCheckKiosk
                Return (m_ameAppMode = AppModeEnum.StockManagement)
            Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
                Return (m_ameAppMode = AppModeEnum.Stocktake)
            Case Else
                Return False
        End Select
    End Function

#End Region

End Class
