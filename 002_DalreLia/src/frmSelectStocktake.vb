' Lets the user choose one stocktake from the database and returns its ID to the caller through
' StocktakeID, with an OK dialog result. Populate fills the list on load, keeps each stocktake's
' Guid in the item Tag and preselects the active one. Double-clicking a row and pressing OK both
' read the Tag of the first selected item. Pressing OK with nothing selected returns Cancel
' instead.
Imports DalreLia.Database
Public Class frmSelectStocktake

    Public Property StocktakeID As Guid


    Private Sub frmSelectStocktake_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.Populate()

    End Sub

    Private Sub lvStocktakes_DoubleClick(sender As Object, e As EventArgs) Handles lvStocktakes.DoubleClick

        If Me.lvStocktakes.SelectedItems.Count > 0 Then
            Me.StocktakeID = CType(Me.lvStocktakes.SelectedItems(0).Tag, Guid)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub lvStocktakes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvStocktakes.SelectedIndexChanged

        ' This handler only ever enables OK and never disables it, so butOk_Click checks for an
        ' empty selection itself.
        If Me.lvStocktakes.SelectedItems.Count > 0 Then
            Me.butOk.Enabled = True
        End If

    End Sub

    Private Sub Populate()

        Me.lvStocktakes.Items.Clear()

        For Each stocktake As StStocktake In Database.Database.StStocktakes

            ' Timestamps are converted to local time for display, and each '/' in the format
            ' string becomes the current culture's date separator.
            Dim li As New ListViewItem(stocktake.ImportTimestamp.ToLocalTime.ToString("yyyy/MM/dd HH:mm:ss"))

            li.Tag = stocktake.StocktakeID

            li.SubItems.Add(stocktake.StocktakeCode)

            If stocktake.Completed Then
                li.SubItems.Add("Yes")
            Else
                li.SubItems.Add("No")
            End If

            If stocktake.ExportTimestamp.HasValue Then
                li.SubItems.Add(stocktake.ExportTimestamp.Value.ToLocalTime.ToString("yyyy/MM/dd HH:mm:ss"))
            Else
                li.SubItems.Add("-")
            End If

            Me.lvStocktakes.Items.Add(li)

            ' The active stocktake starts out selected with OK enabled, so the user can accept the
            ' default without clicking in the list.
            If stocktake.Active Then
                li.Selected = True
                Me.butOk.Enabled = True
            End If

        Next

    End Sub

    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click

        If Me.lvStocktakes.SelectedItems.Count > 0 Then
            Me.StocktakeID = CType(Me.lvStocktakes.SelectedItems(0).Tag, Guid)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If

    End Sub

End Class
