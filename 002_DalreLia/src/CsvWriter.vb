Public Class CsvWriter
    Implements IDisposable

#Region "Enumerations"

    ''' <summary>
    ''' "Text" in these names means String or Char values only. Dates and numbers count as non-text
    ''' and are quoted only by the QuoteAll methods.
    ''' </summary>
    Public Enum CsvFileQuotingMethodEnum
        NoQuoting                       '// No quotes ever - comma delimited data will be corrupted 
        QuoteTextIfComma                '// Just like Access/Excel behaviour - but no support for Commas within CSV fields  
        QuoteAllIfComma                 '// Not like Access/Excel behaviour - but works round Comma issues 
        QuoteTextAlways                 '// Not like Access/Excel behaviour - but works round Comma issues 
        QuoteAllAlways                  '// Not like Access/Excel behaviour - but works round Comma issues 
        QuoteTextIfCommaEscaped         '// Not like Access/Excel behaviour - but allows Commas within CSV fields  
        QuoteAllIfCommaEscaped          '// Not like Access/Excel behaviour - but allows Commas within CSV fields  
        QuoteTextAlwaysEscaped          '// Not like Access/Excel behaviour - but works round Comma issues 
        QuoteAllAlwaysEscaped           '// Not like Access/Excel behaviour - but works round Comma issues 
    End Enum

#End Region
#Region "Private instance variables"

    Private m_sStream As System.IO.Stream
    Private m_swWriter As System.IO.StreamWriter
    Private m_blnDisposed As Boolean

#End Region
#Region "Public properties"

    Public Property IncludeHeaders() As Boolean = True
    Public Property DateTimeFormat() As String = "yyyy/MM/dd HH:mm:ss"
    Public Property ConvertDateTimeToUtc() As Boolean = True
    Public Property QuotingMethod() As CsvFileQuotingMethodEnum = CsvFileQuotingMethodEnum.QuoteTextAlwaysEscaped

#End Region
#Region "Constructor"

    Public Sub New(ByVal sStream As System.IO.Stream)
        m_sStream = sStream
        ' The writer buffers, so nothing reaches the stream until Dispose. Encoding is the
        ' StreamWriter default, UTF-8 without a byte order mark. A null or unwritable stream makes
        ' this constructor throw.
        m_swWriter = New System.IO.StreamWriter(m_sStream)
    End Sub

#End Region
#Region "WriteTable()"

    Public Sub WriteTable(ByVal dtTable As System.Data.DataTable)
        Dim iColCount As Integer
        Dim iCol As Integer

        iColCount = dtTable.Columns.Count
        ' With zero columns this is an empty array, and the header is written as a blank line.
        Dim aobjHeaderFields(iColCount - 1) As Object

        If Me.IncludeHeaders Then

            For iCol = 0 To iColCount - 1
                aobjHeaderFields(iCol) = dtTable.Columns(iCol).ColumnName
            Next

            Me.WriteLine(aobjHeaderFields)
        End If

        For Each drRow As DataRow In dtTable.Rows
            ' ItemArray follows column order, so each value lines up with its header.
            Me.WriteLine(drRow.ItemArray)
        Next

    End Sub

#End Region
#Region "WriteLine()"

    Public Sub WriteLine(ByVal ParamArray aobjFields() As Object)
        Dim aobjSerialized(aobjFields.Length - 1) As String
        Dim iCol As Integer

        For iCol = 0 To aobjFields.Count - 1
            aobjSerialized(iCol) = SerializeField(aobjFields(iCol))
        Next

        ' An empty field list writes a blank line.
        m_swWriter.WriteLine(String.Join(",", aobjSerialized))
    End Sub

    Private Function SerializeField(ByVal objField As Object) As String
        Dim blnIsText As Boolean
        Dim strOut As String

        ' Nothing and DBNull become an empty, unquoted field under every method. Only when text is
        ' quoted can a null be told apart from an empty string, which is written as "".
        If objField Is Nothing OrElse TypeOf objField Is System.DBNull Then
            '// Data is NULL
            Return ""
        Else
            '// Data is not NULL
            strOut = ConvertFieldToString(objField, blnIsText)

            '// This section wraps the data up in quotes as needed
            Select Case Me.QuotingMethod
                Case CsvFileQuotingMethodEnum.NoQuoting
                    Return strOut

                Case CsvFileQuotingMethodEnum.QuoteTextIfComma
                    If blnIsText = True AndAlso strOut.Contains(",") Then
                        Return """" & strOut & """"
                    Else
                        Return strOut
                    End If

                Case CsvFileQuotingMethodEnum.QuoteAllIfComma
                    If strOut.Contains(",") Then
                        Return """" & strOut & """"
                    Else
                        Return strOut
                    End If

                Case CsvFileQuotingMethodEnum.QuoteTextAlways
                    If blnIsText = True Then
                        Return """" & strOut & """"
                    Else
                        Return strOut
                    End If

                Case CsvFileQuotingMethodEnum.QuoteAllAlways
                    Return """" & strOut & """"

                Case CsvFileQuotingMethodEnum.QuoteTextIfCommaEscaped
                    If blnIsText = True AndAlso strOut.Contains(",") Then
                        '// Need to end the string and re-quote it
                        Return """" & strOut.Replace("""", """""") & """"
                    Else
                        Return strOut
                    End If

                Case CsvFileQuotingMethodEnum.QuoteAllIfCommaEscaped
                    If strOut.Contains(",") Then
                        '// Need to end the string and re-quote it
                        Return """" & strOut.Replace("""", """""") & """"
                    Else
                        Return strOut
                    End If

                ' Embedded quotes are doubled, so He said "hi" is written as "He said ""hi""".
                Case CsvFileQuotingMethodEnum.QuoteTextAlwaysEscaped
                    If blnIsText = True Then
                        '// Need to end the string and re-quote it
                        Return """" & strOut.Replace("""", """""") & """"
                    Else
                        Return strOut
                    End If

                Case CsvFileQuotingMethodEnum.QuoteAllAlwaysEscaped
                    '// Need to end the string and re-quote it
                    Return """" & strOut.Replace("""", """""") & """"

                Case Else
                    '// Default is to quote text fields
                    If blnIsText = True Then
                        '// Need to end the string and re-quote it
                        Return """" & strOut.Replace("""", """""") & """"
                    Else
                        Return strOut
                    End If

            End Select
        End If
    End Function

#End Region
#Region "ConvertFieldToString()"

    Private Function ConvertFieldToString(ByVal objField As Object, ByRef blnIsText As Boolean) As String
        '// Object can be a number type, date type, string or nothing

        If TypeOf objField Is System.DateTime Then

            ' ToUniversalTime treats a value of Unspecified kind as local time and leaves one
            ' already marked Utc unchanged.
            If Me.ConvertDateTimeToUtc Then
                blnIsText = False
                Dim dteParsed As Date = CDate(objField)
                dteParsed = dteParsed.ToUniversalTime()

                ' The "/" and ":" in DateTimeFormat are the current culture's date and time
                ' separators, so the output is not fixed across cultures.
                Return dteParsed.ToString(Me.DateTimeFormat)
            Else
                blnIsText = False
                Dim dteParsed As Date = CDate(objField)

                Return dteParsed.ToString(Me.DateTimeFormat)
            End If

        ElseIf TypeOf objField Is System.DateTime Then

            If Me.ConvertDateTimeToUtc Then
                blnIsText = False
                Dim dteParsed As Date = CDate(objField)
                dteParsed = dteParsed.ToUniversalTime()

                Return dteParsed.ToString(Me.DateTimeFormat)
            Else
                blnIsText = False
                Dim dteParsed As Date = CDate(objField)

                Return dteParsed.ToString(Me.DateTimeFormat)
            End If

        ElseIf TypeOf objField Is String Then
            blnIsText = True
            Return CType(objField, String)

        ElseIf TypeOf objField Is Char Then
            blnIsText = True
            Return CType(objField, Char).ToString

        Else
            '// It's probably a Number
            blnIsText = False
            ' Uses the current culture, so 1.5 may be written as 1,5. Under the default method a
            ' number is not quoted.
            Return objField.ToString
        End If
    End Function

#End Region
#Region "Dispose()"

    ''' <summary>
    ''' Flushes buffered text and disposes the writer, which also closes the stream passed to the
    ''' constructor. Repeat calls do nothing, but any write afterwards fails because the writer is
    ''' gone.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If m_blnDisposed = False Then
            If disposing Then
                m_swWriter.Flush()
                m_swWriter.Dispose()
                m_swWriter = Nothing
            End If
        End If
        m_blnDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

#End Region

End Class
