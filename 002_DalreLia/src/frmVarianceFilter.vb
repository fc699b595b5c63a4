''' <summary>
''' Dialog exposing two optional variance thresholds; each checkbox enables its numeric value, and
''' an unchecked box reads back as 0.
''' </summary>
Public Class frmVarianceFilter

    Public Property VarianceCount() As Integer
        Get
            If chkVarianceCount.Checked = True Then
                Return Convert.ToInt32(nudVarianceCount.Value)
            Else
                Return 0
            End If
        End Get
        Set(value As Integer)
            nudVarianceCount.Value = value
            ' Setting 0 unchecks the box, so the getter then returns 0 whatever number the control
            ' holds.
            chkVarianceCount.Checked = value > 0
        End Set
    End Property

    Public Property VarianceValue() As Decimal
        Get
            If chkVarianceValue.Checked = True Then
                Return nudVarianceValue.Value
            Else
                Return 0
            End If
        End Get
        Set(value As Decimal)
            nudVarianceValue.Value = value
            chkVarianceValue.Checked = value > 0
        End Set
    End Property
End Class
