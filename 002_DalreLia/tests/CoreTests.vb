''' <summary>
''' Covers the CSV reader and the Crypto helpers, with every CSV case fed through ReadCsv as UTF-8
''' bytes from a memory stream.
''' </summary>
Public Class CoreTests

    Private Shared Function ReadCsv(strText As String, Optional blnHeaders As Boolean = True) As DataTable
        Using crReader As New CsvReader(New MemoryStream(Text.Encoding.UTF8.GetBytes(strText)))
            crReader.IncludeHeaders = blnHeaders
            Return crReader.ReadTable()
        End Using
    End Function

    <Fact>
    Public Sub CsvQuotedFieldsKeepCommasAndCollapseDoubledQuotes()
        ' The comma inside the quoted first field does not split it, and the second field keeps
        ' its inner quote.
        Dim datTable = ReadCsv("A,B" & vbLf & """a ""b"", c"",x""y" & vbLf)
        Assert.Equal("a ""b"", c", datTable.Rows(0)("A"))
        Assert.Equal("x""y", datTable.Rows(0)("B"))
    End Sub

    <Fact>
    Public Sub CsvExtraFieldsGetNumberedColumnsAndShortRowsStayNull()
        ' The header names three columns, so the five-field row adds Field4 and Field5, and the
        ' one-field row leaves B and C as DBNull.
        Dim datTable = ReadCsv("A,B,C" & vbLf & "1,2,3,4,5" & vbLf & "6" & vbLf)
        Assert.Equal({"A", "B", "C", "Field4", "Field5"}, datTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal("5", datTable.Rows(0)("Field5"))
        Assert.True(IsDBNull(datTable.Rows(1)("B")))
    End Sub

    <Fact>
    Public Sub CryptoHashesAndComparisons()
        Dim abytSalt = Crypto.GenerateSalt()
        Assert.Equal(32, abytSalt.Length)
        Assert.True(Crypto.CompareHashes(Crypto.HashPassword("secret", abytSalt), Crypto.HashPassword("secret", abytSalt)))
        Assert.False(Crypto.CompareHashes(Crypto.HashPassword("secret", abytSalt), Crypto.HashPassword("Secret", abytSalt)))
        ' A seven-byte salt is expected to give Nothing rather than a hash.
        Assert.Null(Crypto.HashPassword("secret", New Byte(6) {}))
        ' Arrays of different lengths compare unequal.
        Assert.False(Crypto.CompareHashes(New Byte() {1, 2, 3}, New Byte() {1, 2}))
        ' The supervisor hash is salted: the same password hashes differently each time.
        Assert.NotEqual(Crypto.GeneratePasswordHash("pw"), Crypto.GeneratePasswordHash("pw"))
    End Sub

End Class
