''' <summary>
''' Shows a stock item's code and description and collects a location and a whole-number count for
''' it. The caller sets ItemCode and ItemDescription, and optionally ItemLocation, before showing
''' the form, then reads ItemLocation and ItemCount after it closes. Load puts focus on the count
''' box when a location was preset. Each edit to either box re-validates both boxes, enabling OK
''' only for a non-empty location and a count that parses as an integer.
''' </summary>
Public Class frmStockScan

#Region "Private Variables"

  Private m_strLocation As String ' Final selected location
  Private m_intCount As Integer ' Final count

#End Region

#Region "Public Properties"

  Public Property ItemCode() As String
    Get
      Return lblStockCode.Text
    End Get
    Set(ByVal value As String)
      lblStockCode.Text = value
    End Set
  End Property

  Public Property ItemDescription() As String
    Get
      Return lblDescription.Text
    End Get
    Set(ByVal value As String)
      lblDescription.Text = value
    End Set
  End Property

  Public Property ItemLocation() As String
    Get
      Return m_strLocation
    End Get
    Set(ByVal value As String)
      ' Assigning the text box raises its TextChanged handler, so the OK state is re-checked at
      ' once; the field is then set directly so the preset value is returned even while the count
      ' is still empty.
      txtLocation.Text = value
      m_strLocation = value
    End Set
  End Property

  Public ReadOnly Property ItemCount() As Integer
    Get
      Return m_intCount
    End Get
  End Property

#End Region

#Region "Event Handlers"

  Private Sub frmStockScan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Do we have a location already?
    If (txtLocation.Text.Length > 0) Then
      Me.ActiveControl = txtCount
    Else
      Me.ActiveControl = txtLocation
    End If
  End Sub

  ''' <summary>
  ''' Because AndAlso short-circuits, TryParse runs only when both boxes are non-empty; it
  ''' overwrites m_intCount even on failure, e.g. "12x" leaves 0 with OK disabled.
  ''' </summary>
  Private Sub Textbox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
   Handles txtCount.TextChanged, txtLocation.TextChanged
    ' Check values
    If ((txtLocation.Text.Count > 0) AndAlso (txtCount.Text.Length > 0)) AndAlso _
     Integer.TryParse(txtCount.Text, m_intCount) Then
      ' Set values
      m_strLocation = txtLocation.Text
      ' Enable ok button
      butOk.Enabled = True
    Else
      ' Disable ok button
      butOk.Enabled = False
    End If
  End Sub

#End Region

End Class
