' Decodes the reply a device sends to a discovery request; it carries the request's magic number,
' but the flag byte is True. After the common header of device ID, availability, one-byte device
' type, sync port, machine name and four-part version, the device type decides which trailing
' fields follow. The class only reads packets, and its constructor sets the sender-side fields
' apart from DeviceID and CurrentStocktakeID.
Imports System.IO

Public Class DiscoveryResponse
    Const MAGIC_NUMBER As UInt32 = &H8450C258UI
    Public DeviceID As Guid
    Public Available As Boolean
    Public DeviceType As DeviceType
    Public SyncPort As Integer
    Public MachineName As String
    Public Version As Version
    Public ProductDataTimestamp As DateTime
    Public CurrentStocktakeID As Guid

    Public Sub New()

    End Sub

    Public Sub New(blnAvailable As Boolean, dtDeviceType As DeviceType, intSyncPort As Integer, strMachineName As String, vVersion As Version, dtProductDataTimestamp As DateTime)
        Available = blnAvailable
        DeviceType = dtDeviceType
        SyncPort = intSyncPort
        MachineName = strMachineName
        Version = vVersion
        ProductDataTimestamp = dtProductDataTimestamp
    End Sub

    Public Shared Function Parse(abytPacket() As Byte) As DiscoveryResponse
        Dim rpResponse As DiscoveryResponse = Nothing

        Try
            Using mstmData As New MemoryStream(abytPacket)
                Using mbrData As New BinaryReader(mstmData)
                    Dim uigMagicNumber As UInt32 = mbrData.ReadUInt32()
                    If uigMagicNumber = MAGIC_NUMBER Then
                        ' A False flag marks a request, so a request packet parsed here yields
                        ' Nothing rather than an error.
                        Dim blnResponse As Boolean = mbrData.ReadBoolean()
                        If blnResponse = True Then
                            rpResponse = New DiscoveryResponse()
                            rpResponse.DeviceID = mbrData.ReadGuid()
                            rpResponse.Available = mbrData.ReadBoolean()
                            ' Any byte value casts to DeviceType without a check; an undefined
                            ' value matches no Case below and reads no trailing fields.
                            rpResponse.DeviceType = CType(mbrData.ReadByte(), DeviceType)
                            rpResponse.SyncPort = mbrData.ReadInt32()
                            rpResponse.MachineName = mbrData.ReadString()
                            rpResponse.Version = New Version(mbrData.ReadInt32(),
                                                          mbrData.ReadInt32(),
                                                          mbrData.ReadInt32(),
                                                          mbrData.ReadInt32())

                            ' Each type has its own trailing layout; for example, a
                            ' CombinedStocktakeShelfLabel packet ends with a GUID and then a
                            ' DateTime, in that order. Fields that a type does not carry keep
                            ' their default values.
                            Select Case rpResponse.DeviceType
                                Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
                                    rpResponse.CurrentStocktakeID = mbrData.ReadGuid()
                                Case DeviceType.PriceCheckKiosk,
                                    DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
                                    rpResponse.ProductDataTimestamp = mbrData.ReadDateTime()
                                Case DeviceType.CombinedStocktakeShelfLabel
                                    rpResponse.CurrentStocktakeID = mbrData.ReadGuid()
                                    rpResponse.ProductDataTimestamp = mbrData.ReadDateTime()
                            End Select
                        End If
                    End If
                End Using
            End Using
        Catch
            ' Truncated or null packets throw while reading and are reported as Nothing.
            Return Nothing
        End Try

        Return rpResponse
    End Function
End Class
