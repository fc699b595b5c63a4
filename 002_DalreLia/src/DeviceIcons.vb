Imports System.Runtime.InteropServices


''' <summary>
''' A static cache of device bitmaps. Each bitmap is a resource image for a device type, optionally
''' greyed out and overlaid with small adorner images for an icon variant.
''' </summary>
Public Class DeviceIcons

    ''' <summary>
    ''' The private constructor stops the class being instantiated, since every member is Shared.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Each name spells out its variant: Disabled greys the base image, Update adds an overlay
    ''' top-left, Add adds one bottom-right, and Missing adds one bottom-left.
    ''' </summary>
    Public Enum IconType
        Regular
        RegularAdd
        RegularUpdate
        RegularUpdateAdd
        Disabled
        DisabledAdd
        DisabledUpdate
        DisabledUpdateAdd
        DisabledMissing
        DisabledUpdateMissing
    End Enum

    Private Enum Position
        TopLeft
        TopRight
        BottomLeft
        BottomRight
    End Enum

    ''' <summary>
    ''' The same Bitmap instance is handed to every caller who asks for that device and icon type,
    ''' so callers must not dispose it or draw on it.
    ''' </summary>
    Public Shared Function Icon(ByVal dtDeviceType As DeviceType, ByVal itIconType As IconType) As Bitmap
        ' Find it
        Dim iIcon As Bitmap = GetIcon(dtDeviceType, itIconType)
        ' Create it if needed (and add it to our collection)
        If iIcon Is Nothing Then
            ' Two threads that miss the cache at once may each build and add an entry. GetIcon
            ' returns the first one it finds.
            iIcon = CreateIcon(dtDeviceType, itIconType)
        End If
        Return iIcon
    End Function

    ''' <summary>
    ''' Entries are searched linearly and matched on both the device type and the icon type.
    ''' </summary>
    Private Shared ms_lstIcons As New Generic.List(Of IconEntry)

    Private Shared Function GetIcon(ByVal dtDeviceType As DeviceType, ByVal itIconType As IconType) As Bitmap

        SyncLock ms_lstIcons

            ' Search for it
            For Each ieEntry As IconEntry In ms_lstIcons

                If ieEntry.DeviceType = dtDeviceType AndAlso ieEntry.IconType = itIconType Then
                    Return ieEntry.Bitmap
                End If

            Next

            ' Fail
            Return Nothing

        End SyncLock

    End Function

    ''' <summary>
    ''' Each base resource is cloned into 32bpp ARGB. That gives a separate bitmap to modify, a
    ''' pixel format that MakeDisabled's byte layout relies on, and a format Graphics.FromImage
    ''' accepts, since indexed formats are refused.
    ''' </summary>
    Private Shared Function CreateIcon(ByVal dtDeviceType As DeviceType, ByVal itIconType As IconType) As Bitmap

        Dim bmpIcon As Bitmap = Nothing

        Select Case dtDeviceType

            Case DeviceType.Unknown
                bmpIcon = My.Resources.DeviceIcon_Unknown.Clone( _
                    New Rectangle(0, 0, My.Resources.DeviceIcon_Unknown.Width, My.Resources.DeviceIcon_Unknown.Height), _
                    Imaging.PixelFormat.Format32bppArgb)

            Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
                bmpIcon = My.Resources.DeviceIcon_Stocktake.Clone( _
                    New Rectangle(0, 0, My.Resources.DeviceIcon_Stocktake.Width, My.Resources.DeviceIcon_Stocktake.Height), _
                    Imaging.PixelFormat.Format32bppArgb)

            Case DeviceType.PriceCheckKiosk
                bmpIcon = My.Resources.DeviceIcon_PriceCheck.Clone( _
                    New Rectangle(0, 0, My.Resources.DeviceIcon_PriceCheck.Width, My.Resources.DeviceIcon_PriceCheck.Height), _
                    Imaging.PixelFormat.Format32bppArgb)

            Case DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
                bmpIcon = My.Resources.DeviceIcon_Printer.Clone( _
                    New Rectangle(0, 0, My.Resources.DeviceIcon_Printer.Width, My.Resources.DeviceIcon_Printer.Height), _
                    Imaging.PixelFormat.Format32bppArgb)

            Case DeviceType.CombinedStocktakeShelfLabel
                bmpIcon = My.Resources.DeviceIcon_Combined.Clone( _
                    New Rectangle(0, 0, My.Resources.DeviceIcon_Combined.Width, My.Resources.DeviceIcon_Combined.Height), _
                    Imaging.PixelFormat.Format32bppArgb)

            ' Device types without their own artwork fall back to the unknown-device image.
            Case Else
                bmpIcon = My.Resources.DeviceIcon_Unknown.Clone( _
                    New Rectangle(0, 0, My.Resources.DeviceIcon_Unknown.Width, My.Resources.DeviceIcon_Unknown.Height), _
                    Imaging.PixelFormat.Format32bppArgb)

        End Select

        Select Case itIconType

            Case IconType.RegularAdd
                AddPlus(bmpIcon, Position.BottomRight)

            Case IconType.RegularUpdate
                AddUpdate(bmpIcon, Position.TopLeft)

            Case IconType.RegularUpdateAdd
                AddUpdate(bmpIcon, Position.TopLeft)
                AddPlus(bmpIcon, Position.BottomRight)

            ' Disabled variants are greyed before any adorner is drawn, so the adorners keep their
            ' colours.
            Case IconType.Disabled
                MakeDisabled(bmpIcon)

            Case IconType.DisabledAdd
                MakeDisabled(bmpIcon)
                AddPlus(bmpIcon, Position.BottomRight)

            Case IconType.DisabledUpdate
                MakeDisabled(bmpIcon)
                AddUpdate(bmpIcon, Position.TopLeft)

            Case IconType.DisabledUpdateAdd
                MakeDisabled(bmpIcon)
                AddUpdate(bmpIcon, Position.TopLeft)
                AddPlus(bmpIcon, Position.BottomRight)

            Case IconType.DisabledMissing
                MakeDisabled(bmpIcon)
                AddExclamation(bmpIcon, Position.BottomLeft)

            Case IconType.DisabledUpdateMissing
                MakeDisabled(bmpIcon)
                AddUpdate(bmpIcon, Position.TopLeft)
                AddExclamation(bmpIcon, Position.BottomLeft)

            ' Regular leaves the cloned base image unchanged.
            Case IconType.Regular

        End Select


        ' Finally add the icon to our list
        SyncLock ms_lstIcons
            ' The bitmap is built outside the lock and only the insert is locked, so slow drawing
            ' does not block lookups.
            ms_lstIcons.Add(New IconEntry(dtDeviceType, itIconType, bmpIcon))
        End SyncLock

        Return bmpIcon

    End Function

#Region "Image Manipulators"

    Private Shared Sub AddPlus(ByVal bBitmap As Bitmap, ByVal pPosition As Position)

        ' Get the position
        Using gGraphics As Graphics = Graphics.FromImage(bBitmap)
            ' The adorner is drawn at its natural size. The corner point comes from
            ' GetAdornerPoint.
            gGraphics.DrawImage( _
                My.Resources.Adorner_Plus, _
                GetAdornerPoint(bBitmap.Size, My.Resources.Adorner_Plus.Size, pPosition))
            gGraphics.Flush()
        End Using


    End Sub

    Private Shared Sub AddExclamation(ByVal bBitmap As Bitmap, ByVal pPosition As Position)

        ' Get the position
        Using gGraphics As Graphics = Graphics.FromImage(bBitmap)
            gGraphics.DrawImage( _
                My.Resources.Adorner_Exclamation, _
                GetAdornerPoint(bBitmap.Size, My.Resources.Adorner_Exclamation.Size, pPosition))
            gGraphics.Flush()
        End Using

    End Sub

    Private Shared Sub AddUpdate(ByVal bBitmap As Bitmap, ByVal pPosition As Position)

        ' Get the position
        Using gGraphics As Graphics = Graphics.FromImage(bBitmap)
            gGraphics.DrawImage( _
                My.Resources.Adorner_Update, _
                GetAdornerPoint(bBitmap.Size, My.Resources.Adorner_Update.Size, pPosition))
            gGraphics.Flush()
        End Using

    End Sub

    ''' <summary>
    ''' Pale greyscale: each pixel's weighted luminance is encoded with the sRGB transfer curve and
    ''' then squeezed into the upper half of the range. Alpha is left untouched.
    ''' </summary>
    Private Shared Sub MakeDisabled(ByVal bBitmap As Bitmap)

        ' Stores our current row
        Dim abytRow(bBitmap.Width * 4 - 1) As Byte
        ' Lock the bits
        Dim bdData As Imaging.BitmapData = bBitmap.LockBits( _
            New Rectangle(0, 0, bBitmap.Width, bBitmap.Height), _
            Imaging.ImageLockMode.ReadWrite, _
            Imaging.PixelFormat.Format32bppArgb)

        ' Pixel iterators, the offset of the current pixel and its colour components
        Dim iX As Integer
        ' The row buffer holds exactly Width*4 bytes. Any stride padding is skipped because each
        ' row is addressed by Scan0 + Stride*iY.
        Dim iY As Integer
        Dim iStart As Integer
        Dim fR, fG, fB, fIntensity As Single

        ' Do shading on our image
        For iY = 0 To bBitmap.Height - 1

            ' Copy this row into our array, process it
            Marshal.Copy(bdData.Scan0 + bdData.Stride * iY, abytRow, 0, abytRow.Length)

            ' Start at the first pixel of the row
            iStart = 0

            ' In memory, 32bpp ARGB pixels are ordered B, G, R, A, so offsets 0, 1 and 2 hold
            ' blue, green and red.
            For iX = 0 To bdData.Width - 1

                ' Get the value for this pixel
                fR = abytRow(iStart + 2) / 255.0!
                fG = abytRow(iStart + 1) / 255.0!
                fB = abytRow(iStart + 0) / 255.0!


                ' Luma weights 0.3/0.59/0.11 keep green brightest, so pure green (0,255,0) gives
                ' an intensity of 0.59.
                fIntensity = fR * 0.3 + fG * 0.59 + fB * 0.11
                ' The standard sRGB encoding curve: a linear segment for very dark values and a
                ' 1/2.4 power curve above 0.0031308.
                If fIntensity <= 0.0031308 Then
                    fIntensity = fIntensity * 12.92
                Else
                    fIntensity = 1.055 * fIntensity ^ (1.0 / 2.4) - 0.055
                End If
                ' Maps 0..1 onto 0.5..1. Black becomes 0.5, which CInt rounds to 128. White stays
                ' at 1.0, which gives 255.
                fIntensity = 0.5 + (fIntensity / 2.0!)

                ' All three colour bytes get the same value, so the pixel is grey. The clamp keeps
                ' float rounding inside 0..255.
                abytRow(iStart + 2) = Math.Min(255, Math.Max(0, CInt(fIntensity * 255.0!)))
                abytRow(iStart + 1) = Math.Min(255, Math.Max(0, CInt(fIntensity * 255.0!)))
                abytRow(iStart + 0) = Math.Min(255, Math.Max(0, CInt(fIntensity * 255.0!)))

                iStart += 4

            Next

            ' Copy the processed row back
            Marshal.Copy( _
                abytRow, 0, bdData.Scan0 + bdData.Stride * iY, abytRow.Length)

        Next

        ' Unlocking writes the edited rows back into the bitmap, which is then ready for the
        ' Graphics drawing that follows.
        bBitmap.UnlockBits(bdData)

    End Sub

    ''' <summary>
    ''' Corners are found by subtraction. For example, a 32x32 bitmap with a 16x16 adorner at
    ''' BottomRight gives (16,16). An adorner larger than the bitmap gives negative coordinates.
    ''' </summary>
    Private Shared Function GetAdornerPoint(ByVal sBitmapSize As Size, _
                                    ByVal sAdornerSize As Size, _
                                    ByVal pPosition As Position) As Point


        Select Case pPosition

            Case Position.TopLeft
                Return New Point(0, 0)

            Case Position.TopRight
                Return New Point(sBitmapSize.Width - sAdornerSize.Width, 0)

            Case Position.BottomLeft
                Return New Point(0, sBitmapSize.Height - sAdornerSize.Height)

            Case Position.BottomRight
                Return New Point(sBitmapSize.Width - sAdornerSize.Width, _
                                 sBitmapSize.Height - sAdornerSize.Height)

        End Select

    End Function

#End Region

    ''' <summary>
    ''' An immutable cache key and value: a device type and icon type together with the finished
    ''' bitmap.
    ''' </summary>
    Private Class IconEntry

        Public ReadOnly Property DeviceType As DeviceType
        Public ReadOnly Property IconType As IconType
        Public ReadOnly Property Bitmap As Bitmap

        Public Sub New(ByVal dtDeviceType As DeviceType, ByVal itIconType As IconType, ByVal bBitmap As Bitmap)
            Me.DeviceType = dtDeviceType
            Me.IconType = itIconType
            Me.Bitmap = bBitmap
        End Sub

    End Class

End Class
