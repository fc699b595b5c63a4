Imports System.Net

Public Class Device
    Public Property DeviceID() As Guid
    Public Property Present() As Boolean
    Public Property Configured() As Boolean
    Public Property Available() As Boolean
    Public Property UpdateRequired() As Boolean
    Public Property DeviceType() As DeviceType
    ''' <summary>
    ''' ToString reads this endpoint's Address without a null check, so it must be set before the
    ''' device is displayed.
    ''' </summary>
    Public Property SyncEndpoint() As System.Net.IPEndPoint
    Public Property MachineName() As String
    Public Property Version() As System.Version
    Public Property ProductDataTimestamp() As Date
    Public Property CurrentStocktakeID() As Guid
    Public Property LastSeen() As Date

    ''' <summary>
    ''' Builds "MachineName @ address (version)" from the endpoint's address only, leaving out its
    ''' port, so version 1.2 ends in "(1.2)"; a missing Version prints "(?)" instead.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Version Is Nothing Then
            Return MachineName & " @ " & SyncEndpoint.Address.ToString & " (?)"
        Else
            Return MachineName & " @ " & SyncEndpoint.Address.ToString & " (" & Version.ToString & ")"
        End If
    End Function
End Class
