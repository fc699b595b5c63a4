' Builds and reads the discovery request packet that a machine sends to find devices, using
' BinaryWriter and BinaryReader over an in-memory buffer. Compile and Parse must keep the same
' field order: magic number, a False response flag, respond port, length-prefixed machine name,
' then the four Version parts as Int32.
Imports System.IO

Public Class DiscoveryRequest
    ''' <summary>
    ''' The same value is used by DiscoveryResponse, so the flag written after it is what tells a
    ''' request from a response.
    ''' </summary>
    Const MAGIC_NUMBER As UInt32 = &H8450C258UI
    Public RespondPort As Integer
    Public MachineName As String
    Public Version As Version

    Public Sub New()

    End Sub

    Public Sub New(intRespondPort As Integer, strMachineName As String, vVersion As Version)
        RespondPort = intRespondPort
        MachineName = strMachineName
        Version = vVersion
    End Sub

    ''' <summary>
    ''' MachineName and Version must be set first, since BinaryWriter.Write(String) rejects Nothing
    ''' and Version is dereferenced directly.
    ''' </summary>
    Public Function Compile() As Byte()
        ' Disposing the writer also closes this stream, but MemoryStream.ToArray still works after
        ' that, so the bytes are taken after the inner Using ends.
        Using mstmData As New MemoryStream()
            Using mbwData As New BinaryWriter(mstmData)
                mbwData.Write(MAGIC_NUMBER)
                mbwData.Write(False)
                mbwData.Write(RespondPort)
                mbwData.Write(MachineName)
                mbwData.Write(Version.Major)
                mbwData.Write(Version.Minor)
                mbwData.Write(Version.Build)
                mbwData.Write(Version.Revision)
                mbwData.Flush()
            End Using

            Return mstmData.ToArray()
        End Using
    End Function

    Public Shared Function Parse(abytPacket() As Byte) As DiscoveryRequest
        Dim rpRequest As DiscoveryRequest = Nothing

        Try

            ' A null, short or malformed packet throws inside the Try and yields Nothing; a wrong
            ' magic number or a True flag leaves rpRequest as Nothing without throwing.
            Using mstmData As New MemoryStream(abytPacket)
                Using mbrData As New BinaryReader(mstmData)
                    Dim uigMagicNumber As UInt32 = mbrData.ReadUInt32()
                    If uigMagicNumber = MAGIC_NUMBER Then
                        Dim blnResponse As Boolean = mbrData.ReadBoolean()
                        If blnResponse = False Then
                            rpRequest = New DiscoveryRequest()
                            rpRequest.RespondPort = mbrData.ReadInt32()
                            rpRequest.MachineName = mbrData.ReadString()
                            rpRequest.Version = New Version(mbrData.ReadInt32(),
                                                  mbrData.ReadInt32(),
                                                  mbrData.ReadInt32(),
                                                  mbrData.ReadInt32())
                        End If
                    End If
                End Using
            End Using
        Catch
            Return Nothing
        End Try

        Return rpRequest
    End Function
End Class
