''' <summary>
''' Holds the application settings with defaults set in the constructor, and saves and loads them as
''' XML in a folder under the common application data path. SaveSettings writes the instance to the
''' main file without an XML declaration or namespaces, then copies that file over the backup.
''' LoadSettings reads the main file and, if that fails for any reason, reads the backup instead.
''' XmlSerializer builds the object through the public parameterless constructor and then sets only
''' the properties found in the file, so missing elements keep their constructor defaults. The root
''' element is named Settings.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("Settings")> _
Public Class clsSettings

#Region "Enumerations"

#End Region

#Region "Constants"
    ''' <summary>
    ''' Appended to CommonApplicationData, so every user of the machine shares one settings folder.
    ''' </summary>
    Private Const APPDATA_FOLDER_NAME As String = "Valtatia\Stock Control System"
    Private Const SETTINGS_FILE As String = "settings.xml"
    Private Const SETTINGS_FILE_BACKUP As String = "settings_backup.xml"

#End Region

#Region "Constructors"

#End Region

#Region "Private Fields"
    Private _ConnectionString As String

    Private _StockFilesImportPath As String
    Private _StockFilesCompletedPath As String
    Private _StockFilesProductPattern As String
    Private _StockFilesBarcodePattern As String

    Private _SupervisorPasswordHash As String

    Private _ImportPath As String
    Private _ImportProcessedPath As String
    Private _ExportPath As String

    ''' <summary>
    ''' XmlSerializer writes byte arrays as base64 text.
    ''' </summary>
    Private _AdminPasswordHash() As Byte
    Private _AdminPasswordSalt() As Byte

    Private _SplitterDistance As Integer
    Private _SyncUseCompression As Boolean
    Private _SyncBatchSize As Integer
#End Region

#Region "Public Properties"

    Public Sub New()
        ConnectionString = "Data Source=(local)\SQLEXPRESS17;Initial Catalog=StarRetailProductManagement;User ID=sa;Password=<password>;"
        StockFilesImportPath = String.Empty
        StockFilesCompletedPath = String.Empty
        StockFilesProductPattern = "stock-???-*.csv"
        StockFilesBarcodePattern = "gtin-???-*.csv"
        SupervisorPasswordHash = String.Empty
        ImportPath = "C:\Stocktake\Import"
        ImportProcessedPath = "C:\Stocktake\Import\Processed"
        ExportPath = "C:\Stocktake\Export"

        ' Start as empty arrays rather than Nothing, so a new instance has a zero-length hash and
        ' salt.
        AdminPasswordHash = New Byte() {}
        AdminPasswordSalt = New Byte() {}

        SplitterDistance = 250
        SyncUseCompression = False
        SyncBatchSize = 100
    End Sub

    Public Property ConnectionString As String
        Set(value As String)
            _ConnectionString = value
        End Set
        Get
            Return _ConnectionString
        End Get
    End Property

    Public Property StockFilesImportPath As String
        Set(value As String)
            _StockFilesImportPath = value
        End Set
        Get
            Return _StockFilesImportPath
        End Get
    End Property

    Public Property StockFilesCompletedPath As String
        Set(value As String)
            _StockFilesCompletedPath = value
        End Set
        Get
            Return _StockFilesCompletedPath
        End Get
    End Property

    Public Property StockFilesProductPattern As String
        Set(value As String)
            _StockFilesProductPattern = value
        End Set
        Get
            Return _StockFilesProductPattern
        End Get
    End Property

    Public Property StockFilesBarcodePattern As String
        Set(value As String)
            _StockFilesBarcodePattern = value
        End Set
        Get
            Return _StockFilesBarcodePattern
        End Get
    End Property

    Public Property SupervisorPasswordHash As String
        Set(value As String)
            _SupervisorPasswordHash = value
        End Set
        Get
            Return _SupervisorPasswordHash
        End Get
    End Property

    Public Property ImportPath As String
        Set(value As String)
            _ImportPath = value
        End Set
        Get
            Return _ImportPath
        End Get
    End Property

    Public Property ImportProcessedPath As String
        Set(value As String)
            _ImportProcessedPath = value
        End Set
        Get
            Return _ImportProcessedPath
        End Get
    End Property

    Public Property ExportPath As String
        Set(value As String)
            _ExportPath = value
        End Set
        Get
            Return _ExportPath
        End Get
    End Property

    Public Property AdminPasswordHash As Byte()
        Set(value As Byte())
            _AdminPasswordHash = value
        End Set
        Get
            Return _AdminPasswordHash
        End Get
    End Property

    Public Property AdminPasswordSalt As Byte()
        Set(value As Byte())
            _AdminPasswordSalt = value
        End Set
        Get
            Return _AdminPasswordSalt
        End Get
    End Property

    Public Property SplitterDistance As Integer
        Set(value As Integer)
            _SplitterDistance = value
        End Set
        Get
            Return _SplitterDistance
        End Get
    End Property

    Public Property SyncUseCompression As Boolean
        Set(value As Boolean)
            _SyncUseCompression = value
        End Set
        Get
            Return _SyncUseCompression
        End Get
    End Property

    Public Property SyncBatchSize As Integer
        Set(value As Integer)
            _SyncBatchSize = value
        End Set
        Get
            Return _SyncBatchSize
        End Get
    End Property
#End Region

#Region "Private Shared Properties"
    ''' <summary>
    ''' Built on first use and reused by all instances for the life of the process.
    ''' </summary>
    Private Shared ms_strSettingsPath As String

    Private Shared ReadOnly Property SettingsPath As String
        Get
            If ms_strSettingsPath Is Nothing Then
                ms_strSettingsPath = IO.Path.Combine( _
                    Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), APPDATA_FOLDER_NAME)
            End If
            Return ms_strSettingsPath
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub SaveSettings()
        'If the settings directory doesn't exist, create it.
        If System.IO.Directory.Exists(SettingsPath) = False Then System.IO.Directory.CreateDirectory(SettingsPath)

        'Create an XmlSerializer
        Dim xrsSerializer As New System.Xml.Serialization.XmlSerializer(GetType(clsSettings))

        'Create default namespaces to avoid Xml namespace settings in the file
        Dim xnsNamespaces As New System.Xml.Serialization.XmlSerializerNamespaces()
        xnsNamespaces.Add("", "")

        ' CreateText truncates the existing main file before writing. The backup is copied only
        ' after serialisation succeeds, so if writing throws, the backup still holds the last
        ' complete save.
        Using swFileStream As IO.StreamWriter = System.IO.File.CreateText(IO.Path.Combine(SettingsPath, SETTINGS_FILE))
            ' Indented output with no declaration line keeps the file plain and readable.
            Using xwWriter As Xml.XmlWriter = Xml.XmlWriter.Create(swFileStream, New Xml.XmlWriterSettings() With {.OmitXmlDeclaration = True, .Indent = True})
                xrsSerializer.Serialize(xwWriter, Me, xnsNamespaces)
            End Using
            swFileStream.Flush()
            swFileStream.Close()
        End Using
        ' Overwrite is on, so after a successful save the backup matches the main file.
        System.IO.File.Copy(IO.Path.Combine(SettingsPath, SETTINGS_FILE), IO.Path.Combine(SettingsPath, SETTINGS_FILE_BACKUP), True)
    End Sub

    ''' <summary>
    ''' If both files fail to open or parse, for example on a first run with neither file present,
    ''' the backup's exception reaches the caller and no default instance is returned.
    ''' </summary>
    Public Shared Function LoadSettings() As clsSettings
        'If the settings directory doesn't exist, create it.
        If System.IO.Directory.Exists(SettingsPath) = False Then System.IO.Directory.CreateDirectory(SettingsPath)

        'Create an XmlSerializer
        Dim xrsSerializer As New System.Xml.Serialization.XmlSerializer(GetType(clsSettings))

        Try
            Using srReader As IO.StreamReader = System.IO.File.OpenText(IO.Path.Combine(SettingsPath, SETTINGS_FILE))
                ' Returning inside Using still disposes the reader before the result is handed
                ' back.
                Return DirectCast(xrsSerializer.Deserialize(srReader), clsSettings)
            End Using
        Catch ex As Exception
            Using srReader As IO.StreamReader = System.IO.File.OpenText(IO.Path.Combine(SettingsPath, SETTINGS_FILE_BACKUP))
                Return DirectCast(xrsSerializer.Deserialize(srReader), clsSettings)
            End Using
        End Try

    End Function


#End Region

#Region "Private Methods"

#End Region

End Class
