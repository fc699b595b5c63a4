''' <summary>
''' Puts a Windows Forms tray icon with a right-click menu in the notification area and turns the
''' user's clicks into events of its own. Double-clicking the icon and choosing "Open..." both raise
''' OpenClicked, and each other menu item raises its matching event, always with this object as
''' sender and EventArgs.Empty. The icon becomes visible as soon as the constructor runs and stays
''' visible until Dispose hides and releases it. Menu items are held WithEvents so that their Click
''' handlers stay wired for as long as the fields hold them.
''' </summary>
Public Class StockTrayIcon
    Implements System.IDisposable

#Region " Events "

    Public Event OpenClicked(sender As Object, e As EventArgs)
    Public Event ConfigureClicked(sender As Object, e As EventArgs)
    Public Event ImportNowClicked(sender As Object, e As EventArgs)
    Public Event UpdateNowClicked(sender As Object, e As EventArgs)
    Public Event ExitClicked(sender As Object, e As EventArgs)

#End Region

#Region " Attributes "

    Private WithEvents m_niTrayIcon As Windows.Forms.NotifyIcon

    Private WithEvents m_cmTrayPopup As Windows.Forms.ContextMenu
    Private WithEvents m_miOpen As Windows.Forms.MenuItem
    Private WithEvents m_miConfigure As Windows.Forms.MenuItem
    Private WithEvents m_miImportNow As Windows.Forms.MenuItem
    Private WithEvents m_miUpdateNow As Windows.Forms.MenuItem
    Private WithEvents m_miExit As Windows.Forms.MenuItem

    ''' <summary>
    ''' Set after the first Dispose call, so later calls skip the release steps.
    ''' </summary>
    Private m_blnDisposed As Boolean

#End Region

#Region " Constructors "

    Public Sub New()

        m_miOpen = New Windows.Forms.MenuItem()
        m_miOpen.Text = "&Open..."
        ' A default item is drawn in bold, which matches double-clicking the icon because that
        ' also raises OpenClicked.
        m_miOpen.DefaultItem = True

        m_miConfigure = New Windows.Forms.MenuItem()
        m_miConfigure.Text = "&Configure..."

        m_miImportNow = New Windows.Forms.MenuItem()
        m_miImportNow.Text = "&Import Now"

        m_miUpdateNow = New Windows.Forms.MenuItem()
        m_miUpdateNow.Text = "&Update now..."

        m_miExit = New Windows.Forms.MenuItem()
        m_miExit.Text = "E&xit"

        m_cmTrayPopup = New Windows.Forms.ContextMenu()
        m_cmTrayPopup.MenuItems.Add(m_miOpen)
        m_cmTrayPopup.MenuItems.Add(m_miConfigure)
        ' A "-" caption makes a separator line, and it has no field because nothing handles its
        ' clicks.
        m_cmTrayPopup.MenuItems.Add(New Windows.Forms.MenuItem("-"))
        m_cmTrayPopup.MenuItems.Add(m_miImportNow)
        m_cmTrayPopup.MenuItems.Add(m_miUpdateNow)
        m_cmTrayPopup.MenuItems.Add(New Windows.Forms.MenuItem("-"))
        m_cmTrayPopup.MenuItems.Add(m_miExit)

        m_niTrayIcon = New Windows.Forms.NotifyIcon()
        m_niTrayIcon.Icon = My.Resources.Icon
        m_niTrayIcon.Text = "Valtatia Stock System Management"
        m_niTrayIcon.ContextMenu = m_cmTrayPopup
        ' Setting this in the constructor shows the icon as soon as an instance exists.
        m_niTrayIcon.Visible = True

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub m_niTrayIcon_DoubleClick(sender As Object, e As EventArgs) Handles m_niTrayIcon.DoubleClick
        ' The sender is this object rather than the NotifyIcon, so subscribers never see the inner
        ' controls.
        RaiseEvent OpenClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub m_miOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_miOpen.Click
        RaiseEvent OpenClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub m_miConfigure_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_miConfigure.Click
        RaiseEvent ConfigureClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub m_miImportNow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_miImportNow.Click
        RaiseEvent ImportNowClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub m_miUpdateNow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_miUpdateNow.Click
        RaiseEvent UpdateNowClicked(Me, EventArgs.Empty)
    End Sub

    Private Sub m_miExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_miExit.Click
        RaiseEvent ExitClicked(Me, EventArgs.Empty)
    End Sub

#End Region

#Region " Property Accessors "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Controls are released only when disposing is True, and the flag is set in either case.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)

        If Not m_blnDisposed Then

            If disposing Then

                ' The menu is detached from the icon before its items are cleared and disposed.
                m_niTrayIcon.ContextMenu = Nothing

                m_cmTrayPopup.MenuItems.Clear()

                m_miExit.Dispose()
                m_miUpdateNow.Dispose()
                m_miImportNow.Dispose()
                m_miConfigure.Dispose()
                m_miOpen.Dispose()

                m_cmTrayPopup.Dispose()
                m_cmTrayPopup = Nothing

                ' The icon is hidden before disposal so that it leaves the notification area
                ' first.
                m_niTrayIcon.Visible = False
                m_niTrayIcon.Dispose()
                m_niTrayIcon = Nothing

            End If

        End If

        m_blnDisposed = True

    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
    End Sub

#End Region

End Class
