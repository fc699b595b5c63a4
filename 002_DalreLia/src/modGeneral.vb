' Reads barcode and product rows from CSV files into record binding lists, dropping repeats by
' key, and compares network endpoints by port and raw address bytes. Both loaders open the file
' read-only with shared read access and parse each row through CsvReader into records. A second
' pass then keeps the first row seen for each key and removes the later ones. The product loader
' accepts three row shapes and reports a rejected row only by writing its first field to the
' console.
Imports System.IO
Imports System.Net
Imports DalreLia.Database

Module modGeneral

    ' Import Barcode data from CSV.
    Public Function LoadBarcodeCsv(ByVal strPath As String) As RecordBindingList(Of SmBarcode)

        Dim rblBarcodes As New RecordBindingList(Of SmBarcode)()

        Using fsStream As New FileStream(strPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using csvReader As New CsvReader(fsStream)
                Dim asLine As String()
                While Not csvReader.EndOfStream
                    asLine = csvReader.ReadLine
                    ' A row with fewer than two fields throws IndexOutOfRangeException, which
                    ' leaves the method; the second field is passed first to the SmBarcode
                    ' constructor.
                    rblBarcodes.Add(New SmBarcode(asLine(1), asLine(0)))
                End While
            End Using
        End Using

        ' Find duplicates.
        Dim lstBarcodes As New List(Of SmBarcode)
        ' Holds the keys already seen, so a later barcode equal to one in this list is queued for
        ' removal; for rows A, B, A the third row is removed and A, B remain.
        Dim lstUniqueBarcodes As New List(Of String)
        For Each barBarcode As SmBarcode In rblBarcodes
            If lstUniqueBarcodes.Contains(barBarcode.Barcode) Then
                lstBarcodes.Add(barBarcode)
            Else
                lstUniqueBarcodes.Add(barBarcode.Barcode)
            End If
        Next

        ' Purge duplicates.
        For Each barBarcode As SmBarcode In lstBarcodes
            rblBarcodes.Remove(barBarcode)
        Next

        Return rblBarcodes
    End Function

    ' Import Price Level data from CSV.
    Public Function LoadProductCsv(ByVal strPath As String) As RecordBindingList(Of SmProduct)

        Dim rblProducts As New RecordBindingList(Of SmProduct)()

        Using fsStream As New FileStream(strPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using csvReader As New CsvReader(fsStream)
                Dim asLine As String()
                While Not csvReader.EndOfStream
                    asLine = csvReader.ReadLine

                    ' With five fields, fields 0 and 1, the price, and fields 3 and 4 are passed,
                    ' and the remaining constructor arguments are Nothing.
                    If asLine.Length = 5 Then
                        Dim decPrice As Decimal
                        ' The price is parsed with the current culture, and a row whose price
                        ' fails to parse is skipped with only its first field written to the
                        ' console.
                        If Decimal.TryParse(asLine(2), decPrice) Then
                            rblProducts.Add(New SmProduct(asLine(0), asLine(1), decPrice, Nothing, asLine(3), asLine(4), Nothing, Nothing))
                        Else
                            Console.WriteLine(asLine(0))
                        End If
                    ElseIf asLine.Length = 7 Then
                        Dim decPrice As Decimal
                        If Decimal.TryParse(asLine(2), decPrice) Then

                            Dim decGp As Nullable(Of Decimal)
                            If String.IsNullOrEmpty(asLine(3)) Then
                                decGp = Nothing
                            Else
                                Dim decParsedGp As Decimal
                                If Decimal.TryParse(asLine(3), decParsedGp) Then
                                    decGp = decParsedGp
                                Else
                                    decGp = Nothing
                                End If
                            End If

                            Dim dtSupplyDate As Nullable(Of Date)
                            If String.IsNullOrEmpty(asLine(6)) Then
                                dtSupplyDate = Nothing
                            Else
                                Dim dtParsedSupplyDate As Date
                                If Date.TryParse(asLine(6), dtParsedSupplyDate) Then
                                    dtSupplyDate = dtParsedSupplyDate
                                Else
                                    dtSupplyDate = Nothing
                                End If
                            End If

                            rblProducts.Add(New SmProduct(asLine(0), asLine(1), decPrice, decGp, asLine(4), asLine(5), dtSupplyDate, Nothing))
                        Else
                            Console.WriteLine(asLine(0))
                        End If
                    ElseIf asLine.Length = 8 Then
                        Dim decPrice As Decimal
                        If Decimal.TryParse(asLine(2), decPrice) Then
                            Dim decGp As Nullable(Of Decimal)
                            If String.IsNullOrEmpty(asLine(3)) Then
                                decGp = Nothing
                            Else
                                Dim decParsedGp As Decimal
                                If Decimal.TryParse(asLine(3), decParsedGp) Then
                                    decGp = decParsedGp
                                Else
                                    decGp = Nothing
                                End If
                            End If

                            Dim dtSupplyDate As Nullable(Of Date)
                            If String.IsNullOrEmpty(asLine(6)) Then
                                dtSupplyDate = Nothing
                            Else
                                Dim dtParsedSupplyDate As Date
                                If Date.TryParse(asLine(6), dtParsedSupplyDate) Then
                                    dtSupplyDate = dtParsedSupplyDate
                                Else
                                    dtSupplyDate = Nothing
                                End If
                            End If

                            rblProducts.Add(New SmProduct(asLine(0), asLine(1), decPrice, decGp, asLine(4), asLine(5), dtSupplyDate, asLine(7)))
                        Else
                            Console.WriteLine(asLine(0))
                        End If
                    Else
                        ' A row with any other field count is skipped after its first field is
                        ' logged.
                        Console.WriteLine(asLine(0))
                    End If
                End While
            End Using
        End Using

        ' Find duplicates.
        Dim lstProducts As New List(Of SmProduct)
        ' Duplicates are detected by ProductCode only, so two rows with the same code but
        ' different prices leave just the first.
        Dim lstUniqueProducts As New List(Of String)
        For Each proProduct As SmProduct In rblProducts
            If lstUniqueProducts.Contains(proProduct.ProductCode) Then
                lstProducts.Add(proProduct)
            Else
                lstUniqueProducts.Add(proProduct.ProductCode)
            End If
        Next

        ' Purge duplicates.
        For Each proProduct As SmProduct In lstProducts
            rblProducts.Remove(proProduct)
        Next

        Return rblProducts
    End Function

    ' Compare two IPEndPoints to see if they are equal.
    Public Function CompareIPEndPoint(iepEndpoint1 As System.Net.IPEndPoint, iepEndpoint2 As System.Net.IPEndPoint)
        ' Check Port.
        If iepEndpoint1.Port <> iepEndpoint2.Port Then
            Return False
        End If

        ' Check Address.
        If Not CompareIPAddress(iepEndpoint1.Address, iepEndpoint2.Address) Then
            Return False
        End If

        Return True
    End Function

    ' Compare two IPAddresses to see if they are equal.
    Public Function CompareIPAddress(iaAddress1 As System.Net.IPAddress, iaAddress2 As System.Net.IPAddress) As Boolean
        ' Comparing raw bytes means an IPv4 address never matches an IPv6 one, even an IPv4-mapped
        ' form, since their arrays are 4 and 16 bytes long.
        Dim abytAddress1 As Byte() = iaAddress1.GetAddressBytes
        Dim abytAddress2 As Byte() = iaAddress2.GetAddressBytes

        ' When the lengths differ, execution reaches End Function and the Boolean default False is
        ' returned.
        If abytAddress1.Length = abytAddress2.Length Then
            Dim intByte1 As Integer
            Dim blnReturn As Boolean
            For intByte1 = 0 To abytAddress1.Length - 1
                blnReturn = True
                If abytAddress1(intByte1) <> abytAddress2(intByte1) Then
                    blnReturn = False
                    Exit For
                End If
            Next

            Return blnReturn
        End If
    End Function

End Module
