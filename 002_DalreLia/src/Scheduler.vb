''' <summary>
''' Raises ImportTriggered and SyncTriggered once a day each, at the times of day stored in the
''' database settings. Each time of day is turned into the next absolute date and time at which it
''' should fire. A 15-second Windows Forms timer, which ticks on the UI thread, passes the span
''' since its previous tick to CheckSchedule for both triggers. The timer starts disabled, so
''' nothing fires until Enabled is set to True.
''' </summary>
Public Class Scheduler
    Private WithEvents m_tScheduleTimer As Windows.Forms.Timer

    Public Event ImportTriggered(sender As Object, e As EventArgs)
    Public Event SyncTriggered(sender As Object, e As EventArgs)

    Private m_tsStockFilesImportTriggerTime As TimeSpan
    Private m_dtStockFilesImportNextTrigger As Date

    Private m_tsDeviceSyncTriggerTime As TimeSpan
    Private m_dtDeviceSyncNextTrigger As Date

    Private m_dtLastTriggerCheck As Date

    Public Property Enabled As Boolean
        Get
            Return m_tScheduleTimer.Enabled
        End Get
        Set(value As Boolean)
            m_tScheduleTimer.Enabled = value
        End Set
    End Property

    Public Property StockFilesImportTriggerTime As TimeSpan
        Get
            Return m_tsStockFilesImportTriggerTime
        End Get
        Set(value As TimeSpan)
            Dim dtNow As Date = Date.Now
            ' A time already passed today moves the trigger to tomorrow. At 14:00 a value of 06:00
            ' gives tomorrow at 06:00, while 18:00 gives today at 18:00.
            If dtNow.Date + value < dtNow Then
                m_dtStockFilesImportNextTrigger = dtNow.Date.AddDays(1) + value
            Else
                m_dtStockFilesImportNextTrigger = dtNow.Date + value
            End If

            ' Every assignment is also saved, so the constructor writes back the value it has just
            ' read.
            Database.Database.Settings.StockFilesImportTime = value
            Database.Database.Settings.Save()

            m_tsStockFilesImportTriggerTime = value
        End Set
    End Property

    Public Property DeviceSyncTriggerTime As TimeSpan
        Get
            Return m_tsDeviceSyncTriggerTime
        End Get
        Set(value As TimeSpan)
            Dim dtNow As Date = Date.Now
            If dtNow.Date + value < dtNow Then
                m_dtDeviceSyncNextTrigger = dtNow.Date.AddDays(1) + value
            Else
                m_dtDeviceSyncNextTrigger = dtNow.Date + value
            End If

            Database.Database.Settings.DeviceSyncTime = value
            Database.Database.Settings.Save()

            m_tsDeviceSyncTriggerTime = value
        End Set
    End Property

    Public Sub New()
        StockFilesImportTriggerTime = Database.Database.Settings.StockFilesImportTime
        DeviceSyncTriggerTime = Database.Database.Settings.DeviceSyncTime
        ' Starting the window at construction means a trigger time that has already passed does
        ' not fire on the first tick.
        m_dtLastTriggerCheck = Date.Now

        m_tScheduleTimer = New Windows.Forms.Timer
        m_tScheduleTimer.Interval = 15 * 1000
    End Sub

    Private Sub m_tScheduleTimer_Tick(sender As Object, e As EventArgs) Handles m_tScheduleTimer.Tick
        Dim dtNow As Date = Date.Now

        Try
            If CheckSchedule(m_dtLastTriggerCheck, dtNow, m_dtStockFilesImportNextTrigger) Then
                Try
                    ' Handler exceptions are swallowed, so a failing import still lets the sync
                    ' check run and the window advance.
                    RaiseEvent ImportTriggered(Me, EventArgs.Empty)
                Catch

                End Try
            End If
        Catch

        End Try

        Try
            If CheckSchedule(m_dtLastTriggerCheck, dtNow, m_dtDeviceSyncNextTrigger) Then
                Try
                    RaiseEvent SyncTriggered(Me, EventArgs.Empty)
                Catch

                End Try
            End If
        Catch

        End Try

        ' Each tick checks only the span since the previous tick, which keeps the windows from
        ' overlapping.
        m_dtLastTriggerCheck = dtNow
    End Sub

    Private Function CheckSchedule(dtLastTriggerCheck As Date, dtNow As Date, ByRef dtNextTrigger As Date) As Boolean
        ' Fires when the trigger lies after the last check and no later than now. The open lower
        ' end stops one trigger firing on two ticks, and the trigger then moves on by whole days
        ' until it is past now, also after the timer was off or the machine asleep for days.
        If dtNextTrigger > dtLastTriggerCheck AndAlso dtNextTrigger <= dtNow Then
            Do
                ' For a trigger at 06:00 on the 1st and a tick at 07:00 on the 4th, the loop stops
                ' at 06:00 on the 5th, and the trigger fires only once.
                dtNextTrigger = dtNextTrigger.AddDays(1)
            Loop Until dtNextTrigger > dtNow

            Return True
        Else
            Return False
        End If
    End Function
End Class
