Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Database

   ''' <summary>
   ''' One imported stocktake. IsNew and IsDirty decide what Save sends for it: new records are
   ''' inserted, changed ones updated, the rest skipped.
   ''' </summary>
   Public Class StStocktake
      Implements INotifyPropertyChanged
      ''' <summary>
      ''' Raised only by the property setters below, and only when a value really changes; Load
      ''' writes the fields directly, so loading raises no events and leaves no record dirty.
      ''' </summary>
      Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region " Properties "
      ''' <summary>
      ''' Primary key of the row. The constructor sets it to a new Guid, Load overwrites it with the
      ''' stored key, and Save uses it as the key for both the UPDATE and the DELETE.
      ''' </summary>
      Private m_gStocktakeID As Guid
      Private m_strStoreCode As String
      Private m_strStocktakeCode As String
      Private m_dtImportTimestamp As Date
      Private m_dtFreezeDate As Date
      ''' <summary>
      ''' Nothing stands for a NULL column: Load leaves it Nothing on DBNull, and SetParameters
      ''' turns Nothing back into DBNull.
      ''' </summary>
      Private m_dtExportTimestamp As Date?
      Private m_blnCompleted As Boolean
      Private m_blnActive As Boolean
      ''' <summary>
      ''' True only for a record built by the constructor; Load clears it, and so does a committed
      ''' Save.
      ''' </summary>
      Private m_blnIsNew As Boolean
      ''' <summary>
      ''' Set by any setter that changes a value. Save checks IsNew first, so a new record that is
      ''' also dirty is inserted, not updated.
      ''' </summary>
      Private m_blnIsDirty As Boolean

      Public ReadOnly Property IsNew As Boolean
         Get
            Return m_blnIsNew
         End Get
      End Property

      Public ReadOnly Property IsDirty As Boolean
         Get
            Return m_blnIsDirty
         End Get
      End Property

      Public Property StocktakeID() As Guid
         Get
            Return Me.m_gStocktakeID
         End Get
         Set(Value As Guid)
            ' The new value is compared with the old one, so assigning the value already held
            ' neither marks the record dirty nor raises PropertyChanged.
            If Not Object.Equals(Me.m_gStocktakeID, Value) Then
               Me.m_gStocktakeID = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("StocktakeID")
            End If
         End Set
      End Property

      Public Property StoreCode() As String
         Get
            Return Me.m_strStoreCode
         End Get
         Set(Value As String)
            ' Strings compare by value and case, and Nothing is not equal to an empty string:
            ' changing "ab" to "AB", or Nothing to "", marks the record dirty.
            If Not Object.Equals(Me.m_strStoreCode, Value) Then
               Me.m_strStoreCode = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("StoreCode")
            End If
         End Set
      End Property

      Public Property StocktakeCode() As String
         Get
            Return Me.m_strStocktakeCode
         End Get
         Set(Value As String)
            If Not Object.Equals(Me.m_strStocktakeCode, Value) Then
               Me.m_strStocktakeCode = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("StocktakeCode")
            End If
         End Set
      End Property

      Public Property ImportTimestamp() As Date
         Get
            Return Me.m_dtImportTimestamp
         End Get
         Set(Value As Date)
            If Not Object.Equals(Me.m_dtImportTimestamp, Value) Then
               Me.m_dtImportTimestamp = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("ImportTimestamp")
            End If
         End Set
      End Property

      Public Property FreezeDate() As Date
         Get
            Return Me.m_dtFreezeDate
         End Get
         Set(Value As Date)
            If Not Object.Equals(Me.m_dtFreezeDate, Value) Then
               Me.m_dtFreezeDate = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("FreezeDate")
            End If
         End Set
      End Property

      ''' <summary>
      ''' Stays empty until the stocktake is exported; stored as NULL.
      ''' </summary>
      Public Property ExportTimestamp() As Date?
         Get
            Return Me.m_dtExportTimestamp
         End Get
         Set(Value As Date?)
            ' Comparison on the nullable: two Nothing values are equal, while Nothing and any date
            ' are unequal, so clearing a set timestamp marks the record dirty.
            If Not Object.Equals(Me.m_dtExportTimestamp, Value) Then
               Me.m_dtExportTimestamp = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("ExportTimestamp")
            End If
         End Set
      End Property

      Public Property Completed() As Boolean
         Get
            Return Me.m_blnCompleted
         End Get
         Set(Value As Boolean)
            If Not Object.Equals(Me.m_blnCompleted, Value) Then
               Me.m_blnCompleted = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("Completed")
            End If
         End Set
      End Property

      Public Property Active() As Boolean
         Get
            Return Me.m_blnActive
         End Get
         Set(Value As Boolean)
            If Not Object.Equals(Me.m_blnActive, Value) Then
               Me.m_blnActive = Value
               Me.m_blnIsDirty = True

               Me.NotifyChanged("Active")
            End If
         End Set
      End Property

      ''' <summary>
      ''' The selected (active) stocktake, completed or not. Sync finds the stocktake it sends to
      ''' devices with its own test (active and not completed).
      ''' </summary>
      Public ReadOnly Property Current() As Boolean
         Get
            Return Me.m_blnActive
         End Get
      End Property

#End Region
#Region " Constructors "

      ''' <summary>
      ''' A fresh record gets its own key at once (the import reads it before saving) and counts
      ''' as new, so Save inserts it.
      ''' </summary>
      Sub New()

         Me.m_gStocktakeID = Guid.NewGuid
         ' IsDirty stays False here; IsNew alone is enough for Save to insert the record with
         ' whatever values it has by then.
         Me.m_blnIsNew = True

      End Sub

#End Region
#Region " Events "

      ''' <summary>
      ''' The name passed must match the property's name exactly, because bound controls use it to
      ''' find the property to refresh.
      ''' </summary>
      Private Sub NotifyChanged(strPropertyName As String)

         RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))

      End Sub

#End Region
#Region " Load "

      ''' <summary>
      ''' Opens its own connection from Settings.ConnectionString for the one read; the Using block
      ''' disposes it even when the read throws.
      ''' </summary>
      Public Overloads Shared Function Load() As RecordBindingList(Of StStocktake)

         Using scConnection As New SqlConnection(Settings.ConnectionString)

            scConnection.Open()

            ' Assigning to the function name sets the return value; the call resolves to the
            ' overload that takes a connection.
            Load = Load(scConnection)

            scConnection.Close()

         End Using

      End Function

      ''' <summary>
      ''' The caller supplies an open connection and keeps it. Ordinals follow the SELECT.
      ''' </summary>
      Public Overloads Shared Function Load(scConnection As SqlConnection) As RecordBindingList(Of StStocktake)

         ' Starts empty, so a table with no rows gives an empty list rather than Nothing.
         Load = New RecordBindingList(Of StStocktake)

         Dim stStocktake As StStocktake

         ' There is no ORDER BY, so the list follows whatever order the server returns the rows
         ' in.
         Using scCommand As New SqlCommand("SELECT [StocktakeID], [StoreCode], [StocktakeCode], [ImportTimestamp], [FreezeDate], [ExportTimestamp], [Completed], [Active] " & _
                                           "FROM [stStocktakes]", scConnection)

            Using drReader As SqlDataReader = scCommand.ExecuteReader

               Do While drReader.Read

                  ' The constructor gives the record a new Guid and marks it new; both are
                  ' overwritten below, because the fields are written directly and the setters
                  ' never run.
                  stStocktake = New StStocktake
                  ' Only column 5 is tested for DBNull; a NULL in any other column makes its
                  ' conversion throw, and that ends the whole Load.
                  stStocktake.m_gStocktakeID = CType(drReader(0), Guid)
                  stStocktake.m_strStoreCode = CStr(drReader(1))
                  stStocktake.m_strStocktakeCode = CStr(drReader(2))
                  stStocktake.m_dtImportTimestamp = CDate(drReader(3))
                  stStocktake.m_dtFreezeDate = CDate(drReader(4))
                  If Not drReader.IsDBNull(5) Then stStocktake.m_dtExportTimestamp = CDate(drReader(5))
                  stStocktake.m_blnCompleted = CBool(drReader(6))
                  stStocktake.m_blnActive = CBool(drReader(7))
                  ' These two flags let Save skip the record until a setter changes it.
                  stStocktake.m_blnIsNew = False
                  stStocktake.m_blnIsDirty = False

                  Load.Add(stStocktake)

               Loop

               drReader.Close()

            End Using

         End Using

      End Function

#End Region
#Region " Save "

      ''' <summary>
      ''' Deletes removed records, then inserts new and updates dirty ones, all in one transaction
      ''' on an open connection; if any statement throws, nothing is committed.
      ''' </summary>
      Public Overloads Shared Sub Save(rblRecords As RecordBindingList(Of StStocktake), scConnection As SqlConnection)

         ' BeginTransaction needs the connection already open. If Commit is never reached,
         ' disposing the transaction rolls it back.
         Using stTransaction As SqlTransaction = scConnection.BeginTransaction

            ' Deletes go first, by key. A key that no longer exists affects zero rows and raises
            ' no error.
            If rblRecords.RemovedItems.Count > 0 Then
               Using scCommand As New SqlCommand("DELETE FROM [stStocktakes] WHERE [StocktakeID] = @StocktakeID", scConnection, stTransaction)
                  ' The parameter is added once and only its value changes for each record, so one
                  ' command serves every delete.
                  scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier)
                  For Each stStocktake As StStocktake In rblRecords.RemovedItems
                     scCommand.Parameters("@StocktakeID").Value = stStocktake.m_gStocktakeID
                     scCommand.ExecuteNonQuery()
                  Next
               End Using
            End If

            ' The insert and the update commands are each built once, with one parameter set from
            ' AddParameters; SetParameters then fills in the values for each record.
            Using scInsertCommand As New SqlCommand("INSERT INTO [stStocktakes] ([StocktakeID], [StoreCode], [StocktakeCode], [ImportTimestamp], [FreezeDate], [ExportTimestamp], [Completed], [Active]) " & _
                                                    "VALUES (@StocktakeID, @StoreCode, @StocktakeCode, @ImportTimestamp, @FreezeDate, @ExportTimestamp, @Completed, @Active)", _
                                                    scConnection, stTransaction)
               AddParameters(scInsertCommand)

               Using scUpdateCommand As New SqlCommand("UPDATE [stStocktakes] " & _
                                                       "SET [StoreCode] = @StoreCode, [StocktakeCode] = @StocktakeCode, [ImportTimestamp] = @ImportTimestamp, [FreezeDate] = @FreezeDate, [ExportTimestamp] = @ExportTimestamp, [Completed] = @Completed, [Active] = @Active " & _
                                                       "WHERE [StocktakeID] = @StocktakeID", _
                                                       scConnection, stTransaction)
                  AddParameters(scUpdateCommand)

                  ' For example, three records (one new, one edited after Load, one untouched)
                  ' give one INSERT, one UPDATE and nothing for the third.
                  For Each stStocktake As StStocktake In rblRecords
                     If stStocktake.m_blnIsNew Then
                        stStocktake.SetParameters(scInsertCommand)
                        scInsertCommand.ExecuteNonQuery()
                     ElseIf stStocktake.m_blnIsDirty Then
                        ' The UPDATE finds its row by the record's current StocktakeID.
                        stStocktake.SetParameters(scUpdateCommand)
                        scUpdateCommand.ExecuteNonQuery()
                     End If
                  Next

               End Using

            End Using

            ' Reached only when every statement succeeded. An exception skips the Commit and the
            ' flag reset below, so the records keep their flags.
            stTransaction.Commit()

            ' Cleared only once committed, so a rolled-back Save is sent again by the next one.
            rblRecords.RemovedItems.Clear()
            ' Once committed, every record in the list matches its stored row, so all are marked
            ' as neither new nor changed.
            For Each stStocktake As StStocktake In rblRecords
               stStocktake.m_blnIsNew = False
               stStocktake.m_blnIsDirty = False
            Next

         End Using

      End Sub

      ' The insert and the update take the same parameters.
      Private Shared Sub AddParameters(scCommand As SqlCommand)

         ' The parameters are named, so their order here does not matter; each command gets all
         ' eight, and the UPDATE uses @StocktakeID only in its WHERE clause.
         scCommand.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier)
         scCommand.Parameters.Add("@StoreCode", SqlDbType.NVarChar, 20)
         scCommand.Parameters.Add("@StocktakeCode", SqlDbType.NVarChar, 50)
         ' SQL DateTime starts in the year 1753, so an ImportTimestamp or FreezeDate left at the
         ' default Date cannot be sent, and Save fails.
         scCommand.Parameters.Add("@ImportTimestamp", SqlDbType.DateTime)
         scCommand.Parameters.Add("@FreezeDate", SqlDbType.DateTime)
         scCommand.Parameters.Add("@ExportTimestamp", SqlDbType.DateTime)
         scCommand.Parameters.Add("@Completed", SqlDbType.Bit)
         scCommand.Parameters.Add("@Active", SqlDbType.Bit)

      End Sub

      ''' <summary>
      ''' Needs a command prepared by AddParameters; a missing parameter name throws.
      ''' </summary>
      Private Sub SetParameters(scCommand As SqlCommand)

         scCommand.Parameters("@StocktakeID").Value = m_gStocktakeID
         scCommand.Parameters("@StoreCode").Value = m_strStoreCode
         scCommand.Parameters("@StocktakeCode").Value = m_strStocktakeCode
         scCommand.Parameters("@ImportTimestamp").Value = m_dtImportTimestamp
         scCommand.Parameters("@FreezeDate").Value = m_dtFreezeDate
         ' CObj gives both branches of If the type Object, so a missing timestamp is sent as
         ' DBNull and stored as NULL.
         scCommand.Parameters("@ExportTimestamp").Value = If(m_dtExportTimestamp.HasValue, CObj(m_dtExportTimestamp.Value), DBNull.Value)
         scCommand.Parameters("@Completed").Value = m_blnCompleted
         scCommand.Parameters("@Active").Value = m_blnActive

      End Sub

#End Region

   End Class

End Namespace
