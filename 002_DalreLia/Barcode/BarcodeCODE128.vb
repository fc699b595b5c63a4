Imports System.Text
Imports SkiaSharp
Imports System.Runtime.InteropServices

''' <summary>
''' Turns a string into Code 128 symbol values, then bar and space widths, then one byte per module,
''' and finally a bitmap whose rows are the modules.
''' </summary>
Public Class BarcodeCODE128
    ' Barcode data array.
    ' Each character consists of 6 bars
    Private Class Code128Data
        ''' <summary>
        ''' Widths alternate bar, space, bar and so on, starting with a bar. Each entry is 1 to 4
        ''' modules wide.
        ''' </summary>
        Private m_abytWidthData() As Byte
        Public ReadOnly Property WidthData() As Byte()
            Get
                Return m_abytWidthData
            End Get
        End Property

        Public Sub New(ByVal ParamArray abytWidthData() As Byte)
            m_abytWidthData = abytWidthData
        End Sub
    End Class

    ' Array of barcode patterns for symbol values 0-106
    Private Shared ReadOnly m_cdChars() As Code128Data = BuildBarcodeData()
    ''' <summary>
    ''' Indexed by mode number: 0 is code set a, 1 is b, 2 is c.
    ''' </summary>
    Private Shared ReadOnly m_intStart() As Integer = {103, 104, 105} ' start patterns for a, b, c
    ''' <summary>
    ''' Indexed as (current mode, target mode). The value is the switch symbol to emit, and -1 marks
    ''' staying in the same mode. For example (1, 2) gives 99, which switches from b to c.
    ''' </summary>
    Private Shared ReadOnly m_intCodeSwitch(,) As Integer = {{-1, 100, 99}, {101, -1, 99}, {101, 100, -1}} ' switching character rules
    ''' <summary>
    ''' This is the only pattern with seven widths. It spans 13 modules, while every other symbol
    ''' spans 11.
    ''' </summary>
    Private Shared ReadOnly m_intStop As Integer = 106 ' stop pattern

    ''' <summary>
    ''' The array position is the symbol value, so entries must stay in order and all 107 must be
    ''' present.
    ''' </summary>
    Private Shared Function BuildBarcodeData() As Code128Data()
        Return New Code128Data() {
            New Code128Data(2, 1, 2, 2, 2, 2),
            New Code128Data(2, 2, 2, 1, 2, 2),
            New Code128Data(2, 2, 2, 2, 2, 1),
            New Code128Data(1, 2, 1, 2, 2, 3),
            New Code128Data(1, 2, 1, 3, 2, 2),
            New Code128Data(1, 3, 1, 2, 2, 2),
            New Code128Data(1, 2, 2, 2, 1, 3),
            New Code128Data(1, 2, 2, 3, 1, 2),
            New Code128Data(1, 3, 2, 2, 1, 2),
            New Code128Data(2, 2, 1, 2, 1, 3),
            New Code128Data(2, 2, 1, 3, 1, 2),
            New Code128Data(2, 3, 1, 2, 1, 2),
            New Code128Data(1, 1, 2, 2, 3, 2),
            New Code128Data(1, 2, 2, 1, 3, 2),
            New Code128Data(1, 2, 2, 2, 3, 1),
            New Code128Data(1, 1, 3, 2, 2, 2),
            New Code128Data(1, 2, 3, 1, 2, 2),
            New Code128Data(1, 2, 3, 2, 2, 1),
            New Code128Data(2, 2, 3, 2, 1, 1),
            New Code128Data(2, 2, 1, 1, 3, 2),
            New Code128Data(2, 2, 1, 2, 3, 1),
            New Code128Data(2, 1, 3, 2, 1, 2),
            New Code128Data(2, 2, 3, 1, 1, 2),
            New Code128Data(3, 1, 2, 1, 3, 1),
            New Code128Data(3, 1, 1, 2, 2, 2),
            New Code128Data(3, 2, 1, 1, 2, 2),
            New Code128Data(3, 2, 1, 2, 2, 1),
            New Code128Data(3, 1, 2, 2, 1, 2),
            New Code128Data(3, 2, 2, 1, 1, 2),
            New Code128Data(3, 2, 2, 2, 1, 1),
            New Code128Data(2, 1, 2, 1, 2, 3),
            New Code128Data(2, 1, 2, 3, 2, 1),
            New Code128Data(2, 3, 2, 1, 2, 1),
            New Code128Data(1, 1, 1, 3, 2, 3),
            New Code128Data(1, 3, 1, 1, 2, 3),
            New Code128Data(1, 3, 1, 3, 2, 1),
            New Code128Data(1, 1, 2, 3, 1, 3),
            New Code128Data(1, 3, 2, 1, 1, 3),
            New Code128Data(1, 3, 2, 3, 1, 1),
            New Code128Data(2, 1, 1, 3, 1, 3),
            New Code128Data(2, 3, 1, 1, 1, 3),
            New Code128Data(2, 3, 1, 3, 1, 1),
            New Code128Data(1, 1, 2, 1, 3, 3),
            New Code128Data(1, 1, 2, 3, 3, 1),
            New Code128Data(1, 3, 2, 1, 3, 1),
            New Code128Data(1, 1, 3, 1, 2, 3),
            New Code128Data(1, 1, 3, 3, 2, 1),
            New Code128Data(1, 3, 3, 1, 2, 1),
            New Code128Data(3, 1, 3, 1, 2, 1),
            New Code128Data(2, 1, 1, 3, 3, 1),
            New Code128Data(2, 3, 1, 1, 3, 1),
            New Code128Data(2, 1, 3, 1, 1, 3),
            New Code128Data(2, 1, 3, 3, 1, 1),
            New Code128Data(2, 1, 3, 1, 3, 1),
            New Code128Data(3, 1, 1, 1, 2, 3),
            New Code128Data(3, 1, 1, 3, 2, 1),
            New Code128Data(3, 3, 1, 1, 2, 1),
            New Code128Data(3, 1, 2, 1, 1, 3),
            New Code128Data(3, 1, 2, 3, 1, 1),
            New Code128Data(3, 3, 2, 1, 1, 1),
            New Code128Data(3, 1, 4, 1, 1, 1),
            New Code128Data(2, 2, 1, 4, 1, 1),
            New Code128Data(4, 3, 1, 1, 1, 1),
            New Code128Data(1, 1, 1, 2, 2, 4),
            New Code128Data(1, 1, 1, 4, 2, 2),
            New Code128Data(1, 2, 1, 1, 2, 4),
            New Code128Data(1, 2, 1, 4, 2, 1),
            New Code128Data(1, 4, 1, 1, 2, 2),
            New Code128Data(1, 4, 1, 2, 2, 1),
            New Code128Data(1, 1, 2, 2, 1, 4),
            New Code128Data(1, 1, 2, 4, 1, 2),
            New Code128Data(1, 2, 2, 1, 1, 4),
            New Code128Data(1, 2, 2, 4, 1, 1),
            New Code128Data(1, 4, 2, 1, 1, 2),
            New Code128Data(1, 4, 2, 2, 1, 1),
            New Code128Data(2, 4, 1, 2, 1, 1),
            New Code128Data(2, 2, 1, 1, 1, 4),
            New Code128Data(4, 1, 3, 1, 1, 1),
            New Code128Data(2, 4, 1, 1, 1, 2),
            New Code128Data(1, 3, 4, 1, 1, 1),
            New Code128Data(1, 1, 1, 2, 4, 2),
            New Code128Data(1, 2, 1, 1, 4, 2),
            New Code128Data(1, 2, 1, 2, 4, 1),
            New Code128Data(1, 1, 4, 2, 1, 2),
            New Code128Data(1, 2, 4, 1, 1, 2),
            New Code128Data(1, 2, 4, 2, 1, 1),
            New Code128Data(4, 1, 1, 2, 1, 2),
            New Code128Data(4, 2, 1, 1, 1, 2),
            New Code128Data(4, 2, 1, 2, 1, 1),
            New Code128Data(2, 1, 2, 1, 4, 1),
            New Code128Data(2, 1, 4, 1, 2, 1),
            New Code128Data(4, 1, 2, 1, 2, 1),
            New Code128Data(1, 1, 1, 1, 4, 3),
            New Code128Data(1, 1, 1, 3, 4, 1),
            New Code128Data(1, 3, 1, 1, 4, 1),
            New Code128Data(1, 1, 4, 1, 1, 3),
            New Code128Data(1, 1, 4, 3, 1, 1),
            New Code128Data(4, 1, 1, 1, 1, 3),
            New Code128Data(4, 1, 1, 3, 1, 1),
            New Code128Data(1, 1, 3, 1, 4, 1),
            New Code128Data(1, 1, 4, 1, 3, 1),
            New Code128Data(3, 1, 1, 1, 4, 1),
            New Code128Data(4, 1, 1, 1, 3, 1),
            New Code128Data(2, 1, 1, 4, 1, 2),
            New Code128Data(2, 1, 1, 2, 1, 4),
            New Code128Data(2, 1, 1, 2, 3, 2),
            New Code128Data(2, 3, 3, 1, 1, 1, 2),
            New Code128Data(2, 1, 1, 1, 3, 3)
        }
    End Function

    ''' <summary>
    ''' Each module becomes byScale rows of intWidth pixels, so the bars run across the width and
    ''' the code reads along the height.
    ''' </summary>
    Public Shared Function CompileBarcodeBitmapVertical(strData As String, intWidth As Integer, intAvailableHeight As Integer, scWhite As SKColor, scBlack As SKColor) As SKBitmap
        Dim abytSourceBars() As Byte = CompileBarcode(strData)
        ' The quotient rounds down. For example, "AB" gives 4 symbols of 11 modules plus the
        ' 13-module stop, which is 57 modules. With a height of 200 that gives a scale of 3 and
        ' 171 rows. CByte throws OverflowException if the quotient is above 255.
        Dim byScale As Byte = CByte(Math.Floor(intAvailableHeight / abytSourceBars.Length))
        Dim intNewHeight As Integer = abytSourceBars.Length * byScale
        Dim ascTargetBars(intWidth * intNewHeight) As SKColor

        ' After reversing, the start symbol lands in the bottom rows and the stop symbol in the
        ' top rows.
        Array.Reverse(abytSourceBars) 'seems we need this

        Dim intArrayPos As Integer = 0
        ' build target bitmap
        For intOuter = 0 To abytSourceBars.Length - 1
            ' Any non-zero value is a bar, and zero is a space.
            Dim bySourceByte As Byte = abytSourceBars(intOuter)
            For intMiddle = 0 To byScale - 1
                If bySourceByte <> 0 Then
                    For intInner = 0 To intWidth - 1
                        ascTargetBars(intArrayPos) = scBlack
                        intArrayPos += 1
                    Next
                Else
                    For intInner = 0 To intWidth - 1
                        ascTargetBars(intArrayPos) = scWhite
                        intArrayPos += 1
                    Next
                End If
            Next
        Next

        ' Create bitmap
        Dim bmTarget As SKBitmap = New SKBitmap(intWidth, intNewHeight, SKColorType.Rgb888x, SKAlphaType.Opaque)
        ' The array is pinned so the garbage collector cannot move it while Skia reads from its
        ' address.
        Dim gchPixels As GCHandle = GCHandle.Alloc(ascTargetBars, GCHandleType.Pinned)
        Try
            ' SKColor holds a 32-bit ARGB value, which lies in memory as B, G, R, A on
            ' little-endian Windows. That is why Bgra8888 is used to describe the array.
            Dim imageInfo = New SKImageInfo(bmTarget.Width, bmTarget.Height, SKColorType.Bgra8888, SKAlphaType.Unpremul)
            bmTarget.InstallPixels(imageInfo, gchPixels.AddrOfPinnedObject(), imageInfo.RowBytes)
            ' copy the pixels so the bitmap does not point into the array once it is unpinned
            Dim bmInstalled As SKBitmap = bmTarget
            bmTarget = bmInstalled.Copy()
            bmInstalled.Dispose()
        Finally
            ' This is freed only after the copy, which owns its own pixels.
            gchPixels.Free()
        End Try

        Return bmTarget
    End Function
    ''' <summary>
    ''' Each module becomes intScale columns of intHeight pixels, so the bars stand upright and the
    ''' code reads left to right, with intQuietZone modules of background on either side.
    ''' </summary>
    Public Shared Function CompileBarcodeBitmapHorizontalFixedScale(strData As String, intHeight As Integer, intScale As Integer, scWhite As SKColor, scBlack As SKColor, intQuietZone As Integer) As SKBitmap
        Dim abytSourceBars() As Byte = CompileBarcode(strData)
        Dim bmTarget As New SKBitmap((abytSourceBars.Length + 2 * intQuietZone) * intScale, intHeight, SKColorType.Rgb888x, SKAlphaType.Opaque)
        Using cvTarget As New SKCanvas(bmTarget), pBar As New SKPaint With {.Color = scBlack}
            cvTarget.Clear(scWhite)
            For intOuter = 0 To abytSourceBars.Length - 1
                If abytSourceBars(intOuter) <> 0 Then
                    cvTarget.DrawRect((intQuietZone + intOuter) * intScale, 0, intScale, intHeight, pBar)
                End If
            Next
        End Using
        Return bmTarget
    End Function
    ''' <summary>
    ''' Returns one byte per module, with 255 for a bar and 0 for a space. For example, widths 2, 1,
    ''' 2 become 255, 255, 0, 255, 255.
    ''' </summary>
    Public Shared Function CompileBarcode(ByVal strData As String) As Byte()
        Dim lstBarcodeData As New List(Of Byte)
        Dim abytWidths As Byte() = CompileCode128BarcodeWidths(strData)
        Dim byColor As Byte = 255 ' initial black and white color, alernates in for loop below.
        ' We have an array of widths, now we have to convert it to an array of black and white with lengths
        ' equivalent to the width of the black or white bar
        For intOuter = 0 To abytWidths.Length - 1
            'fill list with color proper number of times
            For intInner = 0 To abytWidths(intOuter) - 1
                lstBarcodeData.Add(byColor)
            Next
            ' Not on a Byte flips every bit, so 255 and 0 swap exactly.
            byColor = Not byColor ' switch color for next element
        Next
        Return lstBarcodeData.ToArray
    End Function

    Private Shared Function CompileCode128BarcodeWidths(ByVal strData As String) As Byte()
        Return GetCode128Widths(GetCode128Symbols(strData))
    End Function

    ''' <summary>
    ''' The result is the start symbol, the data symbols, the checksum and the stop symbol. Only
    ''' code sets b and c are ever chosen.
    ''' </summary>
    Private Shared Function GetCode128Symbols(ByVal strData As String) As List(Of Integer)
        ' CODE128 encoding has three "modes" - a, b and c
        ' Modes a and b are a single byte character code, mode c is a double byte numeric
        ' Using numerics only you can get barcode approx. 30% smaller
        Dim lstBarcodeChars As New List(Of Char)
        Dim lstSymbols As New List(Of Integer)
        Dim intStartMode As Integer
        Dim intCurMode As Integer

        ' Nothing here throws for an empty string: it still yields start b, checksum 1 (104 mod
        ' 103) and stop.
        lstBarcodeChars.AddRange(strData.ToCharArray)

        'see if we must start with "b" or "c", make sure there are at least 2 chars in case we blow up the char array
        If lstBarcodeChars.Count > 1 AndAlso IsNumber(lstBarcodeChars(0)) AndAlso IsNumber(lstBarcodeChars(1)) Then
            'start with code set c
            lstSymbols.Add(m_intStart(2))
            intStartMode = 2
        Else
            'start with code set b
            lstSymbols.Add(m_intStart(1))
            intStartMode = 1
        End If

        intCurMode = intStartMode
        For intOuter = 0 To lstBarcodeChars.Count - 1
            If intCurMode = 1 Then
                ' Switching into c costs one symbol, so it happens only when at least three digits
                ' lie ahead.
                If lstBarcodeChars.Count > intOuter + 2 AndAlso IsNumber(lstBarcodeChars(intOuter)) AndAlso IsNumber(lstBarcodeChars(intOuter + 1)) AndAlso IsNumber(lstBarcodeChars(intOuter + 2)) Then
                    'in code set b, but should switch into code set c
                    lstSymbols.Add(m_intCodeSwitch(1, 2))
                    intCurMode = 2
                    lstSymbols.Add(EncodeCodeC(lstBarcodeChars(intOuter), lstBarcodeChars(intOuter + 1)))
                    ' Skips the second digit of the pair. The For loop then steps past it.
                    intOuter += 1
                Else
                    'stay in code set b
                    lstSymbols.Add(EncodeCodeB(lstBarcodeChars(intOuter)))
                End If
            ElseIf intCurMode = 2 Then
                ' A single last character cannot form a pair, so it goes back to code set b. For
                ' example, "12345" becomes start c, 12, 34, switch to b, then 5.
                If lstBarcodeChars.Count <= intOuter + 1 Then
                    lstSymbols.Add(m_intCodeSwitch(2, 1))
                    intCurMode = 1
                    lstSymbols.Add(EncodeCodeB(lstBarcodeChars(intOuter)))
                ElseIf IsNumber(lstBarcodeChars(intOuter)) AndAlso IsNumber(lstBarcodeChars(intOuter + 1)) Then
                    'in code set c and can stay in it
                    lstSymbols.Add(EncodeCodeC(lstBarcodeChars(intOuter), lstBarcodeChars(intOuter + 1)))
                    intOuter += 1 'skip index for added char
                Else
                    ' Any non-digit in code set c forces a switch back to b.
                    lstSymbols.Add(m_intCodeSwitch(2, 1))
                    intCurMode = 1
                    lstSymbols.Add(EncodeCodeB(lstBarcodeChars(intOuter)))
                End If
            End If
        Next
        ' The checksum covers the start and data symbols only, so it must be added before the stop
        ' symbol.
        lstSymbols.Add(CalculateCode128Checksum(lstSymbols))
        lstSymbols.Add(m_intStop)
        Return lstSymbols
    End Function

    ''' <summary>
    ''' Both characters must be ASCII digits. For example, "4" and "7" give 4*10+7 = 47.
    ''' </summary>
    Private Shared Function EncodeCodeC(ByVal chrChar1 As Char, ByVal chrChar2 As Char) As Integer
        ' this only works if both chars are numbers
        Return (AscW(chrChar1) - &H30) * 10 + (AscW(chrChar2) - &H30)
    End Function

    Private Shared Function EncodeCodeB(ByVal chrChar As Char) As Integer
        ' For example, a space gives 0 and "A" (65) gives 33. The result is used directly as a
        ' table index, so it must fall within 0 to 106.
        Return AscW(chrChar) - &H20
    End Function

    ''' <summary>
    ''' Only ASCII 0 to 9 count here, unlike Char.IsDigit, which also accepts other Unicode digits.
    ''' </summary>
    Private Shared Function IsNumber(ByVal chrChar As Char) As Boolean
        Return chrChar >= "0"c AndAlso chrChar <= "9"c
    End Function

    ''' <summary>
    ''' For example, {104, 33, 34} gives 104 + 33*1 + 34*2 = 205, and 205 mod 103 = 102. The result
    ''' is always 0 to 102, so it fits in a Byte.
    ''' </summary>
    Private Shared Function CalculateCode128Checksum(ByVal lstValues As List(Of Integer)) As Byte
        ' Multiply successive symbol values by their position, starting with 1 after the start code.
        ' Total the result and take mod(103), according to standard.
        Dim intXSum As Integer = lstValues(0) 'start with the first char

        ' The weight equals the list index because the start symbol sits at index 0.
        For intOuter As Integer = 1 To lstValues.Count - 1 'dont count first element in array
            intXSum += lstValues(intOuter) * intOuter
        Next
        Return CByte(intXSum Mod 103)
    End Function

    Private Shared Function GetCode128Widths(ByVal lstValues As List(Of Integer)) As Byte()
        ' Use lookup table to get width of each character.
        Dim lstBarWidths As New List(Of Byte)

        For Each intValue In lstValues
            ' Each symbol value is used directly as an index into the width table.
            lstBarWidths.AddRange(m_cdChars(intValue).WidthData)
        Next
        Return lstBarWidths.ToArray
    End Function
End Class
