' Reads comma-separated text from a stream, either one line at a time as a string array or whole
' as a DataTable. ReadTable can take the first line as column names, then reads each remaining
' line through ReadLine, which splits it with ParseCsvLine. When a row has more fields than there
' are columns, ReadTable adds columns named by position. The StreamReader wraps the given stream
' for the object's life, and disposing the object disposes that reader.
Imports System.IO

Public Class CsvReader
    Implements IDisposable

#Region "Enumerations"

#End Region

#Region "Constants"

#End Region

#Region "Events"

#End Region

#Region "Event Handler Delegates"

#End Region

#Region "Event Arguments"

#End Region

#Region "Variables & Objects"
    Private m_sStream As Stream
    ''' <summary>
    ''' Set to Nothing by Dispose, so EndOfStream, ReadLine and ReadTable must not be called after
    ''' disposing.
    ''' </summary>
    Private m_srReader As StreamReader

    Private m_blnDisposed As Boolean
#End Region

#Region "Enum Functions"

#End Region

#Region "Properties"
    Public Property IncludeHeaders As Boolean = True

    Public ReadOnly Property EndOfStream As Boolean
        Get
            Return m_srReader.EndOfStream
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal sStream As Stream)
        m_sStream = sStream
        m_srReader = New StreamReader(m_sStream)
    End Sub
#End Region

#Region "Methods"
    Public Function ReadTable() As DataTable
        Dim datTable As New DataTable

        ' Header text becomes the column names. A repeated header name makes Columns.Add throw. An
        ' empty stream gives an empty table.
        If IncludeHeaders AndAlso Not m_srReader.EndOfStream Then
            Dim astrFields() As String = ReadLine()
            For Each strField As String In astrFields
                datTable.Columns.Add(strField, GetType(String))
            Next
        End If

        While m_srReader.EndOfStream = False
            Dim astrFields() As String = ReadLine()

            ' ParseCsvLine always returns at least one element, so a blank line becomes one empty
            ' field and is still added as a row.
            If astrFields.Length > 0 Then
                ' Shorter rows leave their trailing cells DBNull, and longer rows add columns
                ' named by 1-based position. For example, two columns and a four-field row adds
                ' Field3 and Field4 (intLoop runs 2 to 3).
                If astrFields.Length > datTable.Columns.Count Then
                    For intLoop As Integer = datTable.Columns.Count To astrFields.Length - 1
                        datTable.Columns.Add(New System.Data.DataColumn("Field" & CStr(intLoop + 1)))
                    Next
                End If

                ' The string array is passed as the row's values and fills the columns in order
                ' from the first.
                datTable.Rows.Add(astrFields)
            End If
        End While

        Return datTable
    End Function

    ''' <summary>
    ''' Call only while EndOfStream is False, as ReadTable does, because StreamReader.ReadLine
    ''' returns Nothing at the end of the stream and ParseCsvLine needs a string.
    ''' </summary>
    Public Function ReadLine() As String()
        Return ParseCsvLine(m_srReader.ReadLine()).ToArray()
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' blnQuoted flips on every quote character, so commas inside an open quote stay in the field.
    ''' A field that starts and ends with a quote loses those quotes and has each doubled quote
    ''' collapsed. For example, a,"b,""c""",d gives a, then b,"c", then d. Quotes elsewhere in a
    ''' field are kept as written.
    ''' </summary>
    Private Shared Function ParseCsvLine(ByVal strLine As String) As List(Of String)
        Dim strData As String = ""
        Dim lstReturns As New List(Of String)
        Dim blnQuoted As Boolean

        For Each strChar As Char In strLine.ToCharArray()
            If CStr(strChar) = "," And blnQuoted = False Then
                If strData.StartsWith("""") And strData.EndsWith("""") And strData.Length >= 2 Then
                    strData = strData.Substring(1, strData.Length - 2)
                    strData = strData.Replace("""""", """")
                End If
                lstReturns.Add(strData)
                strData = ""
            Else
                If strChar = """"c Then
                    blnQuoted = Not blnQuoted
                End If
                strData += CStr(strChar)
            End If
        Next

        ' The last field has no trailing comma, so it gets the same unquoting here. A line ending
        ' in a comma therefore ends with an empty field.
        If strData.StartsWith("""") And strData.EndsWith("""") And strData.Length >= 2 Then
            strData = strData.Substring(1, strData.Length - 2)
            strData = strData.Replace("""""", """")
        End If
        lstReturns.Add(strData)

        Return lstReturns
    End Function
#End Region

#Region "Event Handlers"

#End Region

#Region "Event Procedures"

#End Region

#Region "Update Procedures"

#End Region

#Region "Query Procedures"

#End Region

#Region "IDisposable Implementation"
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                m_srReader.Dispose()
                m_srReader = Nothing
            End If
        End If
        ' The flag is set even on repeated calls, and later calls skip the reader.
        Me.m_blnDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region

End Class
