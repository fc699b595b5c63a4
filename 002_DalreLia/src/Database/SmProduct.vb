' Holds one product row from the smProducts table, tracking whether it is new or edited and
' raising PropertyChanged when a value really changes. Load builds a RecordBindingList of clean
' records by filling fields directly, and edits made through the properties or CopyFrom mark
' records dirty. Save then writes deletions from the list's RemovedItems, inserts for new records
' and updates for dirty ones in one transaction before resetting the flags. Export writes a record
' to a stream as fixed fields followed by a flag byte, then only the optional fields that byte
' announces.
Imports System.Data.SqlClient
Imports System.IO
Imports System.ComponentModel

Namespace Database

    Public Class SmProduct
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private m_strProductCode As String
        Private m_strDescription As String
        Private m_decStandardPrice As Decimal
        ''' <summary>
        ''' Nothing means no current price; Export then omits it and Save stores NULL.
        ''' </summary>
        Private m_decCurrentPrice As Decimal? = Nothing
        Private m_strCondition As String
        Private m_strPriceFlag As String
        Private m_dtPromoEndDate As Date? = Nothing
        ''' <summary>
        ''' Unlike Condition and PriceFlag, only Nothing counts as absent here; an empty string is
        ''' still exported and stored as text.
        ''' </summary>
        Private m_strInfoFlags As String
        ''' <summary>
        ''' True until the record has been loaded from or saved to the database; Save inserts such
        ''' records instead of updating them.
        ''' </summary>
        Private m_blnIsNew As Boolean
        ''' <summary>
        ''' Set by any property setter that changes a value, including those CopyFrom calls; Save
        ''' updates only records that are dirty and not new.
        ''' </summary>
        Private m_blnIsDirty As Boolean

        Public Property ProductCode As String
            Get
                Return m_strProductCode
            End Get
            Set(value As String)
                ' Object.Equals compares the old and new values, so assigning the same value
                ' leaves the record clean and raises no event; the other setters follow the same
                ' pattern.
                If Not Object.Equals(m_strProductCode, value) Then
                    m_strProductCode = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(ProductCode))
                End If
            End Set
        End Property

        Public Property Description As String
            Get
                Return m_strDescription
            End Get
            Set(value As String)
                If Not Object.Equals(m_strDescription, value) Then
                    m_strDescription = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(Description))
                End If
            End Set
        End Property

        Public Property StandardPrice As Decimal
            Get
                Return m_decStandardPrice
            End Get
            Set(value As Decimal)
                If Not Object.Equals(m_decStandardPrice, value) Then
                    m_decStandardPrice = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(StandardPrice))
                End If
            End Set
        End Property

        Public Property CurrentPrice As Decimal?
            Get
                Return m_decCurrentPrice
            End Get
            Set(value As Decimal?)
                ' For the nullable properties, Object.Equals treats Nothing and Nothing as equal,
                ' so clearing an already empty value changes nothing.
                If Not Object.Equals(m_decCurrentPrice, value) Then
                    m_decCurrentPrice = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(CurrentPrice))
                End If
            End Set
        End Property

        Public Property Condition As String
            Get
                Return m_strCondition
            End Get
            Set(value As String)
                If Not Object.Equals(m_strCondition, value) Then
                    m_strCondition = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(Condition))
                End If
            End Set
        End Property

        Public Property PriceFlag As String
            Get
                Return m_strPriceFlag
            End Get
            Set(value As String)
                If Not Object.Equals(m_strPriceFlag, value) Then
                    m_strPriceFlag = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(PriceFlag))
                End If
            End Set
        End Property

        Public Property PromoEndDate As Date?
            Get
                Return m_dtPromoEndDate
            End Get
            Set(value As Date?)
                If Not Object.Equals(m_dtPromoEndDate, value) Then
                    m_dtPromoEndDate = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(PromoEndDate))
                End If
            End Set
        End Property

        Public Property InfoFlags As String
            Get
                Return m_strInfoFlags
            End Get
            Set(value As String)
                If Not Object.Equals(m_strInfoFlags, value) Then
                    m_strInfoFlags = value
                    m_blnIsDirty = True
                    NotifyChanged(NameOf(InfoFlags))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Records made here start as new so that Save inserts them; fields stay at their defaults
        ''' until the properties are set.
        ''' </summary>
        Public Sub New()
            m_blnIsNew = True
        End Sub

        ''' <summary>
        ''' Fills the fields directly, bypassing the setters, so no PropertyChanged is raised; the
        ''' record is new and is inserted by the next Save.
        ''' </summary>
        Public Sub New(strProductCode As String, strDescription As String, decStandardPrice As Decimal, decCurrentPrice As Decimal?, strCondition As String, strPriceFlag As String, dtPromoEndDate As Date?, strInfoFlags As String)
            m_strProductCode = strProductCode
            m_strDescription = strDescription
            m_decStandardPrice = decStandardPrice
            m_strCondition = strCondition
            m_strPriceFlag = strPriceFlag
            m_decCurrentPrice = decCurrentPrice
            m_dtPromoEndDate = dtPromoEndDate
            m_strInfoFlags = strInfoFlags
            m_blnIsNew = True
        End Sub

        ''' <summary>
        ''' Writes product code, description and standard price, then a flag byte, then each
        ''' optional value whose bit is set, in bit order: condition 1, price flag 2, current price
        ''' 4, promo end date 8, info flags 16. A reader must follow the same order. For example,
        ''' Condition A and CurrentPrice 9.99 with nothing else give flag byte 05, followed by the
        ''' character A and the decimal 9.99.
        ''' </summary>
        Public Sub Export(sStream As Stream, blnIncludeInfoFlags As Boolean)
            Dim bytFlags As Byte
            If Not String.IsNullOrEmpty(m_strCondition) Then bytFlags = CByte(bytFlags Or &H1)
            If Not String.IsNullOrEmpty(m_strPriceFlag) Then bytFlags = CByte(bytFlags Or &H2)
            If m_decCurrentPrice.HasValue Then bytFlags = CByte(bytFlags Or &H4)
            If m_dtPromoEndDate.HasValue Then bytFlags = CByte(bytFlags Or &H8)
            ' Info flags need both a non-Nothing value and blnIncludeInfoFlags, so an empty string
            ' is exported with bit 16 set while Nothing is not.
            If m_strInfoFlags IsNot Nothing Then
                If blnIncludeInfoFlags Then bytFlags = CByte(bytFlags Or &H10)
            End If

            sStream.WriteString(m_strProductCode)
            sStream.WriteString(m_strDescription)
            sStream.WriteDecimal(m_decStandardPrice)
            sStream.WriteByte(bytFlags)
            ' Only the first character of Condition and PriceFlag is written, matching their
            ' one-character database parameters.
            If Not String.IsNullOrEmpty(m_strCondition) Then sStream.WriteChar(m_strCondition(0))
            If Not String.IsNullOrEmpty(m_strPriceFlag) Then sStream.WriteChar(m_strPriceFlag(0))
            If m_decCurrentPrice.HasValue Then sStream.WriteDecimal(m_decCurrentPrice.Value)
            If m_dtPromoEndDate.HasValue Then sStream.WriteDateTime(m_dtPromoEndDate.Value)
            If m_strInfoFlags IsNot Nothing Then
                If blnIncludeInfoFlags Then sStream.WriteString(m_strInfoFlags)
            End If
        End Sub

        ''' <summary>
        ''' Copies every value except ProductCode through the property setters, so only values that
        ''' actually differ mark this record dirty and raise PropertyChanged, and the record keeps
        ''' its own key.
        ''' </summary>
        Public Sub CopyFrom(spProduct As SmProduct)
            Description = spProduct.Description
            StandardPrice = spProduct.StandardPrice
            CurrentPrice = spProduct.CurrentPrice
            Condition = spProduct.Condition
            PriceFlag = spProduct.PriceFlag
            PromoEndDate = spProduct.PromoEndDate
            InfoFlags = spProduct.InfoFlags
        End Sub

        ''' <summary>
        ''' Raised only from setters after a real change, never from Load or the constructors, which
        ''' assign fields directly.
        ''' </summary>
        Private Sub NotifyChanged(strPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End Sub

        ''' <summary>
        ''' Opens and closes its own connection around the connection-taking Load.
        ''' </summary>
        Public Shared Function Load() As RecordBindingList(Of SmProduct)
            Using scConnection As New SqlConnection(Settings.ConnectionString)
                scConnection.Open()

                Load = Load(scConnection)

                scConnection.Close()
            End Using
        End Function

        ''' <summary>
        ''' Reads every row into clean records by setting fields directly, so no events fire and the
        ''' flags end as neither new nor dirty. The connection must already be open.
        ''' </summary>
        Public Shared Function Load(scConnection As SqlConnection) As RecordBindingList(Of SmProduct)
            Dim rblRecords As New RecordBindingList(Of SmProduct)
            Dim scCommand As New SqlCommand("SELECT [ProductCode], [Description], [Price], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags] FROM [smProducts]", scConnection)
            Dim sdrReader As SqlDataReader
            Dim pRecord As SmProduct

            Using scCommand
                sdrReader = scCommand.ExecuteReader

                Using sdrReader
                    While sdrReader.Read
                        pRecord = New SmProduct
                        pRecord.m_strProductCode = sdrReader.GetString(0)
                        pRecord.m_strDescription = sdrReader.GetString(1)
                        pRecord.m_decStandardPrice = sdrReader.GetDecimal(2)
                        ' NULL Condition and PriceFlag become empty strings, which Save turns back
                        ' into NULL, while a NULL InfoFlags stays Nothing so Export and Save keep
                        ' treating it as absent.
                        pRecord.m_strCondition = If(sdrReader.IsDBNull(3), String.Empty, sdrReader.GetString(3))
                        pRecord.m_strPriceFlag = If(sdrReader.IsDBNull(4), String.Empty, sdrReader.GetString(4))
                        pRecord.m_decCurrentPrice = If(sdrReader.IsDBNull(5), New Decimal?, sdrReader.GetDecimal(5))
                        pRecord.m_dtPromoEndDate = If(sdrReader.IsDBNull(6), New Date?, sdrReader.GetDateTime(6))
                        pRecord.m_strInfoFlags = If(sdrReader.IsDBNull(7), Nothing, sdrReader.GetString(7))
                        pRecord.m_blnIsNew = False
                        pRecord.m_blnIsDirty = False
                        rblRecords.Add(pRecord)
                    End While

                    sdrReader.Close()
                End Using
            End Using

            Return rblRecords
        End Function

        Public Shared Sub Save(rblRecords As RecordBindingList(Of SmProduct))
            Using scConnection As New SqlConnection(Settings.ConnectionString)
                scConnection.Open()

                Save(rblRecords, scConnection)

                scConnection.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Requires an open connection. All deletes, inserts and updates run in one transaction,
        ''' and records that are neither new nor dirty send nothing.
        ''' </summary>
        Public Shared Sub Save(rblRecords As RecordBindingList(Of SmProduct), scConnection As SqlConnection)
            Dim stTransaction As SqlTransaction = scConnection.BeginTransaction

            ' If any command throws, Commit is never reached and disposing the transaction at the
            ' end of this Using rolls the work back, leaving the flags and RemovedItems unchanged.
            Using stTransaction
                ' Deletes run before inserts, so if a product was removed and a new one with the
                ' same code added, the old row is gone before the new one is inserted.
                If rblRecords.RemovedItems.Count > 0 Then
                    Using scCommand As New SqlCommand("DELETE FROM [smProducts] WHERE [ProductCode] = @ProductCode", scConnection, stTransaction)
                        scCommand.Parameters.Add("@ProductCode", SqlDbType.VarChar, 50)

                        For Each pProduct In rblRecords.RemovedItems
                            scCommand.Parameters("@ProductCode").Value = pProduct.m_strProductCode
                            scCommand.ExecuteNonQuery()
                        Next
                    End Using
                End If

                ' The insert and update commands are built once and reused for every record, with
                ' only their parameter values changing per row.
                Using scCommandInsert As New SqlCommand("INSERT INTO [smProducts] ([ProductCode], [Description], [Price], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags]) VALUES (@ProductCode, @Description, @Price, @Condition, @PriceFlag, @CurrentPrice, @PromoEndDate, @InfoFlags)", scConnection, stTransaction)
                    scCommandInsert.Parameters.Add("@ProductCode", SqlDbType.VarChar, 6)
                    scCommandInsert.Parameters.Add("@Description", SqlDbType.NVarChar, 30)
                    scCommandInsert.Parameters.Add("@Price", SqlDbType.Decimal)
                    scCommandInsert.Parameters.Add("@Condition", SqlDbType.Char, 1)
                    scCommandInsert.Parameters.Add("@PriceFlag", SqlDbType.Char, 1)
                    scCommandInsert.Parameters.Add("@CurrentPrice", SqlDbType.Decimal)
                    scCommandInsert.Parameters.Add("@PromoEndDate", SqlDbType.DateTime)
                    scCommandInsert.Parameters.Add("@InfoFlags", SqlDbType.NVarChar, 20)

                    Using scCommandUpdate As New SqlCommand("UPDATE [smProducts] SET [Description] = @Description, [Price] = @Price, [Condition] = @Condition, [PriceFlag] = @PriceFlag, [CurrentPrice] = @CurrentPrice, [PromoEndDate] = @PromoEndDate, [InfoFlags] = @InfoFlags WHERE [ProductCode] = @ProductCode", scConnection, stTransaction)
                        scCommandUpdate.Parameters.Add("@ProductCode", SqlDbType.VarChar, 6)
                        scCommandUpdate.Parameters.Add("@Description", SqlDbType.NVarChar, 30)
                        scCommandUpdate.Parameters.Add("@Price", SqlDbType.Decimal)
                        scCommandUpdate.Parameters.Add("@Condition", SqlDbType.Char, 1)
                        scCommandUpdate.Parameters.Add("@PriceFlag", SqlDbType.Char, 1)
                        scCommandUpdate.Parameters.Add("@CurrentPrice", SqlDbType.Decimal)
                        scCommandUpdate.Parameters.Add("@PromoEndDate", SqlDbType.DateTime)
                        scCommandUpdate.Parameters.Add("@InfoFlags", SqlDbType.NVarChar, 20)

                        For Each pProduct In rblRecords
                            ' New takes priority over dirty: a record added and then edited is
                            ' inserted once with its current values.
                            If pProduct.m_blnIsNew Then
                                scCommandInsert.Parameters("@ProductCode").Value = pProduct.m_strProductCode
                                scCommandInsert.Parameters("@Description").Value = pProduct.m_strDescription
                                scCommandInsert.Parameters("@Price").Value = pProduct.m_decStandardPrice
                                ' Condition and PriceFlag are stored as NULL when empty or
                                ' Nothing, while InfoFlags becomes NULL only when Nothing, because
                                ' the two-argument If yields DBNull.Value only for a Nothing first
                                ' argument.
                                scCommandInsert.Parameters("@Condition").Value = If(Not String.IsNullOrEmpty(pProduct.m_strCondition), CObj(pProduct.m_strCondition), DBNull.Value)
                                scCommandInsert.Parameters("@PriceFlag").Value = If(Not String.IsNullOrEmpty(pProduct.m_strPriceFlag), CObj(pProduct.m_strPriceFlag), DBNull.Value)
                                scCommandInsert.Parameters("@CurrentPrice").Value = If(pProduct.m_decCurrentPrice.HasValue, CObj(pProduct.m_decCurrentPrice.Value), DBNull.Value)
                                scCommandInsert.Parameters("@PromoEndDate").Value = If(pProduct.m_dtPromoEndDate.HasValue, CObj(pProduct.m_dtPromoEndDate.Value), DBNull.Value)
                                scCommandInsert.Parameters("@InfoFlags").Value = If(CObj(pProduct.m_strInfoFlags), DBNull.Value)
                                scCommandInsert.ExecuteNonQuery()
                            ElseIf pProduct.m_blnIsDirty Then
                                scCommandUpdate.Parameters("@ProductCode").Value = pProduct.m_strProductCode
                                scCommandUpdate.Parameters("@Description").Value = pProduct.m_strDescription
                                scCommandUpdate.Parameters("@Price").Value = pProduct.m_decStandardPrice
                                scCommandUpdate.Parameters("@Condition").Value = If(Not String.IsNullOrEmpty(pProduct.m_strCondition), CObj(pProduct.m_strCondition), DBNull.Value)
                                scCommandUpdate.Parameters("@PriceFlag").Value = If(Not String.IsNullOrEmpty(pProduct.m_strPriceFlag), CObj(pProduct.m_strPriceFlag), DBNull.Value)
                                scCommandUpdate.Parameters("@CurrentPrice").Value = If(pProduct.m_decCurrentPrice.HasValue, CObj(pProduct.m_decCurrentPrice.Value), DBNull.Value)
                                scCommandUpdate.Parameters("@PromoEndDate").Value = If(pProduct.m_dtPromoEndDate.HasValue, CObj(pProduct.m_dtPromoEndDate.Value), DBNull.Value)
                                scCommandUpdate.Parameters("@InfoFlags").Value = If(CObj(pProduct.m_strInfoFlags), DBNull.Value)
                                scCommandUpdate.ExecuteNonQuery()
                            End If
                        Next
                    End Using
                End Using

                stTransaction.Commit()

                ' Cleared only once committed: after a rollback the next Save sends them again.
                rblRecords.RemovedItems.Clear()
                ' Every record in the list is now clean and no longer new, so the next Save sends
                ' only later edits.
                For Each pProduct In rblRecords
                    pProduct.m_blnIsNew = False
                    pProduct.m_blnIsDirty = False
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Deletes one row at once on the given open connection, outside any Save transaction and
        ''' without touching the list's RemovedItems.
        ''' </summary>
        Public Shared Sub Delete(pProduct As SmProduct, scConnection As SqlConnection)
            Using scCommand As New SqlCommand("DELETE FROM [smProducts] WHERE [ProductCode] = @ProductCode", scConnection)
                scCommand.Parameters.Add("@ProductCode", SqlDbType.VarChar).Value = pProduct.m_strProductCode
                scCommand.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Same immediate delete, keyed by a code alone when no SmProduct instance is at hand.
        ''' </summary>
        Public Shared Sub Delete(strProductCode As String, scConnection As SqlConnection)
            Using scCommand As New SqlCommand("DELETE FROM [smProducts] WHERE [ProductCode] = @ProductCode", scConnection)
                scCommand.Parameters.Add("@ProductCode", SqlDbType.VarChar).Value = strProductCode
                scCommand.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
