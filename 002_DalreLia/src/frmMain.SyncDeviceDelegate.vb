' Declares a private delegate type for subs taking a Device and three Boolean flags.
Partial Public Class frmMain
    Inherits Form

    Private Delegate Sub SyncDeviceDelegate(ByVal dDevice As Device, ByVal blnFinal As Boolean, ByVal blnStocktake As Boolean, ByVal blnProducts As Boolean)

End Class
