''' <summary>
''' Writes the real settings files (clsSettings has no other place); each test puts back what was there.
''' </summary>
<Collection("WinForms")>
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' This is the machine-wide application data folder, where the settings files these tests
    ''' overwrite are kept.
    ''' </summary>
    Private Shared ReadOnly ms_strFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Valtatia\Stock Control System")
    Private ReadOnly m_astrFiles As String() = {Path.Combine(ms_strFolder, "settings.xml"), Path.Combine(ms_strFolder, "settings_backup.xml")}
    ''' <summary>
    ''' The bytes of both files are kept before the test writes them. Nothing marks a file that did
    ''' not exist, so Dispose deletes it instead of restoring it.
    ''' </summary>
    Private ReadOnly m_aabytKept As Byte()() = m_astrFiles.Select(Function(f) If(File.Exists(f), File.ReadAllBytes(f), Nothing)).ToArray()
    Private ReadOnly m_csKept As clsSettings = modMain.Settings

    Public Sub Dispose() Implements IDisposable.Dispose
        modMain.Settings = m_csKept
        For i = 0 To 1
            ' File.Delete does nothing when the file is already absent.
            If m_aabytKept(i) Is Nothing Then File.Delete(m_astrFiles(i)) Else File.WriteAllBytes(m_astrFiles(i), m_aabytKept(i))
        Next
    End Sub

    <Fact>
    Public Sub SettingsSavedAreLoadedBack()
        Dim csSaved As New clsSettings
        Dim apiProps = GetType(clsSettings).GetProperties()
        For Each piProp In apiProps
            ' Every property gets a value other than its default. Strings carry the property's
            ' name plus é, & and angle brackets, so the round trip shows that characters needing
            ' escaping come back unchanged.
            Select Case piProp.PropertyType
                Case GetType(String) : piProp.SetValue(csSaved, piProp.Name & " <é&>")
                Case GetType(Byte()) : piProp.SetValue(csSaved, New Byte() {1, 2, 255})
                Case GetType(Boolean) : piProp.SetValue(csSaved, True)
                Case Else : piProp.SetValue(csSaved, 4321)
            End Select
        Next
        csSaved.SaveSettings()
        Dim csLoaded = clsSettings.LoadSettings()
        For Each piProp In apiProps
            ' Each property loaded back equals the value saved.
            Assert.Equal(piProp.GetValue(csSaved), piProp.GetValue(csLoaded))
        Next
        ' Configure... from the tray shows the form modeless: Cancel closes it and saves nothing.
        UseNewDatabase()
        Dim frmShown As frmSettings = Nothing
        Ui.Run(Sub()
                   TaskScheduler = New Scheduler()
                   ' The tray's Configure handler is invoked by reflection, the way a tray click
                   ' runs it.
                   GetType(modMain).GetMethod("m_stiTray_ConfigureClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {Nothing, EventArgs.Empty})
                   frmShown = Application.OpenForms.OfType(Of frmSettings)().Single()
                   frmShown.txtImportPath.Text = "changed"
                   frmShown.butCancel.PerformClick()
                   TaskScheduler = Nothing
               End Sub)
        Assert.True(frmShown.IsDisposed)
        ' The file still holds the saved ImportPath, not "changed".
        Assert.Equal(csSaved.ImportPath, clsSettings.LoadSettings().ImportPath)
    End Sub

    <Fact>
    Public Sub DamagedSettingsFallBackToBackupAndNeitherFileThrows()
        Call New clsSettings With {.SyncBatchSize = 777}.SaveSettings()
        ' The main file is overwritten with truncated XML. Loading still returns 777, the value
        ' saved to the backup.
        File.WriteAllText(m_astrFiles(0), "<Settings><SyncBatchSize>")
        Assert.Equal(777, clsSettings.LoadSettings().SyncBatchSize)
        File.Delete(m_astrFiles(0))
        File.Delete(m_astrFiles(1))
        ' With neither file present, loading throws.
        Assert.ThrowsAny(Of Exception)(Function() clsSettings.LoadSettings())
    End Sub

    <Fact>
    Public Sub SupervisorPasswordSetInSettingsVerifiesAndClearedAsksNothing()
        Dim blnRight, blnOtherCase, blnEmpty, blnDialogShown, blnAuthenticated As Boolean
        Dim strStored As String = Nothing
        modMain.Settings = New clsSettings
        Ui.Run(Sub()
                   ' The form is never shown, so the button's Click event is raised through the
                   ' protected OnClick.
                   Dim miClick = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                   Using frmSet As New frmSettings
                       frmSet.txtSupervisorPassword.Text = "Secret1"
                       miClick.Invoke(frmSet.butSupervisorPasswordSet, {EventArgs.Empty})
                       ' Verification is case-sensitive: only the exact text passes.
                       blnRight = Crypto.VerifyPassword("Secret1")
                       blnOtherCase = Crypto.VerifyPassword("secret1")
                       ' The hash is read from the file, so the Set button saved the settings.
                       strStored = clsSettings.LoadSettings().SupervisorPasswordHash
                       frmSet.txtSupervisorPassword.Text = ""
                       ' Setting an empty password clears it, and afterward an empty string does
                       ' not verify.
                       miClick.Invoke(frmSet.butSupervisorPasswordSet, {EventArgs.Empty})
                       blnEmpty = Crypto.VerifyPassword("")
                   End Using
                   ' A dialog, which must not come, is closed by this timer so the test fails rather than hangs.
                   Using tmrGuard As New Windows.Forms.Timer With {.Interval = 1000}
                       AddHandler tmrGuard.Tick, Sub()
                                                     blnDialogShown = True
                                                     For Each frmOpen In Application.OpenForms.Cast(Of Form).ToArray()
                                                         frmOpen.Close()
                                                     Next
                                                 End Sub
                       tmrGuard.Start()
                       ' With no password set, Authenticate returns True without showing a dialog.
                       ' If a dialog did open, the guard would set blnDialogShown and close it.
                       blnAuthenticated = frmPassword.Authenticate()
                   End Using
               End Sub)
        Assert.True(blnRight)
        Assert.False(blnOtherCase)
        ' Stored as 32 bytes of salt and a 32-byte hash; a bare SHA1 digest stored before salting still verifies.
        Assert.Equal(64, Convert.FromBase64String(strStored).Length)
        modMain.Settings.SupervisorPasswordHash = Convert.ToBase64String(Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("Secret1")))
        Assert.True(Crypto.VerifyPassword("Secret1"))
        Assert.False(Crypto.VerifyPassword("secret1"))
        Assert.False(blnEmpty)
        Assert.True(blnAuthenticated)
        Assert.False(blnDialogShown)
    End Sub

End Class
