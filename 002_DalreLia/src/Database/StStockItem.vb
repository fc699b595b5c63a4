' Keeps one row of the stStockItems table in memory: an item's code, description, price, promotion
' flag and freeze quantity, tied to a stocktake by a Guid. Setters raise PropertyChanged and set
' the dirty flag only on a real change; Load fills fields directly so rows read from the database
' start clean and not new. Save sends a RecordBindingList back in one transaction, deleting
' RemovedItems first, then inserting new items and updating dirty ones, and clears the flags only
' after the commit. Export writes a subset of the fields to a stream, and the Delete overloads
' remove a single row at once.
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Database

    ' Item Definition to Hold Information
    Public Class StStockItem

        Implements INotifyPropertyChanged

        ' Variables to hold field values
        Private m_intItemID As Integer
        ''' <summary>
        ''' Links the item to a stocktake; it is saved and loaded but not written by Export.
        ''' </summary>
        Private m_gStocktakeID As Guid
        Private m_strCode As String
        Private m_strDescription As String
        Private m_decPrice As Decimal
        Private m_blnIsPromotion As Boolean
        ''' <summary>
        ''' Saved and loaded like the other columns, but Export leaves it out.
        ''' </summary>
        Private m_intFreezeQuantity As Integer

        ' Store if Record is New
        Private m_blnIsNew As Boolean
        ''' <summary>
        ''' True from either constructor until Load reads the item or a Save commits; Save inserts
        ''' new items regardless of IsDirty.
        ''' </summary>
        Public ReadOnly Property IsNew As Boolean
            Get
                Return m_blnIsNew
            End Get
        End Property

        ' Store the Dirty Flag (indicates unsaved changes)
        Private m_blnIsDirty As Boolean
        ''' <summary>
        ''' Set only by a setter that changes a value; cleared by Load and by a committed Save.
        ''' </summary>
        Public ReadOnly Property IsDirty As Boolean
            Get
                Return m_blnIsDirty
            End Get
        End Property

#Region " Properties "

        ' Declare property ItemID
        Public Property ItemID As Integer
            Get
                Return m_intItemID
            End Get
            Set(value As Integer)
                ' Save's UPDATE finds the row by m_intItemID, so changing ItemID on a loaded item
                ' makes the next update target the row with the new key.
                If Object.Equals(m_intItemID, value) = False Then
                    m_intItemID = value
                    m_blnIsDirty = True
                    NotifyChanged("ItemID")
                End If
            End Set
        End Property

        ' Declare property StocktakeID
        Public Property StocktakeID As Guid
            Get
                Return m_gStocktakeID
            End Get
            Set(value As Guid)
                ' Guids compare by value through Object.Equals, so assigning an equal Guid built
                ' elsewhere is no change.
                If Object.Equals(m_gStocktakeID, value) = False Then
                    m_gStocktakeID = value
                    m_blnIsDirty = True
                    NotifyChanged("StocktakeID")
                End If
            End Set
        End Property

        ' Declare property Code
        Public Property Code As String
            Get
                Return m_strCode
            End Get
            Set(value As String)
                ' Nothing over Nothing is no change, but an empty string over Nothing differs
                ' under Object.Equals and marks the item dirty.
                If Object.Equals(m_strCode, value) = False Then
                    m_strCode = value
                    m_blnIsDirty = True
                    NotifyChanged("Code")
                End If
            End Set
        End Property

        ' Declare property Description
        Public Property Description As String
            Get
                Return m_strDescription
            End Get
            Set(value As String)
                If Object.Equals(m_strDescription, value) = False Then
                    m_strDescription = value
                    m_blnIsDirty = True
                    NotifyChanged("Description")
                End If
            End Set
        End Property

        ' Declare property Price
        Public Property Price As Decimal
            Get
                Return m_decPrice
            End Get
            Set(value As Decimal)
                ' Decimal equality compares numeric value, so assigning 1.50 over 1.5 leaves
                ' IsDirty and the event untouched even though the scale differs.
                If Object.Equals(m_decPrice, value) = False Then
                    m_decPrice = value
                    m_blnIsDirty = True
                    NotifyChanged("Price")
                End If
            End Set
        End Property

        ' Declare property IsPromotion
        Public Property IsPromotion As Boolean
            Get
                Return m_blnIsPromotion
            End Get
            Set(value As Boolean)
                ' A Boolean flip from False to True or back always counts as a change.
                If Object.Equals(m_blnIsPromotion, value) = False Then
                    m_blnIsPromotion = value
                    m_blnIsDirty = True
                    NotifyChanged("IsPromotion")
                End If
            End Set
        End Property

        ' Declare property FreezeQuantity
        Public Property FreezeQuantity As Integer
            Get
                Return m_intFreezeQuantity
            End Get
            Set(value As Integer)
                If Object.Equals(m_intFreezeQuantity, value) = False Then
                    m_intFreezeQuantity = value
                    m_blnIsDirty = True
                    NotifyChanged("FreezeQuantity")
                End If
            End Set
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Used by Load and for blank items; a blank item has ItemID 0, an empty Guid and Nothing
        ''' strings until set.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Initialize Variables
            m_blnIsNew = True

        End Sub

        ''' <summary>
        ''' Fields are set directly, so no PropertyChanged fires and IsDirty stays False; the item
        ''' is new, so Save inserts it and overwrites intItemID with the database key.
        ''' </summary>
        Public Sub New(intItemID As Integer, gStocktakeID As Guid, strCode As String, strDescription As String, decPrice As Decimal, blnIsPromotion As Boolean, intFreezeQuantity As Integer)
            MyBase.new()

            ' Initialize Variables
            m_intItemID = intItemID
            m_gStocktakeID = gStocktakeID
            m_strCode = strCode
            m_strDescription = strDescription
            m_decPrice = decPrice
            m_blnIsPromotion = blnIsPromotion
            m_intFreezeQuantity = intFreezeQuantity
            m_blnIsNew = True

        End Sub

#End Region

        ''' <summary>
        ''' Writes ItemID, Code, Description, Price and IsPromotion in that order; StocktakeID and
        ''' FreezeQuantity are not written, so a reader of this stream gets only these five values,
        ''' in this order.
        ''' </summary>
        Public Sub Export(sStream As IO.Stream)

            sStream.WriteInteger(m_intItemID)
            sStream.WriteString(m_strCode)
            sStream.WriteString(m_strDescription)
            sStream.WriteDecimal(m_decPrice)
            sStream.WriteBoolean(m_blnIsPromotion)

        End Sub

        ''' <summary>
        ''' Copies all seven values through the setters, so only those that differ mark this item
        ''' dirty and raise PropertyChanged; IsNew is left unchanged, and copying ItemID points a
        ''' later update at the source's row.
        ''' </summary>
        Public Sub CopyFrom(siStockItem As StStockItem)

            ItemID = siStockItem.m_intItemID
            StocktakeID = siStockItem.m_gStocktakeID
            Code = siStockItem.m_strCode
            Description = siStockItem.m_strDescription
            Price = siStockItem.m_decPrice
            IsPromotion = siStockItem.m_blnIsPromotion
            FreezeQuantity = siStockItem.m_intFreezeQuantity

        End Sub

#Region " Property Changed Handler "

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Called by each setter after the field is stored, so handlers see the new value.
        ''' </summary>
        Private Sub NotifyChanged(strPropertyName As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))

        End Sub

#End Region

#Region " Record Handlers "

        ''' <summary>
        ''' Opens a connection of its own from Settings.ConnectionString for the load; the Using
        ''' block disposes it even on failure.
        ''' </summary>
        Public Shared Function Load() As RecordBindingList(Of StStockItem)

            ' Create Database Connection
            Using scConnection As New SqlConnection(Settings.ConnectionString)

                ' Open Database Connection
                scConnection.Open()

                ' Load Details
                Load = Load(scConnection)

                ' Close Database Connection
                scConnection.Close()

            End Using

        End Function

        ''' <summary>
        ''' scConnection must already be open; every row of stStockItems is read, unfiltered and
        ''' unordered, into a new list.
        ''' </summary>
        Public Shared Function Load(scConnection As SqlConnection) As RecordBindingList(Of StStockItem)

            ' Initialize Variables
            Load = New RecordBindingList(Of StStockItem)

            ' Create Command
            Using scCommand As New SqlCommand("SELECT [ItemID], [StocktakeID], [Code], [Description], [Price], [IsPromotion], [FreezeQuantity] FROM [stStockItems]", scConnection)

                ' Retrieve Information
                Using srReader As SqlDataReader = scCommand.ExecuteReader

                    ' Loop through Records
                    While srReader.Read

                        ' Filled directly below instead of through the properties, so loading
                        ' raises no events and leaves the item clean.
                        Dim siStockItem As New StStockItem

                        ' Assign Values
                        siStockItem.m_intItemID = CInt(srReader(0))
                        ' Columns are read by ordinal and converted with CInt, CType, CStr, CDec
                        ' and CBool, so the indices 0 to 6 must keep following the column order of
                        ' the SELECT.
                        siStockItem.m_gStocktakeID = CType(srReader(1), Guid)
                        siStockItem.m_strCode = CStr(srReader(2))
                        siStockItem.m_strDescription = CStr(srReader(3))
                        siStockItem.m_decPrice = CDec(srReader(4))
                        siStockItem.m_blnIsPromotion = CBool(srReader(5))
                        ' The item is marked as not new only after all seven values are read, so a
                        ' failed conversion stops the load before the item is added.
                        siStockItem.m_intFreezeQuantity = CInt(srReader(6))

                        ' Mark as Not New & Not Dirty
                        siStockItem.m_blnIsNew = False
                        siStockItem.m_blnIsDirty = False

                        ' Add to list
                        Load.Add(siStockItem)

                    End While

                    ' Close Reader
                    srReader.Close()

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Wraps the real Save in a private connection that is opened here and disposed even when
        ''' the save throws.
        ''' </summary>
        Public Shared Sub Save(rblRecords As RecordBindingList(Of StStockItem))

            ' Create Database Connection
            Using scConnection As New SqlConnection(Settings.ConnectionString)

                ' Open Database Connection
                scConnection.Open()

                ' Save Details
                Save(rblRecords, scConnection)

                ' Close Database Connection
                scConnection.Close()

            End Using

        End Sub

        ''' <summary>
        ''' Begins its own transaction on the open connection and runs deletes for RemovedItems
        ''' before any insert or update. Each listed item is then inserted if new, updated if not
        ''' new but dirty, and skipped otherwise. Example: an item made with New(0, g, "C1", "Tea",
        ''' 2.5D, False, 0) is inserted and its ItemID becomes the identity returned, say 17; a
        ''' loaded item whose Price changed is updated in place.
        ''' </summary>
        Public Shared Sub Save(rblRecords As RecordBindingList(Of StStockItem), scConnection As SqlConnection)

            ' Create Transaction
            Using scTransaction As SqlTransaction = scConnection.BeginTransaction

                ' Are there any records to be deleted?
                If rblRecords.RemovedItems.Count > 0 Then

                    ' Create Command
                    Using scCommand As New SqlCommand("DELETE FROM [stStockItems] WHERE [ItemID] = @ItemID", scConnection, scTransaction)

                        ' Pre-Declare Parameters
                        scCommand.Parameters.Add("@ItemID", SqlDbType.Int)

                        ' Loop through Removed Items
                        For Each siStockItem As StStockItem In rblRecords.RemovedItems

                            ' Define Parameters
                            scCommand.Parameters("@ItemID").Value = siStockItem.m_intItemID

                            ' Execute Command
                            scCommand.ExecuteNonQuery()

                        Next

                    End Using

                End If

                ' Create Command
                Using scInsertCommand As New SqlCommand("INSERT INTO [stStockItems] ([StocktakeID], [Code], [Description], [Price], [IsPromotion], [FreezeQuantity]) VALUES (@StocktakeID, @Code, @Description, @Price, @IsPromotion, @FreezeQuantity); SELECT SCOPE_IDENTITY()", scConnection, scTransaction)

                    ' Pre-Declare Parameters
                    scInsertCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier)
                    ' The insert omits ItemID, so the database assigns the key; the parameter
                    ' types and sizes match those declared on the update command below.
                    scInsertCommand.Parameters.Add("@Code", SqlDbType.NVarChar, 20)
                    scInsertCommand.Parameters.Add("@Description", SqlDbType.NVarChar, 30)
                    ' Price goes out as Money and IsPromotion as Bit, mapping the Decimal and
                    ' Boolean fields onto those column types.
                    scInsertCommand.Parameters.Add("@Price", SqlDbType.Money)
                    scInsertCommand.Parameters.Add("@IsPromotion", SqlDbType.Bit)
                    scInsertCommand.Parameters.Add("@FreezeQuantity", SqlDbType.Int)

                    ' Create Command
                    Using scUpdateCommand As New SqlCommand("UPDATE [stStockItems] SET [StocktakeID] = @StocktakeID, [Code] = @Code, [Description] = @Description, [Price] = @Price, [IsPromotion] = @IsPromotion, [FreezeQuantity] = @FreezeQuantity WHERE [ItemID] = @ItemID", scConnection, scTransaction)

                        ' Pre-Declare Parameters
                        scUpdateCommand.Parameters.Add("@ItemID", SqlDbType.Int)
                        ' The update declares the same six value parameters plus @ItemID, which
                        ' only selects the row and is never changed by the statement.
                        scUpdateCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier)
                        scUpdateCommand.Parameters.Add("@Code", SqlDbType.NVarChar, 20)
                        scUpdateCommand.Parameters.Add("@Description", SqlDbType.NVarChar, 30)
                        scUpdateCommand.Parameters.Add("@Price", SqlDbType.Money)
                        scUpdateCommand.Parameters.Add("@IsPromotion", SqlDbType.Bit)
                        scUpdateCommand.Parameters.Add("@FreezeQuantity", SqlDbType.Int)

                        ' Loop through Records
                        For Each siStockItem As StStockItem In rblRecords

                            ' Is this a new record?
                            If siStockItem.m_blnIsNew Then

                                ' Assign Parameters
                                scInsertCommand.Parameters("@StocktakeID").Value = siStockItem.m_gStocktakeID
                                ' Every column value is sent on insert, whether or not the
                                ' matching property was ever set, so a blank item sends
                                ' ItemID-less defaults such as an empty Guid.
                                scInsertCommand.Parameters("@Code").Value = siStockItem.m_strCode
                                scInsertCommand.Parameters("@Description").Value = siStockItem.m_strDescription
                                scInsertCommand.Parameters("@Price").Value = siStockItem.m_decPrice
                                scInsertCommand.Parameters("@IsPromotion").Value = siStockItem.m_blnIsPromotion
                                scInsertCommand.Parameters("@FreezeQuantity").Value = siStockItem.m_intFreezeQuantity

                                ' Execute Command and Retrieve Primary Key
                                siStockItem.m_intItemID = CInt(scInsertCommand.ExecuteScalar)

                            ElseIf siStockItem.m_blnIsDirty Then

                                ' Assign Parameters
                                scUpdateCommand.Parameters("@ItemID").Value = siStockItem.m_intItemID
                                ' All six columns are rewritten even when only one property
                                ' changed, since the dirty flag does not record which field moved.
                                scUpdateCommand.Parameters("@StocktakeID").Value = siStockItem.m_gStocktakeID
                                scUpdateCommand.Parameters("@Code").Value = siStockItem.m_strCode
                                scUpdateCommand.Parameters("@Description").Value = siStockItem.m_strDescription
                                scUpdateCommand.Parameters("@Price").Value = siStockItem.m_decPrice
                                scUpdateCommand.Parameters("@IsPromotion").Value = siStockItem.m_blnIsPromotion
                                scUpdateCommand.Parameters("@FreezeQuantity").Value = siStockItem.m_intFreezeQuantity

                                ' Execute Command
                                scUpdateCommand.ExecuteNonQuery()

                            End If

                        Next

                    End Using

                End Using

                ' Commit Transaction
                scTransaction.Commit()

                ' Clear Removed Items and flags only once committed: after a rollback an item
                ' stays new, and the next Save inserts it again and takes its new key.
                rblRecords.RemovedItems.Clear()
                ' Runs after Commit, so every item still in the list, changed or not, ends up
                ' clean and not new; removed items are no longer tracked once RemovedItems is
                ' cleared.
                For Each siStockItem As StStockItem In rblRecords
                    siStockItem.m_blnIsNew = False
                    siStockItem.m_blnIsDirty = False
                Next

            End Using

        End Sub

        ''' <summary>
        ''' Deletes the item's row immediately by m_intItemID, outside any transaction and without
        ''' touching a list or its RemovedItems; the connection must already be open.
        ''' </summary>
        Public Shared Sub Delete(siStockItem As StStockItem, scConnection As SqlConnection)

            Using scCommand As New SqlCommand("DELETE FROM [stStockItems] WHERE [ItemID] = @ItemID", scConnection)

                scCommand.Parameters.Add("@ItemID", SqlDbType.Int).Value = siStockItem.m_intItemID
                scCommand.ExecuteNonQuery()

            End Using

        End Sub

        ''' <summary>
        ''' Same immediate delete keyed by a bare ItemID; an ItemID with no matching row deletes
        ''' nothing and raises no error.
        ''' </summary>
        Public Shared Sub Delete(intItemID As Integer, scConnection As SqlConnection)

            Using scCommand As New SqlCommand("DELETE FROM [stStockItems] WHERE [ItemID] = @ItemID", scConnection)

                scCommand.Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
                scCommand.ExecuteNonQuery()

            End Using

        End Sub

#End Region

    End Class

End Namespace
