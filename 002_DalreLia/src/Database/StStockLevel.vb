' Represents one stock-level row of the stStockLevels SQL Server table, with change tracking that
' drives how it is persisted. Property setters mark a record dirty and raise PropertyChanged. Load
' builds clean records from the table into a RecordBindingList. Save replays that list in one
' transaction: it first deletes the list's RemovedItems, then inserts records flagged new and
' updates dirty ones, and clears the flags only after commit. Import reads a single record from a
' stream, and the Delete overloads remove one row directly by its LevelID.
Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Database

   ''' <summary>
   ''' Two private flags decide what Save sends for each record: m_blnIsNew selects an INSERT, and
   ''' m_blnIsDirty selects an UPDATE.
   ''' </summary>
   Public Class StStockLevel
      Implements INotifyPropertyChanged
      ''' <summary>
      ''' Raised only by the property setters, and only when the stored value actually changes; the
      ''' constructors, Load and Import write fields directly and raise nothing.
      ''' </summary>
      Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region " Properties "
      Private m_gLevelID As Guid
      Private m_strUser As String
      Private m_intItemID As Integer
      Private m_strLocation As String
      Private m_dtTimestamp As Date
      Private m_intCount As Integer
      Private m_blnIsAdjustment As Boolean
      ''' <summary>
      ''' Both constructors set this True. Load and a committed Save set it False. While it is True,
      ''' Save inserts the record whatever the dirty flag says.
      ''' </summary>
      Private m_blnIsNew As Boolean
      ''' <summary>
      ''' Set by any setter that changes a value. Save issues an UPDATE only for records that are
      ''' dirty and not new.
      ''' </summary>
      Private m_blnIsDirty As Boolean

      ''' <summary>
      ''' Save's UPDATE and DELETE match rows by LevelID, so after this changes on a loaded record
      ''' they address the row with the new key, not the row it was read from.
      ''' </summary>
      Public Property LevelID() As Guid
         Get
            Return Me.m_gLevelID
         End Get
         Set(Value As Guid)
            ' Object.Equals compares values, so writing the same value again changes nothing. For
            ' strings, Nothing and "" count as different, so setting "" on a Nothing User marks
            ' the record dirty.
            If Not Object.Equals(Me.m_gLevelID, Value) Then
               Me.m_gLevelID = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("LevelID")
            End If
         End Set
      End Property

      ''' <summary>
      ''' Saved as NVarChar(20).
      ''' </summary>
      Public Property User() As String
         Get
            Return Me.m_strUser
         End Get
         Set(Value As String)
            If Not Object.Equals(Me.m_strUser, Value) Then
               Me.m_strUser = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("User")
            End If
         End Set
      End Property

      Public Property ItemID() As Integer
         Get
            Return Me.m_intItemID
         End Get
         Set(Value As Integer)
            If Not Object.Equals(Me.m_intItemID, Value) Then
               Me.m_intItemID = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("ItemID")
            End If
         End Set
      End Property

      ''' <summary>
      ''' Saved as NVarChar(3).
      ''' </summary>
      Public Property Location() As String
         Get
            Return Me.m_strLocation
         End Get
         Set(Value As String)
            If Not Object.Equals(Me.m_strLocation, Value) Then
               Me.m_strLocation = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("Location")
            End If
         End Set
      End Property

      ''' <summary>
      ''' Saved as SqlDbType.DateTime, whose range starts far above Date's default, so a new record
      ''' needs a Timestamp before Save.
      ''' </summary>
      Public Property Timestamp() As Date
         Get
            Return Me.m_dtTimestamp
         End Get
         Set(Value As Date)
            If Not Object.Equals(Me.m_dtTimestamp, Value) Then
               Me.m_dtTimestamp = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("Timestamp")
            End If
         End Set
      End Property

      Public Property Count() As Integer
         Get
            Return Me.m_intCount
         End Get
         Set(Value As Integer)
            If Not Object.Equals(Me.m_intCount, Value) Then
               Me.m_intCount = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("Count")
            End If
         End Set
      End Property

      Public Property IsAdjustment() As Boolean
         Get
            Return Me.m_blnIsAdjustment
         End Get
         Set(Value As Boolean)
            If Not Object.Equals(Me.m_blnIsAdjustment, Value) Then
               Me.m_blnIsAdjustment = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("IsAdjustment")
            End If
         End Set
      End Property

#End Region
#Region " Constructors "

      ''' <summary>
      ''' A fresh GUID becomes the key, and IsNew makes the next Save insert the record; every other
      ''' field keeps its type default.
      ''' </summary>
      Sub New()

         Me.m_gLevelID = Guid.NewGuid
         Me.m_blnIsNew = True

      End Sub

      ''' <summary>
      ''' Fields are assigned directly, so no PropertyChanged is raised and the dirty flag stays
      ''' False; the record is still inserted on Save because IsNew is True.
      ''' </summary>
      Sub New(gLevelID As Guid, strUser As String, intItemID As Integer, strLocation As String, dtTimestamp As Date, intCount As Integer, blnIsAdjustment As Boolean)

         Me.m_gLevelID = gLevelID
         Me.m_strUser = strUser
         Me.m_intItemID = intItemID
         Me.m_strLocation = strLocation
         Me.m_dtTimestamp = dtTimestamp
         Me.m_intCount = intCount
         Me.m_blnIsAdjustment = blnIsAdjustment
         Me.m_blnIsNew = True

      End Sub

#End Region
#Region " Events "

      ''' <summary>
      ''' Called after the field has been assigned, so handlers reading the property see the new
      ''' value.
      ''' </summary>
      Private Sub NotifyChanged(strPropertyName As String)

         RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))

      End Sub

#End Region
#Region " Import "

      ''' <summary>
      ''' Fields are read in a fixed stream order that differs from the column order: key, user,
      ''' item, location, count, then timestamp. IsAdjustment is not read and stays False.
      ''' </summary>
      Public Shared Function Import(sStream As System.IO.Stream) As StStockLevel

         Dim slStockLevel As New StStockLevel
         slStockLevel.m_gLevelID = sStream.ReadGuid
         slStockLevel.m_strUser = sStream.ReadString
         slStockLevel.m_intItemID = sStream.ReadInteger
         ' The location arrives as an integer and is stored as its decimal text, for example 12
         ' becomes "12".
         slStockLevel.m_strLocation = CStr(sStream.ReadInteger)
         slStockLevel.m_intCount = sStream.ReadInteger
         slStockLevel.m_dtTimestamp = sStream.ReadDateTime

         ' IsNew is still True from the parameterless constructor, so saving an imported record
         ' inserts it.
         Return slStockLevel

      End Function

#End Region
#Region " Load "

      ''' <summary>
      ''' Opens its own connection from Settings.ConnectionString; the Using block closes it even if
      ''' the query throws.
      ''' </summary>
      Public Overloads Shared Function Load() As RecordBindingList(Of StStockLevel)

         Using scConnection As New SqlConnection(Settings.ConnectionString)

            scConnection.Open()

            Load = Load(scConnection)

            scConnection.Close()

         End Using

      End Function

      ''' <summary>
      ''' The caller must pass an open connection. The query runs without a transaction and returns
      ''' every row of the table.
      ''' </summary>
      Public Overloads Shared Function Load(scConnection As SqlConnection) As RecordBindingList(Of StStockLevel)

         Load = New RecordBindingList(Of StStockLevel)

         Dim slStockLevel As StStockLevel

         Using scCommand As New SqlCommand("SELECT [LevelID], [User], [ItemID], [Location], [Timestamp], [Count], [IsAdjustment] " & _
                                           "FROM [stStockLevels]", scConnection)

            Using drReader As SqlDataReader = scCommand.ExecuteReader

               Do While drReader.Read

                  ' The constructor's new GUID and IsNew value are overwritten below by the row's
                  ' key and by the clean state.
                  slStockLevel = New StStockLevel
                  ' Ordinals follow the SELECT column order. A NULL in any column reaches these
                  ' conversions as DBNull, and they throw.
                  slStockLevel.m_gLevelID = CType(drReader(0), Guid)
                  slStockLevel.m_strUser = CStr(drReader(1))
                  slStockLevel.m_intItemID = CInt(drReader(2))
                  slStockLevel.m_strLocation = CStr(drReader(3))
                  slStockLevel.m_dtTimestamp = CDate(drReader(4))
                  slStockLevel.m_intCount = CInt(drReader(5))
                  slStockLevel.m_blnIsAdjustment = CBool(drReader(6))
                  ' A loaded record starts clean, so Save sends nothing for it until a setter
                  ' changes a value.
                  slStockLevel.m_blnIsNew = False
                  slStockLevel.m_blnIsDirty = False

                  Load.Add(slStockLevel)

               Loop

               drReader.Close()

            End Using

         End Using

      End Function

#End Region
#Region " Save "

      ''' <summary>
      ''' Opens and owns its own connection, just as the parameterless Load does.
      ''' </summary>
      Public Overloads Shared Sub Save(rblRecords As RecordBindingList(Of StStockLevel))

         Using scConnection As New SqlConnection(Settings.ConnectionString)

            scConnection.Open()

            Save(rblRecords, scConnection)

            scConnection.Close()

         End Using

      End Sub

      ''' <summary>
      ''' If any command throws, the transaction is disposed without Commit and rolls back; the
      ''' removed items and flags are left as they were. The connection must already be open.
      ''' </summary>
      Public Overloads Shared Sub Save(rblRecords As RecordBindingList(Of StStockLevel), scConnection As SqlConnection)

         Using stTransaction As SqlTransaction = scConnection.BeginTransaction

            ' The DELETE command is built only when something was removed, and one command is
            ' reused with its key parameter replaced for each record.
            If rblRecords.RemovedItems.Count > 0 Then
               Using scCommand As New SqlCommand("DELETE FROM [stStockLevels] " & _
                                                 "WHERE [LevelID] = @LevelID", _
                                                 scConnection, stTransaction)
                  scCommand.Parameters.Add("@LevelID", SqlDbType.UniqueIdentifier)
                  For Each slStockLevel As StStockLevel In rblRecords.RemovedItems
                     scCommand.Parameters("@LevelID").Value = slStockLevel.m_gLevelID
                     scCommand.ExecuteNonQuery()
                  Next
               End Using
            End If

            ' The INSERT and UPDATE commands are built once and reused for every record, with only
            ' parameter values changing. Both are enlisted in the same transaction as the deletes.
            Using scInsertCommand As New SqlCommand("INSERT INTO [stStockLevels] ([LevelID], [User], [ItemID], [Location], [Timestamp], [Count], [IsAdjustment]) " & _
                                                    "VALUES (@LevelID, @User, @ItemID, @Location, @Timestamp, @Count, @IsAdjustment)", _
                                                    scConnection, stTransaction)
               scInsertCommand.Parameters.Add("@LevelID", SqlDbType.UniqueIdentifier)
               scInsertCommand.Parameters.Add("@User", SqlDbType.NVarChar, 20)
               scInsertCommand.Parameters.Add("@ItemID", SqlDbType.Int)
               scInsertCommand.Parameters.Add("@Location", SqlDbType.NVarChar, 3)
               scInsertCommand.Parameters.Add("@Timestamp", SqlDbType.DateTime)
               scInsertCommand.Parameters.Add("@Count", SqlDbType.Int)
               scInsertCommand.Parameters.Add("@IsAdjustment", SqlDbType.Bit)

               Using scUpdateCommand As New SqlCommand("UPDATE [stStockLevels] " & _
                                                       "SET [User] = @User, [ItemID] = @ItemID, [Location] = @Location, [Timestamp] = @Timestamp, [Count] = @Count, [IsAdjustment] = @IsAdjustment " & _
                                                       "WHERE [LevelID] = @LevelID", _
                                                       scConnection, stTransaction)
                  scUpdateCommand.Parameters.Add("@LevelID", SqlDbType.UniqueIdentifier)
                  scUpdateCommand.Parameters.Add("@User", SqlDbType.NVarChar, 20)
                  scUpdateCommand.Parameters.Add("@ItemID", SqlDbType.Int)
                  scUpdateCommand.Parameters.Add("@Location", SqlDbType.NVarChar, 3)
                  scUpdateCommand.Parameters.Add("@Timestamp", SqlDbType.DateTime)
                  scUpdateCommand.Parameters.Add("@Count", SqlDbType.Int)
                  scUpdateCommand.Parameters.Add("@IsAdjustment", SqlDbType.Bit)

                  For Each slStockLevel As StStockLevel In rblRecords
                     ' New takes precedence over dirty. A new record that has also been edited is
                     ' inserted once, carrying its current values.
                     If slStockLevel.m_blnIsNew Then
                        scInsertCommand.Parameters("@LevelID").Value = slStockLevel.m_gLevelID
                        scInsertCommand.Parameters("@User").Value = slStockLevel.m_strUser
                        scInsertCommand.Parameters("@ItemID").Value = slStockLevel.m_intItemID
                        scInsertCommand.Parameters("@Location").Value = slStockLevel.m_strLocation
                        scInsertCommand.Parameters("@Timestamp").Value = slStockLevel.m_dtTimestamp
                        scInsertCommand.Parameters("@Count").Value = slStockLevel.m_intCount
                        scInsertCommand.Parameters("@IsAdjustment").Value = slStockLevel.m_blnIsAdjustment
                        scInsertCommand.ExecuteNonQuery()

                     ElseIf slStockLevel.m_blnIsDirty Then
                        scUpdateCommand.Parameters("@LevelID").Value = slStockLevel.m_gLevelID
                        scUpdateCommand.Parameters("@User").Value = slStockLevel.m_strUser
                        scUpdateCommand.Parameters("@ItemID").Value = slStockLevel.m_intItemID
                        scUpdateCommand.Parameters("@Location").Value = slStockLevel.m_strLocation
                        scUpdateCommand.Parameters("@Timestamp").Value = slStockLevel.m_dtTimestamp
                        scUpdateCommand.Parameters("@Count").Value = slStockLevel.m_intCount
                        scUpdateCommand.Parameters("@IsAdjustment").Value = slStockLevel.m_blnIsAdjustment
                        scUpdateCommand.ExecuteNonQuery()
                     End If
                  Next

               End Using

            End Using

            ' Deletes run before inserts, all inside this one commit, so a record that was removed
            ' and then re-added with the same LevelID is deleted and then inserted again.
            stTransaction.Commit()

            ' Removed items and flags are cleared only once committed, so a rolled-back Save is
            ' sent again by the next one.
            rblRecords.RemovedItems.Clear()
            ' Once every record is marked clean, a second Save with no further edits sends no
            ' commands.
            For Each slStockLevel As StStockLevel In rblRecords
               slStockLevel.m_blnIsNew = False
               slStockLevel.m_blnIsDirty = False
            Next

         End Using

      End Sub

#End Region
#Region " Delete "

      ''' <summary>
      ''' Runs outside any transaction and does not touch a list's RemovedItems or the record's
      ''' flags; the connection must already be open.
      ''' </summary>
      Public Overloads Shared Sub Delete(slStockLevel As StStockLevel, scConnection As SqlConnection)

         Using scCommand As New SqlCommand("DELETE FROM [stStockLevels] " & _
                                           "WHERE [LevelID] = @LevelID", scConnection)
            scCommand.Parameters.Add("@LevelID", SqlDbType.UniqueIdentifier).Value = slStockLevel.m_gLevelID
            scCommand.ExecuteNonQuery()

         End Using

      End Sub

      ''' <summary>
      ''' A key that matches no row deletes nothing and raises no error.
      ''' </summary>
      Public Overloads Shared Sub Delete(gLevelID As Guid, scConnection As SqlConnection)

         Using scCommand As New SqlCommand("DELETE FROM [stStockLevels] " & _
                                           "WHERE [LevelID] = @LevelID", scConnection)
            scCommand.Parameters.Add("@LevelID", SqlDbType.UniqueIdentifier).Value = gLevelID
            scCommand.ExecuteNonQuery()

         End Using

      End Sub

#End Region

   End Class

End Namespace
