''' <summary>
''' Asks the user how to handle device stock scans that do not match a stocktake, and reports the
''' answer. The caller sets Mismatch before showing the form and reads Resolution afterwards. Load
''' words the question for the mismatch kind and offers the uncomplete option only for a completed
''' stocktake. Each radio button records its choice when it becomes checked. Accept closes with OK,
''' except that Ignore first requires an admin authentication dialog to return OK, otherwise this
''' form stays open.
''' </summary>
Public Class frmSyncMismatch

#Region "Enums"

  Public Enum MismatchType
    NotFound
    Completed
  End Enum

  Public Enum ResolutionMethod
    Cancel
    Ignore
    Proceed
  End Enum

#End Region

#Region "Private Variables"

  ''' <summary>
  ''' Starts as Cancel so that accepting without touching any option reports Cancel.
  ''' </summary>
  Private m_rmResolution As ResolutionMethod = ResolutionMethod.Cancel

#End Region

#Region "Public Properties"

  ''' <summary>
  ''' If the caller never sets this, it is NotFound, the enum's first member.
  ''' </summary>
  Public Property Mismatch() As MismatchType

  Public ReadOnly Property Resolution() As ResolutionMethod
    Get
      Return m_rmResolution
    End Get
  End Property

#End Region

  Private Sub frmSyncMismatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Check mismatch method
    Select Case Me.Mismatch
      Case MismatchType.NotFound
        lblQuestion.Text = "Stock scans on the device are for a stocktake that does not exist. The scan " & _
         "data is probably for a stocktake at another location." & vbCrLf & vbCrLf & "What would you like to do?"
        rbUncomplete.Enabled = False
      Case MismatchType.Completed
        lblQuestion.Text = "Stock scans on the device are for a stocktake that has already been completed." & vbCrLf & vbCrLf & "What" & _
         " would you like to do?"
        rbUncomplete.Enabled = True
    End Select
  End Sub

  Private Sub rbUncomplete_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles rbUncomplete.CheckedChanged
    ' Unchecking also raises this event, so the value is recorded only on the checked transition.
    If rbUncomplete.Checked Then m_rmResolution = ResolutionMethod.Proceed
  End Sub

  Private Sub rbIgnore_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles rbIgnore.CheckedChanged
    If rbIgnore.Checked Then m_rmResolution = ResolutionMethod.Ignore
  End Sub

  Private Sub rbCancel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles rbCancel.CheckedChanged
    If rbCancel.Checked Then m_rmResolution = ResolutionMethod.Cancel
  End Sub

  Private Sub butAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles butAccept.Click
    ' Is the ignore problem chosen?
    If rbIgnore.Checked Then
      ' Try authenticating with admin
      Using fAuth As New frmAuthenticateAdmin
        ' Was auth successful?
        If (fAuth.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then Me.DialogResult = Windows.Forms.DialogResult.OK
      End Using
    Else
      ' Proceed and Cancel close without authentication.
      Me.DialogResult = Windows.Forms.DialogResult.OK
    End If
  End Sub

End Class
