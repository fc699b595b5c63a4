' Keeps one row of the stStockCodes table in memory, pairing a Code string with an ItemID, and
' moves such rows between SQL Server and a RecordBindingList. Property setters raise
' PropertyChanged and set the dirty flag only when a value really changes, while Load writes
' fields directly so freshly read records start clean and not new. Save uses those two flags plus
' the list's RemovedItems inside one transaction: deletes first, then inserts for new records and
' updates for dirty ones, and it resets the flags only after the commit. The Delete overloads act
' at once, outside any transaction.
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Database

    ' Code Definition to Hold Information
    Public Class StStockCode

        Implements INotifyPropertyChanged

        ' Variables to hold field values
        Private m_intCodeID As Integer
        Private m_intItemID As Integer
        Private m_strCode As String

        ' Store if Record is New
        Private m_blnIsNew As Boolean
        ''' <summary>
        ''' True from either constructor until Load reads the record or a Save commits; while True,
        ''' Save inserts the record whatever IsDirty says.
        ''' </summary>
        Public ReadOnly Property IsNew As Boolean
            Get
                Return m_blnIsNew
            End Get
        End Property

        ' Store the Dirty Flag (indicates unsaved changes)
        Private m_blnIsDirty As Boolean
        ''' <summary>
        ''' Set by any setter that changes a value, including setters called from CopyFrom; the
        ''' parameterised constructor leaves it False, which Save tolerates because new records are
        ''' inserted without checking it.
        ''' </summary>
        Public ReadOnly Property IsDirty As Boolean
            Get
                Return m_blnIsDirty
            End Get
        End Property

#Region " Properties "

        ' Declare property CodeID
        Public Property CodeID As Integer
            Get
                Return m_intCodeID
            End Get
            Set(value As Integer)
                ' Object.Equals boxes both Integers and compares their values, so assigning the
                ' current value (7 over 7) neither marks the record dirty nor raises the event.
                If Object.Equals(m_intCodeID, value) = False Then
                    m_intCodeID = value
                    ' Save's UPDATE finds the row by m_intCodeID, so changing CodeID on a loaded
                    ' record makes the next update target the row with the new key.
                    m_blnIsDirty = True
                    NotifyChanged("CodeID")
                End If
            End Set
        End Property

        ' Declare property ItemID
        Public Property ItemID As Integer
            Get
                Return m_intItemID
            End Get
            Set(value As Integer)
                If Object.Equals(m_intItemID, value) = False Then
                    m_intItemID = value
                    m_blnIsDirty = True
                    NotifyChanged("ItemID")
                End If
            End Set
        End Property

        ' Declare property Code
        Public Property Code As String
            Get
                Return m_strCode
            End Get
            Set(value As String)
                ' Object.Equals copes with Nothing on either side: Nothing over Nothing is no
                ' change, but an empty string over Nothing counts as a change and marks the record
                ' dirty.
                If Object.Equals(m_strCode, value) = False Then
                    m_strCode = value
                    m_blnIsDirty = True
                    NotifyChanged("Code")
                End If
            End Set
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Used by Load and for blank records; the record counts as new until Load fills it or a
        ''' Save commits.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Initialize Variables
            m_blnIsNew = True

        End Sub

        ''' <summary>
        ''' Fields are set directly, so no PropertyChanged fires and IsDirty stays False; the record
        ''' is still new, so Save inserts it and replaces intCodeID with the key the database
        ''' assigns.
        ''' </summary>
        Public Sub New(intCodeID As Integer, intItemID As Integer, strCode As String)
            MyBase.new()

            ' Initialize Variables
            m_intCodeID = intCodeID
            m_intItemID = intItemID
            m_strCode = strCode
            m_blnIsNew = True

        End Sub

#End Region

        ''' <summary>
        ''' Writes CodeID, ItemID and Code in that order, so whatever reads the stream back must
        ''' read them in the same order with matching helpers.
        ''' </summary>
        Public Sub Export(sStream As IO.Stream)

            sStream.WriteInteger(m_intCodeID)
            sStream.WriteInteger(m_intItemID)
            sStream.WriteString(m_strCode)

        End Sub

        ''' <summary>
        ''' Copies through the property setters rather than the fields, so only differing values
        ''' mark this record dirty and raise PropertyChanged, and IsNew stays as it was; copying
        ''' CodeID means a later Save updates the row with the source's key.
        ''' </summary>
        Public Sub CopyFrom(scStockCode As StStockCode)

            CodeID = scStockCode.m_intCodeID
            ItemID = scStockCode.m_intItemID
            Code = scStockCode.m_strCode

        End Sub

#Region " Property Changed Handler "

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Called by each setter after the field is stored, so handlers reading the property see
        ''' the new value.
        ''' </summary>
        Private Sub NotifyChanged(strPropertyName As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))

        End Sub

#End Region

#Region " Record Handlers "

        ''' <summary>
        ''' Opens a connection of its own from Settings.ConnectionString just for this load; the
        ''' Using block disposes it even if the read throws.
        ''' </summary>
        Public Shared Function Load() As RecordBindingList(Of StStockCode)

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
        ''' scConnection must already be open; every row of stStockCodes is read, with no filter or
        ''' ordering, into a new list.
        ''' </summary>
        Public Shared Function Load(scConnection As SqlConnection) As RecordBindingList(Of StStockCode)

            ' Initialize Variables
            Load = New RecordBindingList(Of StStockCode)

            ' Create Command
            Using scCommand As New SqlCommand("SELECT [CodeID], [ItemID], [Code] FROM [stStockCodes]", scConnection)

                ' Retrieve Information
                Using srReader As SqlDataReader = scCommand.ExecuteReader

                    ' Loop through Records
                    While srReader.Read

                        ' Fields below are set directly rather than through the properties, so
                        ' loading raises no PropertyChanged and sets no dirty flag.
                        Dim scStockCode As New StStockCode

                        ' Assign Values
                        scStockCode.m_intCodeID = srReader.GetInt32(0)
                        ' Ordinals 0 to 2 follow the column order of the SELECT; GetInt32 and
                        ' GetString throw on a NULL value, which ends the whole load.
                        scStockCode.m_intItemID = srReader.GetInt32(1)
                        scStockCode.m_strCode = srReader.GetString(2)

                        ' Mark as Not New & Not Dirty
                        scStockCode.m_blnIsNew = False
                        scStockCode.m_blnIsDirty = False

                        ' Add to list
                        Load.Add(scStockCode)

                    End While

                    ' Close Reader
                    srReader.Close()

                End Using

            End Using

        End Function

        ''' <summary>
        ''' Wraps the real Save in a private connection opened from Settings.ConnectionString,
        ''' disposed even when the save throws.
        ''' </summary>
        Public Shared Sub Save(rblRecords As RecordBindingList(Of StStockCode))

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
        ''' Begins its own transaction on the open connection; deletes run first, then each listed
        ''' record is inserted if new, updated if only dirty, and skipped otherwise. Example: a
        ''' loaded record whose Code went from A1 to B2 is updated, one made with New(0, 5, "X") is
        ''' inserted and gets the new identity (say 42) as CodeID, and an untouched loaded record
        ''' sends nothing.
        ''' </summary>
        Public Shared Sub Save(rblRecords As RecordBindingList(Of StStockCode), scConnection As SqlConnection)

            ' Create Transaction
            Using scTransaction As SqlTransaction = scConnection.BeginTransaction

                ' Are there any records to be deleted?
                If rblRecords.RemovedItems.Count > 0 Then

                    ' Create Command
                    Using scCommand As New SqlCommand("DELETE FROM [stStockCodes] WHERE [CodeID] = @CodeID", scConnection, scTransaction)

                        ' Pre-Declare Parameters
                        scCommand.Parameters.Add("@CodeID", SqlDbType.Int)

                        ' Loop through Removed Items
                        For Each scStockCode As StStockCode In rblRecords.RemovedItems

                            ' Define Parameters
                            scCommand.Parameters("@CodeID").Value = scStockCode.m_intCodeID

                            ' Execute Command
                            scCommand.ExecuteNonQuery()

                        Next

                    End Using

                End If

                ' Create Command
                Using scInsertCommand As New SqlCommand("INSERT INTO [stStockCodes] ([ItemID], [Code]) VALUES (@ItemID, @Code); SELECT SCOPE_IDENTITY()", scConnection, scTransaction)

                    ' Pre-Declare Parameters
                    scInsertCommand.Parameters.Add("@ItemID", SqlDbType.Int)
                    scInsertCommand.Parameters.Add("@Code", SqlDbType.NVarChar, 20)

                    ' Create Command
                    Using scUpdateCommand As New SqlCommand("UPDATE [stStockCodes] SET [ItemID] = @ItemID, [Code] = @Code WHERE [CodeID] = @CodeID", scConnection, scTransaction)

                        ' Pre-Declare Parameters
                        scUpdateCommand.Parameters.Add("@CodeID", SqlDbType.Int)
                        scUpdateCommand.Parameters.Add("@ItemID", SqlDbType.Int)
                        scUpdateCommand.Parameters.Add("@Code", SqlDbType.NVarChar, 20)

                        ' Loop through Records
                        For Each scStockCode As StStockCode In rblRecords

                            ' Is this a new record?
                            If scStockCode.m_blnIsNew Then

                                ' Assign Parameters
                                scInsertCommand.Parameters("@ItemID").Value = scStockCode.m_intItemID
                                ' SCOPE_IDENTITY returns the key this INSERT created, as a numeric
                                ' value that CInt converts below; the key is written straight to
                                ' the field, so no event fires.
                                scInsertCommand.Parameters("@Code").Value = scStockCode.m_strCode

                                ' Execute Command and Retrieve Primary Key
                                scStockCode.m_intCodeID = CInt(scInsertCommand.ExecuteScalar)

                            ElseIf scStockCode.m_blnIsDirty Then

                                ' Assign Parameters
                                scUpdateCommand.Parameters("@CodeID").Value = scStockCode.m_intCodeID
                                ' Only records that are not new get here, so m_intCodeID holds a
                                ' key from Load, from an earlier insert, or one set through
                                ' CodeID.
                                scUpdateCommand.Parameters("@ItemID").Value = scStockCode.m_intItemID
                                scUpdateCommand.Parameters("@Code").Value = scStockCode.m_strCode

                                ' Execute Command
                                scUpdateCommand.ExecuteNonQuery()

                            End If

                        Next

                    End Using

                End Using

                ' Commit Transaction
                scTransaction.Commit()

                ' Clear Removed Items and flags only once committed: after a rollback a record
                ' stays new, and the next Save inserts it again and takes its new key.
                rblRecords.RemovedItems.Clear()
                For Each scStockCode As StStockCode In rblRecords
                    scStockCode.m_blnIsNew = False
                    scStockCode.m_blnIsDirty = False
                Next

            End Using

        End Sub

        ''' <summary>
        ''' Deletes the record's row at once by m_intCodeID, without a transaction and without
        ''' touching any list or its RemovedItems; scConnection must already be open.
        ''' </summary>
        Public Shared Sub Delete(scStockCode As StStockCode, scConnection As SqlConnection)

            Using scCommand As New SqlCommand("DELETE FROM [stStockCodes] WHERE [CodeID] = @CodeID", scConnection)

                scCommand.Parameters.Add("@CodeID", SqlDbType.Int).Value = scStockCode.m_intCodeID
                scCommand.ExecuteNonQuery()

            End Using

        End Sub

        ''' <summary>
        ''' Same immediate delete keyed by a bare CodeID; a key that matches no row deletes nothing
        ''' and raises no error.
        ''' </summary>
        Public Shared Sub Delete(intCodeID As Integer, scConnection As SqlConnection)

            Using scCommand As New SqlCommand("DELETE FROM [stStockCodes] WHERE [CodeID] = @CodeID", scConnection)

                scCommand.Parameters.Add("@CodeID", SqlDbType.Int).Value = intCodeID
                scCommand.ExecuteNonQuery()

            End Using

        End Sub

#End Region

    End Class

End Namespace
