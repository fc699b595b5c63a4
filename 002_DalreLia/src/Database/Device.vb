' Maps rows of the Devices table to change-tracked objects that a binding list can show and edit.
' Load reads every row into a RecordBindingList with both flags cleared. Property setters raise
' PropertyChanged and set the dirty flag only when a value really changes. Save then works in one
' transaction: it deletes the list's removed items, inserts records still flagged new, updates
' loaded records flagged dirty, and clears the flags after commit. The parameterless Load and Save
' open their own connection from Settings.ConnectionString, while the other overloads expect an
' open one; Delete acts on one row at once, outside that flow.
Imports System.Net
Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Database

    Public Class Device

        Implements INotifyPropertyChanged

#Region "Events"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Member Variables"

        ''' <summary>
        ''' Key of the Devices row; Save's UPDATE and DELETE and both Delete methods match rows on
        ''' this value.
        ''' </summary>
        Private m_gDeviceID As Guid
        ''' <summary>
        ''' Stored as TinyInt: Load casts the byte read to the enum and Save converts it back with
        ''' CByte.
        ''' </summary>
        Private m_dtDeviceType As DeviceType
        Private m_strDeviceName As String

        ''' <summary>
        ''' Written to the database as the address's raw bytes in a Binary(4) parameter, and rebuilt
        ''' on Load from the column's bytes.
        ''' </summary>
        Private m_iaSyncHost As IPAddress
        Private m_intSyncPort As Integer

        ''' <summary>
        ''' True until a Save commits; while True, Save inserts the record whatever the dirty flag
        ''' says.
        ''' </summary>
        Private m_blnIsNew As Boolean
        ''' <summary>
        ''' Set by any setter that changes a value; for records that are not new it alone decides
        ''' whether Save issues an UPDATE.
        ''' </summary>
        Private m_blnIsDirty As Boolean

#End Region

#Region "Properties"

        Public Property DeviceID() As Guid
            Get
                Return m_gDeviceID
            End Get
            Set(ByVal gValue As Guid)
                ' Object.Equals boxes both Guids and compares their values, so assigning the same
                ' ID raises no event and leaves the record clean.
                If Not Object.Equals(m_gDeviceID, gValue) Then
                    m_gDeviceID = gValue

                    m_blnIsDirty = True

                    NotifyChanged("DeviceID")
                End If
            End Set
        End Property

        Public Property DeviceType As DeviceType
            Get
                Return m_dtDeviceType
            End Get
            Set(ByVal dtValue As DeviceType)
                If Not Object.Equals(m_dtDeviceType, dtValue) Then
                    m_dtDeviceType = dtValue

                    m_blnIsDirty = True

                    NotifyChanged("DeviceType")
                End If
            End Set
        End Property

        Public Property DeviceName As String
            Get
                Return m_strDeviceName
            End Get
            Set(ByVal strValue As String)
                If Not Object.Equals(m_strDeviceName, strValue) Then
                    m_strDeviceName = strValue

                    m_blnIsDirty = True

                    NotifyChanged("DeviceName")
                End If
            End Set
        End Property

        Public Property SyncHost As IPAddress
            Get
                Return m_iaSyncHost
            End Get
            Set(ByVal iaValue As IPAddress)
                If m_iaSyncHost IsNot Nothing OrElse iaValue IsNot Nothing Then
                    If m_iaSyncHost Is Nothing OrElse iaValue Is Nothing OrElse Not m_iaSyncHost.GetAddressBytes.SequenceEqual(iaValue.GetAddressBytes) Then
                        m_iaSyncHost = iaValue

                        m_blnIsDirty = True

                        NotifyChanged("SyncHost")
                    End If
                End If
            End Set
        End Property

        Public Property SyncPort As Integer
            Get
                Return m_intSyncPort
            End Get
            Set(ByVal intValue As Integer)
                If Not Object.Equals(m_intSyncPort, intValue) Then
                    m_intSyncPort = intValue

                    m_blnIsDirty = True

                    NotifyChanged("SyncPort")
                End If
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Gives each new record its own Guid, so it can be inserted without the caller setting
        ''' DeviceID; the dirty flag stays False.
        ''' </summary>
        Public Sub New()
            m_gDeviceID = Guid.NewGuid

            ' Records without ID's are new by default.
            m_blnIsNew = True
        End Sub

        ''' <summary>
        ''' Fields are written directly, so no PropertyChanged is raised and the dirty flag stays
        ''' False; IsNew is still True, so the first Save inserts the record.
        ''' </summary>
        Public Sub New(ByVal gDeviceID As Guid, ByVal dtDeviceType As DeviceType, ByVal strDeviceName As String, ByVal iaSyncHost As IPAddress, ByVal intSyncPort As Integer)
            m_gDeviceID = gDeviceID
            m_dtDeviceType = dtDeviceType
            m_strDeviceName = strDeviceName
            m_iaSyncHost = iaSyncHost
            m_intSyncPort = intSyncPort

            m_blnIsNew = True
        End Sub

#End Region

#Region "Property Changing"

        ''' <summary>
        ''' Shared by every setter and raised only after the field is assigned, so a handler that
        ''' reads the property sees the new value.
        ''' </summary>
        Private Sub NotifyChanged(ByVal strPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End Sub

#End Region

#Region "Loading"

        ''' <summary>
        ''' Opens a connection just for this load and passes it to the overload below; the Using
        ''' block closes it even if the load throws.
        ''' </summary>
        Public Shared Function Load() As RecordBindingList(Of Device)
            Using scConnection As New SqlConnection(Settings.ConnectionString)
                scConnection.Open()

                Load = Load(scConnection)

                scConnection.Close()
            End Using
        End Function

        ''' <summary>
        ''' Requires an open connection. Each row becomes a Device with both flags cleared, so a
        ''' Save right after a Load sends only the list's removals.
        ''' </summary>
        Public Shared Function Load(ByVal scConnection As SqlConnection) As RecordBindingList(Of Device)
            Dim dDevice As Device
            Dim rblRecords As New RecordBindingList(Of Device)

            ' Load everything from the database.
            Using scCommand As New SqlCommand("SELECT " &
                                                  "[DeviceID], " &
                                                  "[DeviceType], " &
                                                  "[DeviceName], " &
                                                  "[SyncHost], " &
                                                  "[SyncPort] " &
                                                  "FROM [Devices]", scConnection)
                Using srReader As SqlDataReader = scCommand.ExecuteReader
                    While srReader.Read
                        ' The constructor's fresh Guid and IsNew value are overwritten just below.
                        ' Fields are set directly so that filling the record neither raises events
                        ' nor marks it dirty.
                        dDevice = New Device

                        dDevice.m_gDeviceID = srReader.GetGuid(0)
                        ' Ordinals follow the column order of the SELECT above.
                        dDevice.m_dtDeviceType = CType(srReader.GetByte(1), DeviceType)
                        dDevice.m_strDeviceName = srReader.GetString(2)
                        dDevice.m_iaSyncHost = New IPAddress(srReader.GetBytes(3))
                        dDevice.m_intSyncPort = CInt(srReader.Item(4))

                        dDevice.m_blnIsNew = False
                        dDevice.m_blnIsDirty = False

                        rblRecords.Add(dDevice)
                    End While

                    srReader.Close()
                End Using
            End Using

            Return rblRecords
        End Function

#End Region

#Region "Saving"

        ''' <summary>
        ''' Save all of the records in a record-binding list.
        ''' </summary>
        ''' <param name="rblRecords">The records to save.</param>
        Public Shared Sub Save(ByVal rblRecords As RecordBindingList(Of Device))
            Using scConnection As New SqlConnection(Settings.ConnectionString)
                scConnection.Open()

                Save(rblRecords, scConnection)

                scConnection.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Save all of the records in a record-binding list.
        ''' </summary>
        ''' <param name="rblRecords">The records to save.</param>
        Public Shared Sub Save(ByVal rblRecords As RecordBindingList(Of Device), ByVal scConnection As SqlConnection)
            ' Every delete, insert and update below runs in this transaction, and the connection
            ' must already be open.
            Dim stTransaction As SqlTransaction = scConnection.BeginTransaction

            Try
                ' Deletes run before inserts and updates, and each removed record is matched by
                ' its DeviceID.
                If rblRecords.RemovedItems.Count > 0 Then
                    Using scCommand As New SqlCommand("DELETE FROM [Devices] WHERE [DeviceID] = @DeviceID", scConnection, stTransaction)
                        scCommand.Parameters.Add("@DeviceID", SqlDbType.UniqueIdentifier)

                        For Each dDevice As Device In rblRecords.RemovedItems
                            scCommand.Parameters("@DeviceID").Value = dDevice.m_gDeviceID
                            scCommand.ExecuteNonQuery()
                        Next
                    End Using
                End If

                Using scCommandInsert As New SqlCommand("INSERT INTO [Devices] (" &
                                                            "[DeviceID], " &
                                                            "[DeviceType], " &
                                                            "[DeviceName], " &
                                                            "[SyncHost], " &
                                                            "[SyncPort]" &
                                                            ") VALUES (" &
                                                            "@DeviceID, " &
                                                            "@DeviceType, " &
                                                            "@DeviceName, " &
                                                            "@SyncHost, " &
                                                            "@SyncPort" &
                                                            ")", scConnection, stTransaction)
                    ' Both commands declare their parameters once; only the values are rebound for
                    ' each record.
                    scCommandInsert.Parameters.Add("@DeviceID", SqlDbType.UniqueIdentifier)
                    scCommandInsert.Parameters.Add("@DeviceType", SqlDbType.TinyInt)
                    scCommandInsert.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 100)
                    scCommandInsert.Parameters.Add("@SyncHost", SqlDbType.Binary, 4)
                    scCommandInsert.Parameters.Add("@SyncPort", SqlDbType.Int)

                    Using scCommandUpdate As New SqlCommand("UPDATE [Devices] SET [DeviceType] = @DeviceType, [DeviceName] = @DeviceName, [SyncHost] = @SyncHost, [SyncPort] = @SyncPort WHERE [DeviceID] = @DeviceID", scConnection, stTransaction)
                        scCommandUpdate.Parameters.Add("@DeviceID", SqlDbType.UniqueIdentifier)
                        scCommandUpdate.Parameters.Add("@DeviceType", SqlDbType.TinyInt)
                        scCommandUpdate.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 100)
                        scCommandUpdate.Parameters.Add("@SyncHost", SqlDbType.Binary, 4)
                        scCommandUpdate.Parameters.Add("@SyncPort", SqlDbType.Int)

                        For Each dDevice As Device In rblRecords
                            ' IsNew is tested first, so a new record that was also edited is
                            ' inserted, not updated. A loaded record that was never changed
                            ' matches neither branch and costs no round trip.
                            If dDevice.m_blnIsNew Then
                                scCommandInsert.Parameters("@DeviceID").Value = dDevice.m_gDeviceID
                                scCommandInsert.Parameters("@DeviceType").Value = CByte(dDevice.m_dtDeviceType)
                                scCommandInsert.Parameters("@DeviceName").Value = dDevice.m_strDeviceName
                                scCommandInsert.Parameters("@SyncHost").Value = dDevice.m_iaSyncHost.GetAddressBytes
                                scCommandInsert.Parameters("@SyncPort").Value = dDevice.m_intSyncPort

                                scCommandInsert.ExecuteNonQuery()
                            ElseIf dDevice.m_blnIsDirty Then
                                scCommandUpdate.Parameters("@DeviceID").Value = dDevice.m_gDeviceID
                                scCommandUpdate.Parameters("@DeviceType").Value = CByte(dDevice.m_dtDeviceType)
                                scCommandUpdate.Parameters("@DeviceName").Value = dDevice.m_strDeviceName
                                scCommandUpdate.Parameters("@SyncHost").Value = dDevice.m_iaSyncHost.GetAddressBytes
                                scCommandUpdate.Parameters("@SyncPort").Value = dDevice.m_intSyncPort

                                scCommandUpdate.ExecuteNonQuery()
                            End If
                        Next
                    End Using
                End Using

                ' If any command throws, Commit is skipped, and disposing the uncommitted
                ' transaction rolls back all the work done in it. The removed items and flags are
                ' cleared only once committed, so a failed Save is sent again.
                stTransaction.Commit()

                ' Reached only after Commit: the deleted records are dropped from the list, and
                ' every remaining record now counts as stored and unchanged.
                rblRecords.RemovedItems.Clear()
                For Each dDevice As Device In rblRecords
                    dDevice.m_blnIsNew = False
                    dDevice.m_blnIsDirty = False
                Next
            Finally
                stTransaction.Dispose()
            End Try
        End Sub

#End Region

#Region "Deleting"

        ''' <summary>
        ''' Deletes at once on an open connection, outside any transaction. It leaves a binding
        ''' list's RemovedItems and the record's flags as they are.
        ''' </summary>
        Public Shared Sub Delete(ByVal dDevice As Device, ByVal scConnection As SqlConnection)
            Using scCommand As New SqlCommand("DELETE FROM [Devices] WHERE [DeviceID] = @DeviceID", scConnection)
                scCommand.Parameters.Add("@DeviceID", SqlDbType.UniqueIdentifier).Value = dDevice.m_gDeviceID

                scCommand.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Same as the overload above, for callers that hold only the ID.
        ''' </summary>
        Public Shared Sub Delete(ByVal gDeviceID As Guid, ByVal scConnection As SqlConnection)
            Using scCommand As New SqlCommand("DELETE FROM [Devices] WHERE [DeviceID] = @DeviceID", scConnection)
                scCommand.Parameters.Add("@DeviceID", SqlDbType.UniqueIdentifier).Value = gDeviceID

                scCommand.ExecuteNonQuery()
            End Using
        End Sub

#End Region

    End Class

End Namespace
