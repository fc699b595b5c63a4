' Persists the public instance properties of SettingsStore as key/value text rows in a Settings
' table and rebuilds an instance from those rows. Save and Load each have a parameterless form
' that opens its own connection and a form that works on a caller's already open connection.
' Reflection drives both directions: the property name is the row key, and SerializeValue and
' ParseValue convert each value to and from text by property type. The two must therefore keep
' matching formats for every type either of them handles.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Reflection

Namespace Database
''' <summary>
''' Each public instance property is a stored setting keyed by its name, so any property added here
''' is saved and loaded automatically and must have a type that both SerializeValue and ParseValue
''' handle.
''' </summary>
Public Class SettingsStore
    Public Property StockFilesImportTime As TimeSpan
    Public Property DeviceSyncTime As TimeSpan
    Public Property LastStockFilesImportTimestamp As Date
    ''' <summary>
    ''' Initial values such as 200 here stay in effect after Load whenever the table has no row for
    ''' that property.
    ''' </summary>
    Public Property UploadBatchSize As Integer = 200
    Public Property UploadUseCompression As Boolean = False
    Public Property CurrentStocktakeID As Guid?

    Public Sub Save()
        Using scConnection As New SqlConnection(Settings.ConnectionString)
            scConnection.Open()

            Save(scConnection)

            scConnection.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Updates the existing row for each property and inserts one only when the update touched no
    ''' rows, so the first save creates the keys and later saves overwrite them. The connection must
    ''' already be open.
    ''' </summary>
    Public Sub Save(scConnection As SqlConnection)
        Dim pProperty As PropertyInfo
        Dim strValue As String

        Using scCommandUpdate As New SqlCommand("UPDATE [Settings] SET [Value] = @Value WHERE [Key] = @Key", scConnection)
            scCommandUpdate.Parameters.Add("@Key", SqlDbType.VarChar, 30)
            scCommandUpdate.Parameters.Add("@Value", SqlDbType.VarChar, 100)

            Using scCommandInsert As New SqlCommand("INSERT INTO [Settings] ([Key], [Value]) VALUES (@Key, @Value)", scConnection)
                scCommandInsert.Parameters.Add("@Key", SqlDbType.VarChar, 30)
                scCommandInsert.Parameters.Add("@Value", SqlDbType.VarChar, 100)

                For Each pProperty In GetType(SettingsStore).GetProperties(BindingFlags.Instance Or BindingFlags.Public)
                    Try
                        strValue = SerializeValue(pProperty, pProperty.GetValue(Me))

                        scCommandUpdate.Parameters("@Key").Value = pProperty.Name
                        scCommandUpdate.Parameters("@Value").Value = strValue

                        If scCommandUpdate.ExecuteNonQuery() = 0 Then
                            scCommandInsert.Parameters("@Key").Value = pProperty.Name
                            scCommandInsert.Parameters("@Value").Value = strValue
                            scCommandInsert.ExecuteNonQuery()
                        End If
                    Catch ex As Exception
                        Debugger.Break()
                    End Try
                Next
            End Using
        End Using
    End Sub

    Public Shared Function Load() As SettingsStore
        Using scConnection As New SqlConnection(Settings.ConnectionString)
            scConnection.Open()
            Load = Load(scConnection)
            scConnection.Close()
        End Using
    End Function

    ''' <summary>
    ''' Reads every row into a dictionary keyed by lower-cased key, then sets each property whose
    ''' lower-cased name has a row; properties without a row keep their initial values, and rows
    ''' naming no property are ignored.
    ''' </summary>
    Public Shared Function Load(scConnection As SqlConnection) As SettingsStore
        Dim cdSettingValues As New Dictionary(Of String, String)
        Dim scsSettings As New SettingsStore

        Using scCommand As New SqlCommand("SELECT [Key], [Value] FROM [Settings]", scConnection)
            Using sdrReader As SqlDataReader = scCommand.ExecuteReader
                Try
                    While sdrReader.Read
                        ' Lower-casing makes key matching ignore case; two rows whose keys differ
                        ' only in case make Add throw.
                        cdSettingValues.Add(sdrReader.GetString(0).ToLower, sdrReader.GetString(1))
                    End While
                Finally
                    sdrReader.Close()
                End Try
            End Using
        End Using

        For Each piProperty In GetType(SettingsStore).GetProperties(BindingFlags.Instance Or BindingFlags.Public)
            If cdSettingValues.ContainsKey(piProperty.Name.ToLower) Then
                piProperty.SetValue(scsSettings, ParseValue(piProperty, cdSettingValues(piProperty.Name.ToLower)))
            End If
        Next
        Return scsSettings
    End Function

    ''' <summary>
    ''' Converts stored text back to the property's type, with the same branch order as
    ''' SerializeValue; a property type with no branch throws.
    ''' </summary>
    Private Shared Function ParseValue(piProp As PropertyInfo, strValue As String) As Object
        If piProp.PropertyType.IsEnum Then
            ParseValue = [Enum].Parse(piProp.PropertyType, strValue)
        ElseIf piProp.PropertyType Is GetType([String]) Then
            ParseValue = strValue
        ElseIf piProp.PropertyType Is GetType([Boolean]) Then
            ' Case-insensitive: TRUE, YES, Y and 1 give True and any other text gives False, so
            ' the True and False that SerializeValue writes read back unchanged.
            ParseValue = (strValue.ToUpper = "TRUE" OrElse strValue.ToUpper = "YES" OrElse strValue.ToUpper = "Y" OrElse strValue.ToUpper = "1")
        ElseIf piProp.PropertyType Is GetType([Int32]) Then
            ParseValue = Integer.Parse(strValue)
        ElseIf piProp.PropertyType Is GetType([Int64]) Then
            ParseValue = Long.Parse(strValue)
        ElseIf piProp.PropertyType Is GetType([Decimal]) Then
            ParseValue = Decimal.Parse(strValue)
        ElseIf piProp.PropertyType Is GetType(Color) Then
            ' Or-ing in the alpha byte makes every loaded colour opaque; for example 00FF00
            ' becomes FF00FF00, fully opaque green.
            ParseValue = Color.FromArgb(Integer.Parse(strValue.ToUpper, NumberStyles.HexNumber) Or &HFF000000)
        ElseIf piProp.PropertyType Is GetType(Date) Then
            ParseValue = Date.ParseExact(strValue, "yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None)
        ElseIf piProp.PropertyType Is GetType(TimeSpan) Then
            ' Reads the constant format that TimeSpan.ToString writes, so 2 hours 30 minutes
            ' stored as 02:30:00 comes back as the same span.
            ParseValue = TimeSpan.Parse(strValue)
        ElseIf piProp.PropertyType Is GetType(Guid) Then
            ParseValue = Guid.Parse(strValue)
        ElseIf piProp.PropertyType Is GetType(Guid?) Then
            ' An empty string stands for no value, matching what SerializeValue writes for an
            ' empty Guid?.
            ParseValue = If(Not String.IsNullOrEmpty(strValue), Guid.Parse(strValue), CType(Nothing, Guid?))
        Else
            Throw New Exception()
        End If
    End Function

    Private Shared Function SerializeValue(piProp As PropertyInfo, objValue As Object) As String
        If piProp.PropertyType.IsEnum Then
            SerializeValue = [Enum].GetName(piProp.PropertyType, objValue)
        ElseIf piProp.PropertyType Is GetType([String]) Then
            SerializeValue = CStr(objValue)
        ElseIf piProp.PropertyType Is GetType([Boolean]) Then
            SerializeValue = objValue.ToString
        ElseIf piProp.PropertyType Is GetType([Int32]) Then
            SerializeValue = objValue.ToString
        ElseIf piProp.PropertyType Is GetType([Int64]) Then
            SerializeValue = objValue.ToString
        ElseIf piProp.PropertyType Is GetType([Decimal]) Then
            SerializeValue = objValue.ToString
        ElseIf piProp.PropertyType Is GetType(Color) Then
            ' Masking with FFFFFF drops the alpha byte and X6 pads to six hex digits, so opaque
            ' red is stored as FF0000 and any transparency is lost.
            SerializeValue = (CType(objValue, Color).ToArgb And &HFFFFFF).ToString("X6")
        ElseIf piProp.PropertyType Is GetType(Date) Then
            ' Invariant separators, as ParseValue reads them back whatever the culture.
            SerializeValue = CType(objValue, Date).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
        ElseIf piProp.PropertyType Is GetType(TimeSpan) Then
            SerializeValue = CType(objValue, TimeSpan).ToString()
        ElseIf piProp.PropertyType Is GetType(Guid) Then
            SerializeValue = CType(objValue, Guid).ToString()
        ElseIf piProp.PropertyType Is GetType(Guid?) Then
            ' A missing value becomes an empty string rather than a null, so this branch always
            ' hands text to the Value column.
            SerializeValue = If(CType(objValue, Guid?).HasValue, CType(objValue, Guid?).Value.ToString, String.Empty)
        Else
            Throw New Exception()
        End If
    End Function

End Class
End Namespace
