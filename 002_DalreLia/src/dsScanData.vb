''' <summary>
''' Typed DataSet behind the stocktake grid: Item -(ItemLocation, on ItemID)-> Location
''' -(ItemLocationScan, on ItemID and Location)-> Scan. Written by hand with the members frmMain uses.
''' The relations carry no constraints; they only link the rows for the grid bands and the parent
''' accessors.
''' </summary>
Public Class dsScanData
    Inherits DataSet

    ''' <summary>
    ''' The tables are built with the DataSet and added to it in the constructor; the properties
    ''' below always return these same instances.
    ''' </summary>
    Private ReadOnly m_tblItem As New ItemDataTable
    Private ReadOnly m_tblLocation As New LocationDataTable
    Private ReadOnly m_tblScan As New ScanDataTable

    Public Sub New()
        MyBase.New("dsScanData")
        Tables.Add(m_tblItem)
        Tables.Add(m_tblLocation)
        Tables.Add(m_tblScan)
        ' With no constraints created (the last argument is False), Item.ItemID is not forced to
        ' be unique, and a Location row whose ItemID matches no Item is accepted; its ItemRow is
        ' then Nothing.
        Relations.Add(New DataRelation("ItemLocation", m_tblItem.Columns("ItemID"), m_tblLocation.Columns("ItemID"), False))
        ' A scan belongs to a location only when both ItemID and Location match. For example, a
        ' scan with ItemID 7 and location "A1" sits under location (7, "A1"), not under (7, "A2").
        Relations.Add(New DataRelation("ItemLocationScan",
                                       {m_tblLocation.Columns("ItemID"), m_tblLocation.Columns("Location")},
                                       {m_tblScan.Columns("ItemID"), m_tblScan.Columns("Location")}, False))
    End Sub

    Public ReadOnly Property Item As ItemDataTable
        Get
            Return m_tblItem
        End Get
    End Property

    Public ReadOnly Property Location As LocationDataTable
        Get
            Return m_tblLocation
        End Get
    End Property

    Public ReadOnly Property Scan As ScanDataTable
        Get
            Return m_tblScan
        End Get
    End Property

    Public Class ItemDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Item")
            ' ItemID is the column that relation ItemLocation matches against Location.ItemID.
            Columns.Add("ItemID", GetType(Integer))
            Columns.Add("Code", GetType(String))
            Columns.Add("Description", GetType(String))
            Columns.Add("Price", GetType(Decimal))
            Columns.Add("Count", GetType(Integer))
            Columns.Add("Adjusted", GetType(Boolean))
        End Sub

        ''' <summary>
        ''' Values go in by column position. The cast holds because NewRowFromBuilder makes every
        ''' row of this table an ItemRow.
        ''' </summary>
        Public Function AddItemRow(ItemID As Integer, Code As String, Description As String, Price As Decimal, Count As Integer, Adjusted As Boolean) As ItemRow
            Return CType(Rows.Add(ItemID, Code, Description, Price, Count, Adjusted), ItemRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New ItemRow(builder)
        End Function

        ''' <summary>
        ''' Tells DataTable the row type, so the row arrays it builds, such as those returned by
        ''' Select, are typed as ItemRow.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ItemRow)
        End Function
    End Class

    Public Class LocationDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Location")
            Columns.Add("ItemID", GetType(Integer))
            Columns.Add("Location", GetType(String))
            Columns.Add("Count", GetType(Integer))
            Columns.Add("Adjusted", GetType(Boolean))
        End Sub

        ''' <summary>
        ''' The row is detached and empty: it is not in the table until AddLocationRow, and its
        ''' typed getters throw on the DBNull values until they are set.
        ''' </summary>
        Public Function NewLocationRow() As LocationRow
            Return CType(NewRow(), LocationRow)
        End Function

        ''' <summary>
        ''' Nothing checks for duplicates, so two rows with the same ItemID and Location can both be
        ''' added.
        ''' </summary>
        Public Sub AddLocationRow(row As LocationRow)
            Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New LocationRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(LocationRow)
        End Function
    End Class

    Public Class ScanDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Scan")
            Columns.Add("ItemID", GetType(Integer))
            Columns.Add("Location", GetType(String))
            Columns.Add("User", GetType(String))
            Columns.Add("Timestamp", GetType(Date))
            Columns.Add("Count", GetType(Integer))
            Columns.Add("IsAdjustment", GetType(Boolean))
        End Sub

        ''' <summary>
        ''' Detached and empty like NewLocationRow; its typed getters throw until the fields are
        ''' set.
        ''' </summary>
        Public Function NewScanRow() As ScanRow
            Return CType(NewRow(), ScanRow)
        End Function

        ''' <summary>
        ''' Values go in by column position, in the order the columns were added.
        ''' </summary>
        Public Function AddScanRow(ItemID As Integer, Location As String, User As String, Timestamp As Date, Count As Integer, IsAdjustment As Boolean) As ScanRow
            Return CType(Rows.Add(ItemID, Location, User, Timestamp, Count, IsAdjustment), ScanRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New ScanRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ScanRow)
        End Function
    End Class

    Public Class ItemRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property ItemID As Integer
            Get
                ' CInt throws when the cell holds DBNull.
                Return CInt(Me("ItemID"))
            End Get
        End Property

        ''' <summary>
        ''' Throws on a null Count, as a generated typed row does; ask IsCountNull first.
        ''' </summary>
        Public Property Count As Integer
            Get
                ' CInt throws when the cell holds DBNull, which is why IsCountNull exists.
                Return CInt(Me("Count"))
            End Get
            Set(value As Integer)
                Me("Count") = value
            End Set
        End Property

        Public Function IsCountNull() As Boolean
            ' True when the cell holds DBNull.
            Return IsNull("Count")
        End Function

        Public Property Adjusted As Boolean
            Get
                ' CBool throws when the cell holds DBNull.
                Return CBool(Me("Adjusted"))
            End Get
            Set(value As Boolean)
                Me("Adjusted") = value
            End Set
        End Property
    End Class

    Public Class LocationRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property ItemID As Integer
            Get
                Return CInt(Me("ItemID"))
            End Get
            Set(value As Integer)
                Me("ItemID") = value
            End Set
        End Property

        Public Property Location As String
            Get
                Return CStr(Me("Location"))
            End Get
            Set(value As String)
                Me("Location") = value
            End Set
        End Property

        Public Property Count As Integer
            Get
                Return CInt(Me("Count"))
            End Get
            Set(value As Integer)
                Me("Count") = value
            End Set
        End Property

        Public Property Adjusted As Boolean
            Get
                Return CBool(Me("Adjusted"))
            End Get
            Set(value As Boolean)
                Me("Adjusted") = value
            End Set
        End Property

        ''' <summary>
        ''' The parent item through relation ItemLocation, or Nothing if there is none.
        ''' </summary>
        Public ReadOnly Property ItemRow As ItemRow
            Get
                ' Looks up the parent through the relation's name; CType of Nothing gives Nothing.
                Return CType(GetParentRow("ItemLocation"), ItemRow)
            End Get
        End Property
    End Class

    Public Class ScanRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property ItemID As Integer
            Get
                Return CInt(Me("ItemID"))
            End Get
            Set(value As Integer)
                Me("ItemID") = value
            End Set
        End Property

        Public Property Location As String
            Get
                Return CStr(Me("Location"))
            End Get
            Set(value As String)
                Me("Location") = value
            End Set
        End Property

        Public Property User As String
            Get
                Return CStr(Me("User"))
            End Get
            Set(value As String)
                Me("User") = value
            End Set
        End Property

        Public Property Timestamp As Date
            Get
                Return CDate(Me("Timestamp"))
            End Get
            Set(value As Date)
                Me("Timestamp") = value
            End Set
        End Property

        Public Property Count As Integer
            Get
                Return CInt(Me("Count"))
            End Get
            Set(value As Integer)
                Me("Count") = value
            End Set
        End Property

        Public Property IsAdjustment As Boolean
            Get
                ' CBool throws when the cell holds DBNull.
                Return CBool(Me("IsAdjustment"))
            End Get
            Set(value As Boolean)
                Me("IsAdjustment") = value
            End Set
        End Property

        ''' <summary>
        ''' The parent location through relation ItemLocationScan, or Nothing if there is none.
        ''' </summary>
        Public ReadOnly Property LocationRowParent As LocationRow
            Get
                ' Looks up the parent by both ItemID and Location through the relation's name;
                ' CType of Nothing gives Nothing.
                Return CType(GetParentRow("ItemLocationScan"), LocationRow)
            End Get
        End Property
    End Class

End Class
