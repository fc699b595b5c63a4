' Maps rows of the smBarcodes table, each pairing a barcode with a product code, to change-tracked
' objects for a binding list. Load reads all rows with both flags cleared and keeps each row's
' Barcode as its stored key, and setters mark a record dirty and raise PropertyChanged only on a
' real change. Save applies removals, inserts and updates in one transaction. It matches each
' UPDATE on the stored Barcode, so the key itself can be edited, and after commit it resets the
' stored key and the flags. Export writes both fields to a stream, and CopyFrom copies them
' through the setters.
Imports System.IO
Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Database

    Public Class SmBarcode

        Implements INotifyPropertyChanged

#Region "Events"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Member Variables"

        ''' <summary>
        ''' Key column; DELETE matches on this current value, while UPDATE matches on the stored
        ''' copy below.
        ''' </summary>
        Private m_strBarcode As String

        Private m_strProductCode As String

        ' The Barcode of the stored row, which an UPDATE matches, so an edited Barcode is saved too.
        Private m_strStoredBarcode As String

        ''' <summary>
        ''' True until a Save commits; while True, Save chooses INSERT over UPDATE.
        ''' </summary>
        Private m_blnIsNew As Boolean
        ''' <summary>
        ''' Set by a setter on a real change; among loaded records, Save updates only those with
        ''' this flag set.
        ''' </summary>
        Private m_blnIsDirty As Boolean

#End Region

#Region "Properties"

        Public Property Barcode() As String
            Get
                Return (m_strBarcode)
            End Get
            Set(ByVal Value As String)
                ' Object.Equals accepts Nothing on either side, so assigning Nothing over Nothing
                ' is no change, while Nothing to text or text to Nothing is.
                If Not Object.Equals(m_strBarcode, Value) Then
                    m_strBarcode = Value

                    m_blnIsDirty = True

                    NotifyChanged("Barcode")
                End If
            End Set
        End Property

        Public Property ProductCode() As String
            Get
                Return (m_strProductCode)
            End Get
            Set(ByVal Value As String)
                If Not Object.Equals(m_strProductCode, Value) Then
                    m_strProductCode = Value

                    m_blnIsDirty = True

                    NotifyChanged("ProductCode")
                End If
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Both fields start as Nothing, and the stored Barcode stays Nothing until the first
        ''' committed Save.
        ''' </summary>
        Public Sub New()
            m_blnIsNew = True
        End Sub

        ''' <summary>
        ''' Fields are written directly, so no event is raised and the record stays clean; IsNew
        ''' makes the first Save insert it.
        ''' </summary>
        Public Sub New(ByVal strBarcode As String, ByVal strProductCode As String)
            m_strBarcode = strBarcode
            m_strProductCode = strProductCode

            m_blnIsNew = True
        End Sub

#End Region

#Region "Exporting"

        ''' <summary>
        ''' Writes Barcode and then ProductCode through the properties, and that order sets the
        ''' layout of each record in the stream.
        ''' </summary>
        Public Sub Export(ByVal sStream As Stream)
            sStream.WriteString(Barcode)
            sStream.WriteString(ProductCode)
        End Sub

#End Region

#Region "Copying"

        ''' <summary>
        ''' Goes through the setters, so only fields that differ from sbBarcode's mark this record
        ''' dirty and raise PropertyChanged. The stored Barcode and IsNew are not copied, so this
        ''' record keeps pointing at its own row.
        ''' </summary>
        Public Sub CopyFrom(ByVal sbBarcode As SmBarcode)
            Barcode = sbBarcode.Barcode
            ProductCode = sbBarcode.ProductCode
        End Sub

#End Region

#Region "Property Changing"

        Private Sub NotifyChanged(ByVal strPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End Sub

#End Region

#Region "Loading"

        Public Shared Function Load() As RecordBindingList(Of SmBarcode)
            Using scConnection As New SqlConnection(Settings.ConnectionString)
                scConnection.Open()

                Load = Load(scConnection)

                scConnection.Close()
            End Using
        End Function

        ''' <summary>
        ''' Requires an open connection; column ordinals follow the SELECT order.
        ''' </summary>
        Public Shared Function Load(ByVal scConnection As SqlConnection) As RecordBindingList(Of SmBarcode)
            Dim smbRecord As SmBarcode
            Dim rblRecords As New RecordBindingList(Of SmBarcode)

            ' Load everything from the database.
            Using scCommand As New SqlCommand("SELECT " &
                                                  "[Barcode], " &
                                                  "[ProductCode] " &
                                                  "FROM [smBarcodes]", scConnection)
                Using srReader As SqlDataReader = scCommand.ExecuteReader
                    While srReader.Read
                        smbRecord = New SmBarcode

                        smbRecord.m_strBarcode = srReader.GetString(0)
                        smbRecord.m_strProductCode = srReader.GetString(1)
                        ' Keeps the key as read, so a later UPDATE still finds this row after the
                        ' Barcode is edited.
                        smbRecord.m_strStoredBarcode = smbRecord.m_strBarcode

                        smbRecord.m_blnIsNew = False
                        smbRecord.m_blnIsDirty = False

                        rblRecords.Add(smbRecord)
                    End While

                    srReader.Close()
                End Using
            End Using

            Return (rblRecords)
        End Function

#End Region

#Region "Saving"

        ''' <summary>
        ''' Save all of the records in a record-binding list.
        ''' </summary>
        ''' <param name="rblRecords">The records to save.</param>
        Public Shared Sub Save(ByVal rblRecords As RecordBindingList(Of SmBarcode))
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
        Public Shared Sub Save(ByVal rblRecords As RecordBindingList(Of SmBarcode), ByVal scConnection As SqlConnection)
            Dim stTransaction As SqlTransaction = scConnection.BeginTransaction

            Try
                ' Deletes run first, so a new record that reuses a removed record's Barcode is
                ' inserted only after the old row is gone.
                If rblRecords.RemovedItems.Count > 0 Then
                    Using scCommand As New SqlCommand("DELETE FROM [smBarcodes] WHERE [Barcode] = @Barcode", scConnection, stTransaction)
                        scCommand.Parameters.Add("@Barcode", SqlDbType.VarChar)

                        For Each smbRecord As SmBarcode In rblRecords.RemovedItems
                            scCommand.Parameters("@Barcode").Value = smbRecord.m_strBarcode
                            scCommand.ExecuteNonQuery()
                        Next
                    End Using
                End If

                Using scCommandInsert As New SqlCommand("INSERT INTO [smBarcodes] ([Barcode], [ProductCode]) VALUES (@Barcode, @ProductCode)", scConnection, stTransaction)
                    scCommandInsert.Parameters.Add("@Barcode", SqlDbType.VarChar, 30)
                    scCommandInsert.Parameters.Add("@ProductCode", SqlDbType.VarChar, 6)

                    Using scCommandUpdate As New SqlCommand("UPDATE [smBarcodes] SET [Barcode] = @Barcode, [ProductCode] = @ProductCode WHERE [Barcode] = @StoredBarcode", scConnection, stTransaction)
                        scCommandUpdate.Parameters.Add("@Barcode", SqlDbType.VarChar, 30)
                        scCommandUpdate.Parameters.Add("@ProductCode", SqlDbType.VarChar, 6)
                        scCommandUpdate.Parameters.Add("@StoredBarcode", SqlDbType.VarChar, 30)

                        ' New records are inserted whatever their dirty flag. Loaded records are
                        ' written only when dirty, so unchanged ones cost no round trip. The
                        ' UPDATE matches the stored Barcode, so an edited Barcode is rewritten.
                        For Each smbRecord As SmBarcode In rblRecords
                            If smbRecord.m_blnIsNew Then
                                scCommandInsert.Parameters("@Barcode").Value = smbRecord.m_strBarcode
                                scCommandInsert.Parameters("@ProductCode").Value = smbRecord.m_strProductCode

                                scCommandInsert.ExecuteNonQuery()
                            ElseIf smbRecord.m_blnIsDirty Then
                                ' For a row loaded as 123 whose Barcode was edited to 456, the
                                ' UPDATE sets Barcode to 456 WHERE Barcode = 123.
                                scCommandUpdate.Parameters("@Barcode").Value = smbRecord.m_strBarcode
                                scCommandUpdate.Parameters("@ProductCode").Value = smbRecord.m_strProductCode
                                scCommandUpdate.Parameters("@StoredBarcode").Value = smbRecord.m_strStoredBarcode

                                scCommandUpdate.ExecuteNonQuery()
                            End If
                        Next
                    End Using
                End Using

                ' If any command throws, Commit is skipped, and disposing the uncommitted
                ' transaction rolls back every delete, insert and update made in it. The removed
                ' items and flags are cleared only once committed, so a failed Save is sent again.
                stTransaction.Commit()

                rblRecords.RemovedItems.Clear()
                For Each smbRecord As SmBarcode In rblRecords
                    ' After commit, the saved Barcode becomes the stored key, so the next edit's
                    ' UPDATE matches the row as it now stands.
                    smbRecord.m_strStoredBarcode = smbRecord.m_strBarcode
                    smbRecord.m_blnIsNew = False
                    smbRecord.m_blnIsDirty = False
                Next
            Finally
                stTransaction.Dispose()
            End Try
        End Sub

#End Region

#Region "Deleting"

        ''' <summary>
        ''' Runs at once, outside any transaction, matching the record's current Barcode; it leaves
        ''' RemovedItems and the record's flags untouched.
        ''' </summary>
        Public Shared Sub Delete(ByVal bBarcode As SmBarcode, ByVal scConnection As SqlConnection)
            Using scCommand As New SqlCommand("DELETE FROM [smBarcodes] WHERE [Barcode] = @Barcode", scConnection)
                scCommand.Parameters.Add("@Barcode", SqlDbType.VarChar).Value = bBarcode.m_strBarcode

                scCommand.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Same as the overload above, for callers that hold only the barcode text.
        ''' </summary>
        Public Shared Sub Delete(ByVal strBarcode As String, ByVal scConnection As SqlConnection)
            Using scCommand As New SqlCommand("DELETE FROM [smBarcodes] WHERE [Barcode] = @Barcode", scConnection)
                scCommand.Parameters.Add("@Barcode", SqlDbType.VarChar).Value = strBarcode

                scCommand.ExecuteNonQuery()
            End Using
        End Sub

#End Region

    End Class

End Namespace
