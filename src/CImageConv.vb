Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

''' <summary>
''' Converts scanned page bitmaps for e-book output and analyses their layout. All members are
''' shared and keep no state between calls. Most routines lock a bitmap, copy its pixels into a
''' managed byte array, change that array, and then copy it back or into a new bitmap. The save path
''' goes from SaveImage or GetSaveImageBuff to ConvImage, which uses Sharp, GetGrayGamma and
''' GetDither, and then to an encoder found through GetMimeType and GetEncoderInfo. The layout path
''' turns a channel into a row-major Boolean mask with GetBW, where pixel (x, y) sits at x + y * w.
''' GetEdge, GetChainLinesX/Y, GetMinRectEX, Trim, GetLinerX/Y, GetLinearHiLo and BigSpot then work
''' on that mask, and GetPointAngle turns fitted points into a skew angle.
''' </summary>
Public Class CImageConv
    ''' <summary>
    ''' One byte per channel, used as a (x, y) grid by Sharp and makeConvolution. Sharp fills the
    ''' fields in buffer byte order, so R always holds the first byte of each pixel.
    ''' </summary>
    Structure RGB
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
    End Structure

    ''' <summary>
    ''' Selects the output format; GetMimeExt and GetMimeType turn each member into a file extension
    ''' and an encoder MIME string.
    ''' </summary>
    Enum eMime
        JPEG
        GIF
        PNG
        BMP
        TIFF
    End Enum
    ''' <summary>
    ''' Quantisation modes read by GetDither: no dither is a fixed threshold, パターンディザ is a 2x2
    ''' ordered pattern taken from the aBit table, and 誤差分散 scales the threshold test by a Rnd draw,
    ''' so its output depends on the random sequence.
    ''' </summary>
    Enum eディザ
        ディザなし
        パターンディザ
        誤差分散
    End Enum
    ''' <summary>
    ''' Interpolation choices that GetInterpolationMode maps one to one onto the GDI+
    ''' InterpolationMode values, with SDefault giving Default.
    ''' </summary>
    Enum e補間法
        Low
        NearestNeighbor
        Bilinear
        Bicubic
        SDefault
        High
        HighQualityBilinear
        HighQualityBicubic
    End Enum
    ''' <summary>
    ''' Weighted mix of 2:4:1 over 7, so the result can never go above 255 and the clamps only
    ''' guard. Example: (100, 200, 50) gives (200 + 800 + 50) / 7 = 150. The "/" divides in floating
    ''' point and the value is rounded when it is stored in the Integer.
    ''' </summary>
    Public Shared Function RGB2Gray(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As Byte
        Dim gray As Integer
        gray = (2 * R + 4 * G + B) / 7
        If gray < 0 Then
            Return 0
        ElseIf gray > 255 Then
            Return 255
        Else
            Return gray
        End If
    End Function

    ''' <summary>
    ''' Applies the power curve 255 * (gray / 255) ^ gamma. A gamma of 0 or 1 returns the input
    ''' unchanged. Gamma above 1 darkens: 128 with gamma 2 gives 0.502^2 * 255, about 64. Gamma
    ''' below 1 brightens: 64 with gamma 0.5 gives about 128.
    ''' </summary>
    Public Shared Function GetGrayGamma(ByVal gray As Byte, ByVal gamma As Single) As Byte
        If gamma = 0 OrElse gamma = 1 Then Return gray
        Dim dRet As Single = (gray / 255) ^ gamma
        Dim iRet As Integer = dRet * 255.0

        ' The Single to Integer conversion rounds, so the result is clamped to the Byte range
        ' before it is returned.
        If iRet >= 255 Then
            Return 255
        ElseIf dRet <= 0 Then
            Return 0
        Else
            Return iRet
        End If
    End Function

    ''' <summary>
    ''' Sharpens a pixel buffer in place. The first three bytes of every pixel go into an RGB grid,
    ''' which is copied into a grid one pixel larger on each side and convolved by makeConvolution.
    ''' The result is written back to the same offsets, so any fourth byte and the row padding stay
    ''' untouched. inpBDBitWide is the number of bytes per pixel and inpBDStride the number of bytes
    ''' per row.
    ''' </summary>
    Public Shared Sub Sharp(ByRef pInp() As Byte, ByVal inpBDStride As Integer, ByVal inpBDBitWide As Integer, ByVal Width As Integer, ByVal Height As Integer)
        Dim TempRGB As RGB(,)
        Dim pTemp(Width - 1, Height - 1) As RGB
        'Group By Single Color 
        Dim pPadded(Width + 1, Height + 1) As RGB
        Dim y1 As Integer
        Dim x1 As Integer
        Dim pIndex As Integer

        For y1 = 0 To Height - 1
            For x1 = 0 To Width - 1
                pIndex = inpBDStride * y1 + x1 * inpBDBitWide
                pTemp(x1, y1).R = pInp(pIndex)
                pTemp(x1, y1).G = pInp(pIndex + 1)
                pTemp(x1, y1).B = pInp(pIndex + 2)
            Next
        Next

        ' Shifts every pixel by one in both directions, so padded index (x + 1, y + 1) holds pixel
        ' (x, y) and indices 0, Width + 1 and Height + 1 form the border.
        For y1 = 0 To Height - 1
            'ROW Fisrt
            For x1 = 0 To Width - 1
                pPadded(x1 + 1, y1 + 1) = pTemp(x1, y1)
            Next
        Next
        ' Copies the first and last real rows into the top and bottom padding rows. Because x1
        ' runs over the padded width, the corner cells are filled too. This must run after the
        ' interior copy.
        For x1 = 0 To Width + 1
            pPadded(x1, 0) = pPadded(x1, 1)
            pPadded(x1, Height + 1) = pPadded(x1, Height)
        Next
        ' Copies the edge columns into the left and right padding columns, for padded rows 1
        ' through Height, which hold the real rows.
        For y1 = 1 To Height
            'ROW Fisrt
            pPadded(0, y1) = pPadded(1, y1)
            pPadded(Width + 1, y1) = pPadded(Width, y1)
        Next

        ' Returns a new unpadded Width x Height grid, so reading pPadded and writing the output
        ' never overlap.
        TempRGB = makeConvolution(pPadded, Width, Height)


        For y1 = 0 To Height - 1
            For x1 = 0 To Width - 1
                pIndex = inpBDStride * y1 + x1 * inpBDBitWide
                pInp(pIndex) = TempRGB(x1, y1).R
                pInp(pIndex + 1) = TempRGB(x1, y1).G
                pInp(pIndex + 2) = TempRGB(x1, y1).B

            Next
        Next


    End Sub

    ''' <summary>
    ''' Applies a 3x3 sharpening kernel to a padded grid. pdata must measure (Width + 2) x (Height +
    ''' 2), and output pixel (i, j) reads pdata(i + m + 1, j + n + 1) for m and n from -1 to 1. The
    ''' weights add up to 1.0, so flat areas keep their value. Example: a centre of 150 with four
    ''' neighbours of 100 gives 330 - 120 = 210, which lifts the contrast at edges.
    ''' </summary>
    Public Shared Function makeConvolution(ByRef pdata(,) As RGB, ByVal Width As Integer, ByVal Height As Integer) As RGB(,)

        Dim tempRGB(Width - 1, Height - 1) As RGB
        Dim i, j As Integer
        Dim dblBlue, dblGreen, dblRed As Double
        Dim intBlue, intGreen, intRed As Integer

        Dim rgb1 As RGB
        ' The centre weight is 2.2 and the four direct neighbours are each -0.3. The diagonal
        ' weights are zero, so the padded corners never affect the result, and the kernel is
        ' symmetric, so the order of the indices a(m + 1, n + 1) does not matter.
        Dim a(,) As Double = {{0, -0.3, 0}, {-0.3, 2.2, -0.3}, {0, -0.3, 0}}


        For j = 0 To Height - 1
            For i = 0 To Width - 1
                dblRed = 0.00
                dblGreen = 0.00
                dblBlue = 0.00

                For n As Integer = -1 To 1
                    For m As Integer = -1 To 1

                        rgb1 = pdata(i + m + 1, j + n + 1)
                        dblRed += rgb1.R * a(m + 1, n + 1)
                        dblGreen += rgb1.G * a(m + 1, n + 1)
                        dblBlue += rgb1.B * a(m + 1, n + 1)
                    Next m
                Next n

                ' The Double to Integer conversion rounds, then each channel is clamped to 0..255
                ' so that overshoot near edges saturates instead of wrapping around.
                intRed = dblRed
                If (intRed < 0) Then
                    intRed = 0
                End If

                If (intRed > 255) Then
                    intRed = 255
                End If
                intGreen = dblGreen
                If (intGreen < 0) Then
                    intGreen = 0
                End If

                If (intGreen > 255) Then
                    intGreen = 255
                End If
                intBlue = dblBlue
                If (intBlue < 0) Then
                    intBlue = 0
                End If

                If (intBlue > 255) Then
                    intBlue = 255
                End If
                tempRGB(i, j).R = intRed
                tempRGB(i, j).G = intGreen
                tempRGB(i, j).B = intBlue
            Next i
        Next j

        Return tempRGB

    End Function


    ''' <summary>
    ''' Locks the bitmap in its own pixel format and copies all Stride * Height bytes out. It runs
    ''' the buffer overload on that copy and then writes the bytes back in place.
    ''' </summary>
    Public Shared Sub SetGamma(ByRef img As Bitmap, ByVal Gamma As Single)
        Dim pData As BitmapData = img.LockBits(New Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadWrite, img.PixelFormat)
        Dim pTopData As IntPtr = pData.Scan0
        Dim iBDStride As Integer = pData.Stride
        ' The bytes per pixel are estimated as Stride / Width rounded. Example: width 101 at 24bpp
        ' has a stride of 304, and 304 / 101 rounds to 3.
        Dim iBDBitWide As Integer = CInt(iBDStride / pData.Width)
        Dim srcLen As Integer = pData.Height * pData.Stride
        Dim srcBuff(srcLen - 1) As Byte
        Marshal.Copy(pTopData, srcBuff, 0, srcLen)

        SetGamma(srcBuff, img.Width, img.Height, iBDStride, iBDBitWide, Gamma)

        Marshal.Copy(srcBuff, 0, pTopData, srcLen)
        img.UnlockBits(pData)
    End Sub

    ''' <summary>
    ''' With fewer than 4 bytes per pixel, the curve is applied to every byte of the buffer,
    ''' including the row padding. Otherwise only the first three bytes of each pixel change, so the
    ''' fourth byte keeps its value.
    ''' </summary>
    Public Shared Sub SetGamma(ByRef pInp() As Byte, ByVal w As Integer, ByVal h As Integer, ByVal inpBDStride As Integer, ByVal inpBDBitWide As Integer, ByVal Gamma As Single)
        Dim index As Integer
        Dim line, pIndex As Integer

        If inpBDBitWide < 4 Then
            For index = 0 To pInp.Length - 1
                pInp(index) = GetGrayGamma(pInp(index), Gamma)
            Next
        Else
            For line = 0 To h - 1
                For index = 0 To w - 1
                    pIndex = inpBDStride * line + index * inpBDBitWide
                    For i As Integer = 0 To 2
                        pInp(pIndex + i) = GetGrayGamma(pInp(pIndex + i), Gamma)
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rotates the image about its centre by rAngle degrees onto a white 32bpp canvas of the same
    ''' size. Corners that turn outside the canvas are cut off, and areas the source no longer
    ''' covers stay white. The angle is negated before RotateAt because GDI+ turns positive angles
    ''' clockwise on screen.
    ''' </summary>
    Public Shared Function ImageRole(ByRef img As Bitmap, ByVal rAngle As Double, ByVal Inter As InterpolationMode) As Bitmap

        Dim g As Graphics
        Dim oldTransform As Matrix
        Dim tempRotate As Bitmap
        Dim rWidth As Integer = img.Width
        Dim rHeight As Integer = img.Height
        Dim RotateMatrix As Matrix
        Dim p As PointF

        tempRotate = New Bitmap(rWidth, rHeight, PixelFormat.Format32bppRgb)


        g = Graphics.FromImage(tempRotate)
        g.Clear(Color.White)
        ' The current transform is saved here and restored before the Graphics object is disposed.
        oldTransform = g.Transform
        RotateMatrix = New Matrix()
        g.ResetTransform()

        p = New PointF(CSng(rWidth / 2), CSng(rHeight / 2))
        RotateMatrix.RotateAt(CSng(-rAngle), p, MatrixOrder.Append)

        g.Transform = RotateMatrix
        g.InterpolationMode = Inter
        ' Draws the whole source through the rotation matrix, using the interpolation mode chosen
        ' by the caller.
        g.DrawImage(img, New Rectangle(0, 0, rWidth, rHeight), New Rectangle(0, 0, rWidth, rHeight), GraphicsUnit.Pixel)
        g.InterpolationMode = InterpolationMode.Default

        RotateMatrix.Dispose()

        g.Transform = oldTransform

        g.Dispose()
        Return tempRotate

    End Function
    ''' <summary>
    ''' Produces the bitmap to be saved. Depth 24 returns a clone, with gamma applied when Gamma is
    ''' not 1, and ignores sharpening, dithering and GrayMode. Any other depth reads the image as
    ''' 24bpp, sharpens it if asked, and takes one gray value per pixel: GrayMode 0 to 2 selects
    ''' that byte offset, and 3 mixes the three bytes through RGB2Gray. It then applies gamma and
    ''' packs the value into a new indexed bitmap with a matching gray palette.
    ''' </summary>
    Public Shared Function ConvImage(ByRef tempImage As Bitmap, ByVal Depth As Integer, ByVal Dither As eディザ, ByVal GrayMode As Integer, ByVal Gamma As Single, ByVal bSharp As Boolean) As Bitmap
        Dim i, j As Integer
        Dim iTempImage As Bitmap
        Dim FromAddr As IntPtr
        ' Dither pattern with one row per dot level from 0 to 4 and one column per position (x mod
        ' 2) + (y mod 2) * 2 in a 2x2 cell. Row k switches on k of the four cells, so a larger
        ' level brightens more of the cell.
        Dim aBit(,) As Integer = {{0, 0, 0, 0}, {0, 0, 1, 0}, {0, 0, 1, 1}, {1, 0, 1, 1}, {1, 1, 1, 1}}
        Dim pTempData As BitmapData
        Dim BitWide, Stride As Integer
        Dim DestStride As Integer
        Dim TempLen As Integer
        Dim SrcBuff(), TempBuff() As Byte
        Dim Pal As ColorPalette

        If Depth = 24 Then
            If Gamma = 1 Then
                Return DirectCast(tempImage.Clone, Bitmap)
            Else
                iTempImage = DirectCast(tempImage.Clone, Bitmap)
                SetGamma(iTempImage, Gamma)
                Return iTempImage
            End If
        End If

        ' Locking as Format24bppRgb makes GDI+ convert any source format to 3 bytes per pixel,
        ' stored as blue, green, red. This is what makes the offsets 0 to 2 valid below.
        pTempData = tempImage.LockBits(New Rectangle(0, 0, tempImage.Width, tempImage.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
        FromAddr = pTempData.Scan0
        Stride = pTempData.Stride

        BitWide = CInt(pTempData.Stride / pTempData.Width)

        TempLen = pTempData.Height * pTempData.Stride
        ' ReDim with TempLen as the upper bound gives TempLen + 1 elements, and only the first
        ' TempLen are filled.
        ReDim SrcBuff(TempLen)
        Marshal.Copy(FromAddr, SrcBuff, 0, TempLen)
        tempImage.UnlockBits(pTempData)

        If bSharp Then
            Sharp(SrcBuff, Stride, BitWide, tempImage.Width, tempImage.Height)
        End If

        ' GDI+ has no 2-bit or 3-bit indexed pixel format, so depths 2 and 3 use a 4bpp bitmap and
        ' only the lower palette entries are reached.
        Select Case Depth
            Case 1
                iTempImage = New Bitmap(tempImage.Width, tempImage.Height, PixelFormat.Format1bppIndexed)
            Case 2
                iTempImage = New Bitmap(tempImage.Width, tempImage.Height, PixelFormat.Format4bppIndexed)
            Case 3
                iTempImage = New Bitmap(tempImage.Width, tempImage.Height, PixelFormat.Format4bppIndexed)
            Case 4
                iTempImage = New Bitmap(tempImage.Width, tempImage.Height, PixelFormat.Format4bppIndexed)
            Case Else
                iTempImage = New Bitmap(tempImage.Width, tempImage.Height, PixelFormat.Format8bppIndexed)
        End Select

        ' The Palette property returns a copy, so the edited entries only take effect when the
        ' copy is assigned back after the Select.
        Pal = iTempImage.Palette
        With Pal
            Select Case Depth
                Case 1
                    .Entries(0) = Color.FromArgb(0, 0, 0)
                    .Entries(1) = Color.FromArgb(255, 255, 255)
                ' For depths 2 and 3, evenly spaced grays fill the levels GetDither can return,
                ' and every remaining entry is white. Depth 4 uses i * 17, which gives 16 steps
                ' from 0 to 255, and the 8bpp case maps index i to gray i.
                Case 2
                    .Entries(0) = Color.FromArgb(0, 0, 0)
                    .Entries(1) = Color.FromArgb(85, 85, 85)
                    .Entries(2) = Color.FromArgb(170, 170, 170)
                    .Entries(3) = Color.FromArgb(255, 255, 255)
                    For i = 4 To 15
                        .Entries(i) = Color.FromArgb(255, 255, 255)
                    Next
                Case 3
                    .Entries(0) = Color.FromArgb(0, 0, 0)
                    .Entries(1) = Color.FromArgb(36, 36, 36)
                    .Entries(2) = Color.FromArgb(72, 72, 72)
                    .Entries(3) = Color.FromArgb(108, 108, 108)
                    .Entries(4) = Color.FromArgb(144, 144, 144)
                    .Entries(5) = Color.FromArgb(180, 180, 180)
                    .Entries(6) = Color.FromArgb(216, 216, 216)
                    .Entries(7) = Color.FromArgb(255, 255, 255)
                    For i = 8 To 15
                        .Entries(i) = Color.FromArgb(255, 255, 255)
                    Next
                Case 4
                    For i = 0 To 15
                        .Entries(i) = Color.FromArgb(i * 17, i * 17, i * 17)
                    Next
                Case Else
                    For i = 0 To 255
                        .Entries(i) = Color.FromArgb(i, i, i)
                    Next
            End Select
        End With
        iTempImage.Palette = Pal

        ' Locks the new bitmap in its own indexed format; DestStride is the padded row width of
        ' that format.
        pTempData = iTempImage.LockBits(New Rectangle(0, 0, iTempImage.Width, iTempImage.Height), ImageLockMode.ReadWrite, iTempImage.PixelFormat)
        FromAddr = pTempData.Scan0
        DestStride = pTempData.Stride
        TempLen = pTempData.Height * pTempData.Stride
        ' ReDim fills the buffer with zeros, which the packing below relies on because it ORs each
        ' pixel into bytes that start empty.
        ReDim TempBuff(TempLen)

        Dim TempNo As Integer
        Dim BitmapNo As Integer
        Dim SepNo As Integer
        Dim iGray As Byte
        For j = 0 To iTempImage.Height - 1
            For i = 0 To iTempImage.Width - 1
                BitmapNo = Stride * j + i * BitWide
                If GrayMode = 3 Then
                    iGray = RGB2Gray(SrcBuff(BitmapNo + 2), SrcBuff(BitmapNo + 1), SrcBuff(BitmapNo))
                Else
                    iGray = SrcBuff(BitmapNo + GrayMode)
                End If
                ' Gamma is applied to the chosen gray value before quantisation; a Gamma of 0 or 1
                ' leaves it unchanged.
                iGray = GetGrayGamma(iGray, Gamma)
                Select Case Depth
                    Case 1
                        ' Packs eight pixels per byte with the leftmost pixel in bit 7. Example: i
                        ' = 10 goes into byte 1 of the row, shifted by 7 - 2 = 5. The subtraction
                        ' is evaluated before the shift.
                        SepNo = DestStride * j + i \ 8
                        TempNo = GetDither(aBit, iGray, Depth, Dither, i, j)
                        TempBuff(SepNo) = CByte(TempBuff(SepNo) Or (TempNo << 7 - (i Mod 8)))
                    Case 2, 3, 4
                        ' Packs two pixels per byte, with even x in the high nibble. Example: i =
                        ' 5 lands in the low nibble of byte 2.
                        SepNo = DestStride * j + i \ 2
                        TempNo = GetDither(aBit, iGray, Depth, Dither, i, j)
                        If i Mod 2 = 0 Then
                            TempBuff(SepNo) = CByte(TempBuff(SepNo) Or (TempNo << 4))
                        Else
                            TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo)
                        End If
                    Case Else
                        ' In 8bpp the palette index equals the gray level, so the gray value is
                        ' stored directly and is never dithered.
                        SepNo = DestStride * j + i
                        TempBuff(SepNo) = iGray
                End Select

            Next i
        Next j

        ' Copies back exactly TempLen bytes; the one extra array element is never written to the
        ' bitmap.
        Marshal.Copy(TempBuff, 0, FromAddr, TempLen)

        iTempImage.UnlockBits(pTempData)
        Return iTempImage
    End Function

    ''' <summary>
    ''' Uses the same gray selection, gamma and dither as ConvImage, but returns raw packed bytes
    ''' instead of a bitmap. For depth 24 it returns the 24bpp buffer with its GDI+ row padding,
    ''' after sharpening and gamma. For lower depths each row is packed to a whole number of bytes
    ''' with no 4-byte alignment, and depth 2 is packed as true 2-bit pixels, four per byte.
    ''' </summary>
    Public Shared Function ConvZLibBuff(ByRef tempImage As Bitmap, ByVal Depth As Integer, ByVal Dither As eディザ, ByVal GrayMode As Integer, ByVal Gamma As Single, ByVal bSharp As Boolean) As Byte()
        Dim i, j As Integer
        Dim ImageWidth As Integer = tempImage.Width
        Dim ImageHeight As Integer = tempImage.Height
        Dim pTempData As BitmapData
        Dim FromAddr As IntPtr
        Dim Stride As Integer
        Dim BitWide As Integer
        Dim TempLen As Integer
        Dim SrcBuff(), TempBuff() As Byte
        Dim TempNo As Integer
        Dim BitmapNo As Integer
        Dim SepNo As Integer
        Dim iGray As Byte
        Dim aBit(,) As Integer = {{0, 0, 0, 0}, {0, 0, 1, 0}, {0, 0, 1, 1}, {1, 0, 1, 1}, {1, 1, 1, 1}}

        pTempData = tempImage.LockBits(New Rectangle(0, 0, ImageWidth, ImageHeight), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
        FromAddr = pTempData.Scan0
        Stride = pTempData.Stride
        BitWide = CInt(Stride / pTempData.Width)

        TempLen = pTempData.Height * Stride
        ReDim SrcBuff(TempLen - 1)
        Marshal.Copy(FromAddr, SrcBuff, 0, TempLen)
        tempImage.UnlockBits(pTempData)

        If bSharp Then
            Sharp(SrcBuff, Stride, BitWide, tempImage.Width, tempImage.Height)
        End If


        If Depth = 24 Then
            If Gamma <> 1 Then SetGamma(SrcBuff, ImageWidth, ImageHeight, Stride, BitWide, Gamma)
            Return SrcBuff
        Else
            ' Depth 3 is promoted to 4, so it is packed as nibbles and GetDither then quantises it
            ' to 16 levels.
            If Depth = 3 Then Depth = 4
            Dim iBitWide, iLineByte, iBuffLen As Integer
            Dim aIndex As Integer

            ' Each row takes Width * Depth bits, rounded up to whole bytes. Example: width 10 at
            ' depth 2 is 20 bits, which is 2 whole bytes plus one more, so 3 bytes per row.
            iBitWide = ImageWidth * Depth
            iLineByte = iBitWide \ 8
            If ((iBitWide) Mod 8) > 0 Then
                iLineByte += 1
            End If
            iBuffLen = iLineByte * ImageHeight

            ReDim TempBuff(iBuffLen - 1)
            For j = 0 To ImageHeight - 1
                For i = 0 To ImageWidth - 1
                    BitmapNo = Stride * j + i * BitWide
                    aIndex = i * Depth
                    ' aIndex is the bit offset of the pixel within its row, and SepNo is the byte
                    ' that holds it.
                    SepNo = iLineByte * j + (i * Depth) \ 8
                    If GrayMode = 3 Then
                        iGray = RGB2Gray(SrcBuff(BitmapNo + 2), SrcBuff(BitmapNo + 1), SrcBuff(BitmapNo))
                    Else
                        iGray = SrcBuff(BitmapNo + GrayMode)
                    End If
                    iGray = GetGrayGamma(iGray, Gamma)

                    Select Case Depth
                        Case 1
                            TempNo = GetDither(aBit, iGray, Depth, Dither, i, j)
                            ' Sets one bit with the leftmost pixel in bit 7, as in ConvImage.
                            TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo << (7 - (aIndex Mod 8)))
                        Case 2
                            TempNo = GetDither(aBit, iGray, Depth, Dither, i, j)
                            ' At depth 2 the bit offset mod 8 is 0, 2, 4 or 6, which maps to
                            ' shifts of 6, 4, 2 and 0. Example: i = 5 has aIndex 10, so it goes
                            ' into byte 1 with a shift of 4.
                            Select Case aIndex Mod 8
                                Case 0
                                    TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo << 6)
                                Case 2
                                    TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo << 4)
                                Case 4
                                    TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo << 2)
                                Case 6
                                    TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo)
                            End Select
                        Case 4
                            TempNo = GetDither(aBit, iGray, Depth, Dither, i, j)
                            ' At depth 4 the bit offset mod 8 is 0 or 4, so even pixels take the
                            ' high nibble.
                            If aIndex Mod 8 = 0 Then
                                TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo << 4)
                            Else
                                TempBuff(SepNo) = CByte(TempBuff(SepNo) Or TempNo)
                            End If
                        Case Else
                            TempBuff(SepNo) = iGray
                    End Select
                Next i
            Next j
        End If
        Return TempBuff

    End Function

    ''' <summary>
    ''' Only creating the file is guarded, and a failure there returns False. Encoding runs in the
    ''' stream overload, and the stream is closed and disposed once that overload returns or throws.
    ''' </summary>
    Public Shared Function SaveImage(ByVal Filename As String, ByRef img As Bitmap, ByVal mime As CImageConv.eMime, ByVal Quality As Integer, ByVal Depth As Integer, ByVal Dither As eディザ, ByVal GrayMode As Integer, ByVal Ganme As Single, ByVal bSharp As Boolean) As Boolean
        Dim fn As FileStream
        Dim ret As Boolean

        Try
            fn = New System.IO.FileStream(Filename, FileMode.Create, FileAccess.Write)
        Catch ex As System.Exception
            Return False
        End Try
        Try
            ret = SaveImage(fn, img, mime, Quality, Depth, Dither, GrayMode, Ganme, bSharp)
        Finally
            fn.Close()
            fn.Dispose()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Converts the image with ConvImage and passes the ColorDepth (the requested Depth) and
    ''' Quality parameters to the encoder found for the MIME type. The temporary bitmap and the
    ''' parameters are disposed here. The caller keeps ownership of img and fn, and the function
    ''' always returns True when it completes.
    ''' </summary>
    Public Shared Function SaveImage(ByRef fn As System.IO.FileStream, ByRef img As Bitmap, ByVal mime As CImageConv.eMime, ByVal Quality As Integer, ByVal Depth As Integer, ByVal Dither As eディザ, ByVal GrayMode As Integer, ByVal Ganme As Single, ByVal bSharp As Boolean) As Boolean

        Dim Qparam As EncoderParameter
        Dim ClBitParam As EncoderParameter
        Dim ImgParam As EncoderParameters = New EncoderParameters(2)
        Dim tempImg As Bitmap = ConvImage(img, Depth, Dither, GrayMode, Ganme, bSharp)

        ClBitParam = New EncoderParameter(Encoder.ColorDepth, CLng(Depth))
        ImgParam.Param(0) = ClBitParam

        Qparam = New EncoderParameter(Encoder.Quality, CLng(Quality))
        ImgParam.Param(1) = Qparam
        tempImg.Save(fn, GetEncoderInfo(GetMimeType(mime)), ImgParam)

        tempImg.Dispose()
        Qparam.Dispose()
        ClBitParam.Dispose()
        ImgParam.Dispose()

        Return True

    End Function
    ''' <summary>
    ''' Runs the same conversion and encoding into a MemoryStream and returns the encoded bytes.
    ''' The caller's bitmap is left untouched.
    ''' </summary>
    Public Shared Function GetSaveImageBuff(ByRef img As Bitmap, ByVal mime As CImageConv.eMime, ByVal Quality As Integer, ByVal Depth As Integer, ByVal Dither As eディザ, ByVal GrayMode As Integer, ByVal Ganme As Single, ByVal bSharp As Boolean) As Byte()
        Dim Qparam As EncoderParameter
        Dim ClBitParam As EncoderParameter
        Dim fn As IO.MemoryStream = New IO.MemoryStream
        Dim ImgParam As EncoderParameters = New EncoderParameters(2)

        Dim tempImg As Bitmap = ConvImage(img, Depth, Dither, GrayMode, Ganme, bSharp)

        ClBitParam = New EncoderParameter(Encoder.ColorDepth, CLng(Depth))
        ImgParam.Param(0) = ClBitParam

        Qparam = New EncoderParameter(Encoder.Quality, CLng(Quality))
        ImgParam.Param(1) = Qparam
        tempImg.Save(fn, GetEncoderInfo(GetMimeType(mime)), ImgParam)

        tempImg.Dispose()
        Qparam.Dispose()
        ClBitParam.Dispose()
        ImgParam.Dispose()

        fn.Close()
        Return fn.ToArray

    End Function

    ''' <summary>
    ''' Returns the file extension for a format; any value not listed falls back to ".jpg".
    ''' </summary>
    Public Shared Function GetMimeExt(ByVal mime As CImageConv.eMime) As String
        Select Case mime
            Case CImageConv.eMime.BMP
                Return ".bmp"
            Case CImageConv.eMime.GIF
                Return ".gif"
            Case CImageConv.eMime.PNG
                Return ".png"
            Case CImageConv.eMime.TIFF
                Return ".tif"
            Case Else
                Return ".jpg"
        End Select
    End Function
    ''' <summary>
    ''' Returns the MIME string that GetEncoderInfo compares with the installed encoders; any value
    ''' not listed falls back to JPEG.
    ''' </summary>
    Public Shared Function GetMimeType(ByVal mime As CImageConv.eMime) As String
        Select Case mime
            Case CImageConv.eMime.BMP
                Return "image/bmp"
            Case CImageConv.eMime.GIF
                Return "image/gif"
            Case CImageConv.eMime.PNG
                Return "image/png"
            Case CImageConv.eMime.TIFF
                Return "image/tiff"
            Case Else
                Return "image/jpeg"
        End Select
    End Function
    ''' <summary>
    ''' Searches the installed GDI+ encoders in order and compares their MIME type exactly. It
    ''' returns Nothing when no encoder matches.
    ''' </summary>
    Public Shared Function GetEncoderInfo(ByVal mineType As String) As ImageCodecInfo

        For Each enc As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
            If enc.MimeType = mineType Then
                Return enc
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Quantises a gray value to a palette index. At depth 1, values below 32 are black and values
    ''' above 224 are white, whatever the mode. In between, the pattern mode looks up aBit(CInt(gray
    ''' / 52), position), where the level runs from 1 to 4. Example: gray 100 gives level 2, which
    ''' lights the two cells with odd y. The random mode returns 1 only when Rnd * gray reaches 128,
    ''' so gray 128 or lower is always black. The plain mode thresholds at 128.
    ''' </summary>
    Private Shared Function GetDither(ByRef pat(,) As Integer, ByVal iGray As Integer, ByVal iColorDepth As Integer, ByVal mode As eディザ, ByVal ix As Integer, ByVal iy As Integer) As Integer

        Dim iColorTable As Integer
        Dim iDot As Integer
        If iColorDepth = 1 Then
            If iGray < 32 Then
                Return 0
            ElseIf iGray > 224 Then
                Return 1
            End If
            Select Case mode
                Case eディザ.パターンディザ
                    iColorTable = (ix Mod 2) + (iy Mod 2) * 2
                    iDot = CInt(iGray / 52)
                    Return pat(iDot, iColorTable)
                Case eディザ.誤差分散
                    If (Rnd(1.0!) * iGray) < 128 Then
                        Return 0
                    Else
                        Return 1
                    End If
                Case Else
                    If iGray < 128 Then
                        Return 0
                    Else
                        Return 1
                    End If
            End Select
        End If

        ' Here "^" squares the depth. Depth 2 gives 3 steps with a level width of 64 and a half of
        ' 32; depth 4 gives 15 steps, a width of 16 and a half of 8. Values within half a level of
        ' either end snap to the first or last index.
        Dim iColorStep As Integer = iColorDepth ^ 2 - 1
        Dim iColorLevel As Integer = CInt(256 / (iColorDepth ^ 2))
        Dim iColorHalf As Integer = CInt(iColorLevel / 2)
        If iGray < iColorHalf Then
            Return 0
        ElseIf iGray > 256 - iColorHalf Then
            Return iColorStep
        Else
            ' The value is offset by half a level; its base index comes from the top bits and its
            ' position inside the level from the remainder. Example at depth 2, gray 150: 118
            ' gives a base of 1 and a remainder of 54, and the plain mode rounds up to index 2
            ' because 54 is at least 32.
            iGray = iGray - iColorHalf
            iDot = iGray Mod iColorLevel
            iGray = iGray >> (8 - iColorDepth)

            Select Case mode
                Case eディザ.パターンディザ
                    iColorTable = (ix Mod 2) + (iy Mod 2) * 2
                    ' Scales the remainder to a pattern row from 0 to 4. Example: 54 * 4 / 64 =
                    ' 3.375 rounds to 3, so three of the four cells round up.
                    iDot = CInt(iDot * 4 / iColorLevel)
                    If pat(iDot, iColorTable) Then iGray = iGray + 1
                Case eディザ.誤差分散
                    If (Rnd(1.0!) * iDot) >= iColorHalf Then iGray = iGray + 1
                Case Else
                    If iDot >= iColorHalf Then iGray = iGray + 1
            End Select
            ' Clamps the result so that rounding up never goes beyond the last palette index.
            If iGray >= iColorStep Then iGray = iColorStep

            Return iGray
        End If


    End Function

#Region "トーンカーブ"
    ''' <summary>
    ''' Builds a 256-bin histogram of byte offset ch in every 24bpp pixel; offsets 0, 1 and 2 are
    ''' blue, green and red. nMin becomes the first strict local peak found from the dark end, nMax
    ''' the first found from the bright end, and nHalf their midpoint. Example: bins 0, 5, 3 at
    ''' indices 0 to 2 give nMin = 1. If no peak is found, nMin and nMax keep the values the caller
    ''' passed in.
    ''' </summary>
    Public Shared Function GetHist(ByRef src As Bitmap, ByVal ch As Integer, ByRef nMin As Integer, ByRef nHalf As Integer, ByRef nMax As Integer) As Long()

        Dim i, j As Integer
        Dim w, h As Integer
        Dim BitWide, Stride As Integer
        Dim TempLen As Integer
        Dim SrcBuff() As Byte
        Dim pTempData As BitmapData
        Dim FromAddr As IntPtr
        Dim BitmapNo As Long
        Dim nHist(255) As Long
        Dim lTempBefo, lTempAfter As Long

        w = src.Width
        h = src.Height

        pTempData = src.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
        FromAddr = pTempData.Scan0
        Stride = pTempData.Stride

        BitWide = CInt(pTempData.Stride / pTempData.Width)

        TempLen = h * pTempData.Stride
        ReDim SrcBuff(TempLen - 1)
        Marshal.Copy(FromAddr, SrcBuff, 0, TempLen)
        src.UnlockBits(pTempData)

        For j = 0 To h - 1
            BitmapNo = Stride * j + ch
            For i = 0 To w - 1
                nHist(SrcBuff(BitmapNo)) += 1
                BitmapNo += BitWide
            Next i
        Next j

        lTempBefo = 0
        lTempAfter = 0
        For i = 0 To 255
            ' At step i, lTempAfter holds bin i - 1 and lTempBefo holds bin i - 2, so the test
            ' finds a bin higher than both of its neighbours.
            If lTempBefo < lTempAfter And nHist(i) < lTempAfter Then
                nMin = i - 1
                Exit For
            Else
                lTempBefo = lTempAfter
                lTempAfter = nHist(i)
            End If
        Next i

        lTempBefo = 0
        lTempAfter = 0
        For i = 255 To 0 Step -1
            If lTempBefo < lTempAfter And nHist(i) < lTempAfter Then
                nMax = i + 1
                Exit For
            Else
                lTempBefo = lTempAfter
                lTempAfter = nHist(i)
            End If
        Next i
        nHalf = CInt((nMin + nMax) / 2)

        Return nHist

    End Function
    ''' <summary>
    ''' Stretches the levels so that nMin maps to 0, nHalf to about 128 and nMax to 255. The peaks
    ''' are found by GetHist unless all three values are given. It returns False and leaves the
    ''' bitmap alone when the mapping would be the identity or when the three points are not
    ''' strictly distinct. On success the original bitmap is disposed and a new 24bpp bitmap is put
    ''' into the ByRef src.
    ''' </summary>
    Public Shared Function SetLevel(ByRef src As Bitmap, ByVal ch As Integer, Optional ByVal Min As Integer = -1, Optional ByVal Half As Integer = -1, Optional ByVal Max As Integer = -1) As Boolean

        If src Is Nothing Then Return False
        Dim i, j As Integer
        Dim nHist() As Long
        Dim nMin, nHalf, nMax As Integer
        Dim dUp, dDw As Double
        Dim w, h As Integer
        Dim BitWide, Stride As Integer
        Dim TempLen As Integer
        Dim SrcBuff() As Byte
        Dim pTempData As BitmapData
        Dim FromAddr As IntPtr
        Dim BitmapNo As Long
        Dim nTemp(255) As Byte
        Dim BitNext As Long

        Dim pDestData As BitmapData
        Dim DestAddr As IntPtr


        If Min = -1 Or Half = -1 Or Max = -1 Then
            nHist = GetHist(src, ch, nMin, nHalf, nMax)
        Else
            nMin = Min
            nHalf = Half
            nMax = Max
        End If
        ' nMin, nHalf and nMax start at 0 when GetHist finds no peak, so the test on the next line
        ' also rejects that case.
        If nMin = 0 And nHalf = 127 And nMax = 255 Then Return False
        If nMin >= nMax Or nMax = nHalf Or nHalf = nMin Then Return False

        w = src.Width
        h = src.Height

        pTempData = src.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
        FromAddr = pTempData.Scan0
        Stride = pTempData.Stride

        BitWide = CInt(Stride / pTempData.Width)

        TempLen = h * Stride
        ReDim SrcBuff(TempLen - 1)
        Marshal.Copy(FromAddr, SrcBuff, 0, TempLen)
        src.UnlockBits(pTempData)

        ' Builds the lookup table with separate slopes below and above nHalf. Example: 20/120/220
        ' gives two slopes of 1.27, so 70 maps to 64, 120 maps to 129, and 220 maps to 256, which
        ' is clamped to 255.
        dUp = 127 / (nMax - nHalf)
        dDw = 127 / (nHalf - nMin)
        For i = 0 To 255
            BitNext = IIf(i < nHalf, (i - nMin) * dDw, (i - nHalf + 1) * dUp + 128)
            If BitNext < 0 Then BitNext = 0
            If BitNext > 255 Then BitNext = 255
            nTemp(i) = CByte(BitNext)
        Next i

        ' The table is applied to every byte of each pixel, so all channels are stretched by a
        ' curve measured on channel ch alone; row padding bytes are skipped.
        For j = 0 To h - 1
            BitmapNo = Stride * j
            For i = 0 To w - 1
                For BitNext = 0 To BitWide - 1
                    SrcBuff(BitmapNo + BitNext) = nTemp(SrcBuff(BitmapNo + BitNext))
                Next BitNext
                BitmapNo += BitWide
            Next i
        Next j

        ' Disposing here invalidates every other reference the caller still holds to the old
        ' bitmap.
        src.Dispose()
        src = New Bitmap(w, h, PixelFormat.Format24bppRgb)
        pDestData = src.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
        DestAddr = pDestData.Scan0

        Marshal.Copy(SrcBuff, 0, DestAddr, TempLen)

        src.UnlockBits(pDestData)

        Return True

    End Function
#End Region

#Region "画像判定"
    ''' <summary>
    ''' Treats the image as colour when any of count + 1 randomly sampled pixels differs between
    ''' green and red, or between blue and red, by more than fact. The default samples 11 pixels, so
    ''' a mostly gray page with small colour areas can still return False, and repeated calls can
    ''' disagree.
    ''' </summary>
    Public Shared Function IsColor(ByRef rImage As Bitmap, Optional ByVal fact As UShort = 30, Optional ByVal count As UShort = 10) As Boolean
        Dim i As Integer
        Dim x, y As Integer
        Dim Col As Color
        For i = 0 To count
            x = CInt(Rnd(1.0!) * (rImage.Width - 1))
            y = CInt(Rnd(1.0!) * (rImage.Height - 1))

            Col = rImage.GetPixel(x, y)

            If Math.Abs(CInt(Col.G) - Col.R) > fact OrElse Math.Abs(CInt(Col.B) - Col.R) > fact Then
                Return True
            End If

        Next
        Return False

    End Function
#End Region

#Region "Image→Bitmap"
    ''' <summary>
    ''' Redraws the image into a new bitmap of the requested format at the same pixel size.
    ''' Graphics.FromImage throws for indexed formats, so an indexed target format cannot be used
    ''' here.
    ''' </summary>
    Public Shared Function GetImage(ByRef img As Bitmap, ByVal PixelFormat As PixelFormat) As Bitmap
        Dim tmp As Bitmap
        Dim g As Graphics
        tmp = New Bitmap(img.Width, img.Height, PixelFormat)
        g = Graphics.FromImage(tmp)
        g.DrawImage(img, New RectangleF(0, 0, img.Width, img.Height), New RectangleF(0, 0, img.Width, img.Height), GraphicsUnit.Pixel)
        g.Dispose()
        Return tmp
    End Function
#End Region

#Region "二値化して配列に"
    ''' <summary>
    ''' Returns a copy of the pixel bytes converted to the requested format. Stride and BitWide are
    ''' passed back ByRef and used by the caller for indexing; BitWide is Stride / Width rounded,
    ''' which gives 3 for 24bpp at ordinary widths.
    ''' </summary>
    Public Shared Function GetBitImage(ByRef src As Bitmap, ByRef Stride As Integer, ByRef BitWide As Integer, ByVal PixelFormat As PixelFormat) As Byte()
        Dim pTempData As BitmapData
        Dim FromAddr As IntPtr
        Dim TempLen As Integer
        Dim SrcBuff() As Byte

        pTempData = src.LockBits(New Rectangle(0, 0, src.Width, src.Height), ImageLockMode.ReadOnly, PixelFormat)
        FromAddr = pTempData.Scan0
        Stride = pTempData.Stride

        BitWide = CInt(Stride / pTempData.Width)

        TempLen = src.Height * Stride
        ReDim SrcBuff(TempLen - 1)
        Marshal.Copy(FromAddr, SrcBuff, 0, TempLen)
        src.UnlockBits(pTempData)

        Return SrcBuff
    End Function
    ''' <summary>
    ''' Reads the bitmap as 24bpp and builds a mask from byte offset ch.
    ''' </summary>
    Public Shared Function GetBW(ByRef src As Bitmap, ByVal iBWLevel As Integer, ByVal ch As Integer) As Boolean()
        Dim Stride, BitWide As Integer
        Dim Buff() As Byte = GetBitImage(src, Stride, BitWide, PixelFormat.Format24bppRgb)

        Return GetBW(Buff, src.Width, src.Height, Stride, BitWide, iBWLevel, ch)
    End Function

    ''' <summary>
    ''' Marks a pixel True (dark) when its channel byte is strictly below iBWLevel. Example: with a
    ''' level of 128, a byte of 127 is True and 128 is False. Any offset outside the buffer is left
    ''' False.
    ''' </summary>
    Public Shared Function GetBW(ByRef BitImage() As Byte, ByVal w As Integer, ByVal h As Integer, ByVal stride As Integer, ByVal bitWide As Integer, ByVal iBWLevel As Integer, ByVal ch As Integer) As Boolean()
        Dim i, j As Integer
        Dim BitmapNo As Integer
        Dim ret() As Boolean
        ReDim ret(w * h - 1)
        For j = 0 To h - 1
            For i = 0 To w - 1
                BitmapNo = stride * j + i * bitWide
                If BitmapNo + ch < BitImage.Length Then
                    If BitImage(BitmapNo + ch) < iBWLevel Then
                        ret(i + j * w) = True
                    End If
                End If
            Next
        Next
        Return ret
    End Function


#End Region

#Region "Bit配列→Bitmap"
    ''' <summary>
    ''' Draws a mask as a 32bpp image with True as opaque black and False as opaque white. Four
    ''' bytes are written for each element in order, which matches the rows because a 32bpp stride
    ''' is always Width * 4. The mask must not have more than w * h elements.
    ''' </summary>
    Public Shared Function GetBWImage(ByRef bw() As Boolean, ByVal w As Integer, ByVal h As Integer) As Bitmap
        Dim rBitmap As Bitmap
        Dim nIndex As Integer
        Dim rBitmapBit As BitmapData
        Dim rFromAddr As IntPtr
        Dim rByteLen As Integer
        Dim Bytes() As Byte
        Dim i As Integer

        rBitmap = New Bitmap(w, h, PixelFormat.Format32bppArgb)
        rBitmapBit = rBitmap.LockBits(New Rectangle(0, 0, rBitmap.Width, rBitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)

        rFromAddr = rBitmapBit.Scan0
        rByteLen = rBitmap.Height * rBitmapBit.Stride
        ReDim Bytes(rByteLen - 1)

        nIndex = 0
        For i = 0 To bw.Length - 1
            If bw(i) = False Then
                Bytes(nIndex) = 255
                nIndex += 1
                Bytes(nIndex) = 255
                nIndex += 1
                Bytes(nIndex) = 255
                nIndex += 1
            Else
                Bytes(nIndex) = 0
                nIndex += 1
                Bytes(nIndex) = 0
                nIndex += 1
                Bytes(nIndex) = 0
                nIndex += 1
            End If
            Bytes(nIndex) = 255
            nIndex += 1
        Next i
        Marshal.Copy(Bytes, 0, rFromAddr, rByteLen)

        rBitmap.UnlockBits(rBitmapBit)
        Return rBitmap
    End Function
#End Region

#Region "Boolean配列から外縁の抜き出し"
    ''' <summary>
    ''' Marks the dark pixels that border light ones. Both passes compare each pixel with its right
    ''' or lower neighbour. w2b marks the dark pixel entered after a light one, and b2w marks the
    ''' dark pixel just before a light one. Example: in a row F F T T F, w2b marks index 2 and b2w
    ''' marks index 3. Light pixels are never marked.
    ''' </summary>
    Public Shared Function GetEdge(ByRef BW() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal w2b As Boolean, ByVal b2w As Boolean) As Boolean()
        Dim x, y As Integer
        Dim ret() As Boolean
        ReDim ret(w * h - 1)

        For x = 0 To w - 2
            For y = 0 To h - 1
                If BW(x + y * w) <> BW(x + 1 + y * w) Then
                    If w2b And BW(x + y * w) = False Then
                        ret(x + 1 + y * w) = True
                    End If
                    If b2w And BW(x + y * w) = True Then
                        ret(x + y * w) = True
                    End If
                End If
            Next y
        Next x

        For y = 0 To h - 2
            For x = 0 To w - 1
                If BW(x + y * w) <> BW(x + (y + 1) * w) Then
                    If w2b And BW(x + y * w) = False Then
                        ret(x + (y + 1) * w) = True
                    End If
                    If b2w And BW(x + y * w) = True Then
                        ret(x + y * w) = True
                    End If
                End If
            Next x
        Next y
        Return ret
    End Function
#End Region

#Region "ページ領域の抜き出し"
    ''' <summary>
    ''' Finds horizontal line runs on rows 1 to h - 2, so that rows j - 1 and j + 1 always exist. A
    ''' run continues over a False pixel when the pixel above or below it is True, which bridges
    ''' gaps of one row. Runs whose span Ex - sx is greater than len are set True in ret. Example:
    ''' with len 10, a run from 5 to 20 marks 16 pixels. The method never clears ret, so X and Y
    ''' results can collect in one array.
    ''' </summary>
    Public Shared Sub GetChainLinesX(ByRef ret() As Boolean, ByRef BW() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal len As Integer)
        Dim i, j, k As Integer
        Dim sx, Ex As Integer

        For j = 1 To h - 2
            sx = -1
            Ex = -1
            For i = 0 To w - 1
                If BW(i + j * w) Then
                    If sx = -1 Then
                        sx = i
                    End If
                    Ex = i
                Else
                    If sx > -1 And (BW(i + (j - 1) * w) Or BW(i + (j + 1) * w)) Then
                        Ex = i
                    Else
                        If Ex - sx > len Then
                            For k = sx To Ex
                                ret(k + j * w) = True
                            Next k
                        End If
                        sx = -1
                        Ex = -1
                    End If
                End If
            Next
            ' Flushes a run that reaches the end of the row, since the loop only closes runs when
            ' it meets a False pixel.
            If Ex - sx > len Then
                For k = sx To Ex
                    ret(k + j * w) = True
                Next k
            End If
        Next
    End Sub
    ''' <summary>
    ''' The vertical counterpart of GetChainLinesX: it scans columns 1 to w - 2 top to bottom and
    ''' bridges a gap when the pixel to the left or right is True.
    ''' </summary>
    Public Shared Sub GetChainLinesY(ByRef ret() As Boolean, ByRef BW() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal len As Integer)
        Dim i, j, k As Integer
        Dim sy, Ey As Integer

        For j = 1 To w - 2
            sy = -1
            Ey = -1
            For i = 0 To h - 1
                If BW(j + i * w) Then
                    If sy = -1 Then
                        sy = i
                    End If
                    Ey = i
                Else
                    If sy <> -1 And (BW(j - 1 + i * w) Or BW(j + 1 + i * w)) Then
                        Ey = i
                    Else
                        If Ey - sy > len Then
                            For k = sy To Ey
                                ret(j + k * w) = True
                            Next k
                        End If
                        sy = -1
                        Ey = -1
                    End If
                End If
            Next
            If Ey - sy > len Then
                For k = sy To Ey
                    ret(j + k * w) = True
                Next k
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shrinks the rectangle one edge at a time (left, then right, top and bottom) until the edge
    ''' line holds more than limit consecutive True pixels. Example: with limit 5, a column with 6
    ''' dark pixels in a row stops the left scan. The top and bottom scans only cover the columns
    ''' already found. It returns Rectangle.Empty as soon as two opposite edges cross.
    ''' </summary>
    Public Shared Function GetMinRectEX(ByRef BW() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal rSrcRectF As RectangleF, ByVal limit As Integer) As Rectangle
        Dim sX As Integer = CInt(rSrcRectF.Left)
        Dim eX As Integer = CInt(rSrcRectF.Right)
        Dim sY As Integer = CInt(rSrcRectF.Top)
        Dim eY As Integer = CInt(rSrcRectF.Bottom)
        Dim i, j As Integer
        Dim nCnt As Integer
        Dim nTargetNo As Integer

        Do While (True)
            'Left
            nCnt = 0
            For j = sY To eY
                nTargetNo = sX + j * w
                ' Indexes outside the array are skipped and do not reset the run count.
                If 0 <= nTargetNo And nTargetNo <= UBound(BW) Then
                    If (BW(nTargetNo)) Then
                        nCnt += 1
                        If nCnt > limit Then
                            Exit Do
                        End If
                    Else
                        nCnt = 0
                    End If
                End If
            Next j
            sX += 1
            If sX > eX Then
                Return Rectangle.Empty
            End If
        Loop
        Do While (True)
            'Right
            nCnt = 0
            For j = sY To eY
                nTargetNo = eX + j * w
                If 0 <= nTargetNo And nTargetNo <= UBound(BW) Then
                    If (BW(nTargetNo)) Then
                        nCnt += 1
                        If nCnt > limit Then
                            Exit Do
                        End If
                    Else
                        nCnt = 0
                    End If
                End If
            Next j
            eX -= 1
            If sX > eX Then
                Return Rectangle.Empty
            End If
        Loop
        Do While (True)
            'Top
            nCnt = 0
            For i = sX To eX
                nTargetNo = i + sY * w
                If 0 <= nTargetNo And nTargetNo <= UBound(BW) Then
                    If (BW(nTargetNo)) Then
                        nCnt += 1
                        If nCnt > limit Then
                            Exit Do
                        End If
                    Else
                        nCnt = 0
                    End If
                End If
            Next i
            sY += 1
            If sY > eY Then
                Return Rectangle.Empty
            End If
        Loop

        Do While (True)
            'Bottom
            nCnt = 0
            For i = sX To eX
                nTargetNo = i + eY * w
                If 0 <= nTargetNo And nTargetNo <= UBound(BW) Then
                    If (BW(nTargetNo)) Then
                        nCnt += 1
                        If nCnt > limit Then
                            Exit Do
                        End If
                    Else
                        nCnt = 0
                    End If
                End If
            Next i
            eY -= 1
            If sY > eY Then
                Return Rectangle.Empty
            End If
        Loop
        ' FromLTRB gives a width of eX - sX and a height of eY - sY, so the final right column and
        ' bottom row are not included.
        Return Rectangle.FromLTRB(sX, sY, eX, eY)
    End Function

    ''' <summary>
    ''' Draws srcRect into a new 24bpp bitmap of descSize, scaling it when the two sizes differ.
    ''' </summary>
    Public Shared Function Trim(ByRef Src As Bitmap, ByVal srcRect As Rectangle, ByVal descSize As Size) As Bitmap
        Dim g As Graphics
        Dim DestImg As Bitmap
        DestImg = New Bitmap(descSize.Width, descSize.Height, PixelFormat.Format24bppRgb)
        g = Graphics.FromImage(DestImg)
        g.DrawImage(Src, New Rectangle(0, 0, descSize.Width, descSize.Height), srcRect, GraphicsUnit.Pixel)
        g.Dispose()
        Return DestImg
    End Function
    ''' <summary>
    ''' Crops a page to the content found through a dark mask of channel ch and GetMinRectEX. When
    ''' no content is found it returns the same Src instance, not a copy, so a caller that disposes
    ''' the result must check whether it is the input.
    ''' </summary>
    Public Shared Function Trim(ByRef Src As Bitmap, ByVal iBWLevel As Integer, ByVal limit As Integer, ByVal ch As Integer) As Bitmap

        Dim CreBW() As Boolean
        Dim rOuterRect As Rectangle
        Dim rOuterRectf As RectangleF

        CreBW = GetBW(Src, iBWLevel, ch)

        rOuterRectf = New RectangleF(0, 0, Src.Width, Src.Height)

        rOuterRect = GetMinRectEX(CreBW, Src.Width, Src.Height, rOuterRectf, limit)

        If rOuterRect.IsEmpty Then
            Return Src
        Else
            Return Trim(Src, rOuterRect, rOuterRect.Size)
        End If
    End Function


#End Region

#Region "リサイズ"
    ''' <summary>
    ''' Scales the whole image to exactly w x h in 32bpp ARGB with high-quality bicubic
    ''' interpolation, without keeping the aspect ratio.
    ''' </summary>
    Public Shared Function Resize(ByRef src As Bitmap, ByVal w As Integer, ByVal h As Integer) As Bitmap
        Dim g As Graphics
        Dim DestImg As Bitmap

        DestImg = New Bitmap(w, h, PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(DestImg)
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.DrawImage(src, New Rectangle(0, 0, w, h), New Rectangle(0, 0, src.Width, src.Height), GraphicsUnit.Pixel)
        g.InterpolationMode = InterpolationMode.Default

        g.Dispose()
        Return DestImg
    End Function
    Public Shared Function GetInterpolationMode(ByVal 補間法 As e補間法) As InterpolationMode
        Select Case 補間法
            Case e補間法.Bicubic
                Return InterpolationMode.Bicubic
            Case e補間法.Bilinear
                Return InterpolationMode.Bilinear
            Case e補間法.High
                Return InterpolationMode.High
            Case e補間法.HighQualityBicubic
                Return InterpolationMode.HighQualityBicubic
            Case e補間法.HighQualityBilinear
                Return InterpolationMode.HighQualityBilinear
            Case e補間法.Low
                Return InterpolationMode.Low
            Case e補間法.NearestNeighbor
                Return InterpolationMode.NearestNeighbor
            Case e補間法.SDefault
                Return InterpolationMode.Default
            Case Else
                Return InterpolationMode.Default
        End Select
    End Function

#End Region

#Region "線の取得"
    ''' <summary>
    ''' Counts the True pixels in each column of Rect. Index 0 of the result is column Rect.Left,
    ''' and rows run from Rect.Top to Rect.Bottom - 1. When Limit is above 1, counting stops once a
    ''' column reaches Limit, so the values are capped at Limit and only tell whether that many were
    ''' found.
    ''' </summary>
    Public Shared Function GetLinerX(ByRef bw() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal Rect As Rectangle, ByVal Limit As Integer) As UShort()
        Dim ret() As UShort
        Dim s As Integer
        Dim i, j As Integer
        ReDim ret(Rect.Width - 1)
        s = Rect.Left
        If Limit <= 1 Then
            For j = 0 To Rect.Width - 1
                ret(j) = 0
                For i = Rect.Top To Rect.Bottom - 1
                    If bw(s + i * w) Then
                        ret(j) += 1
                    End If
                Next
                s += 1
            Next
        Else
            For j = 0 To Rect.Width - 1
                ret(j) = 0
                For i = Rect.Top To Rect.Bottom - 1
                    If bw(s + i * w) Then
                        ret(j) += 1
                        If ret(j) = Limit Then
                            Exit For
                        End If
                    End If
                Next
                s += 1
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Counts per row of Rect, in the same way as GetLinerX. Index 0 is row Rect.Top, and the
    ''' values are capped at Limit when Limit is above 1.
    ''' </summary>
    Public Shared Function GetLinerY(ByRef bw() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal Rect As Rectangle, ByVal Limit As Integer) As UShort()
        Dim ret() As UShort
        Dim s As Integer
        Dim i, j As Integer
        ReDim ret(Rect.Height - 1)
        s = Rect.Top
        If Limit <= 1 Then
            For j = 0 To Rect.Height - 1
                ret(j) = 0
                For i = Rect.Left To Rect.Right - 1
                    If bw(i + s * w) Then
                        ret(j) += 1
                    End If
                Next
                s += 1
            Next
        Else
            For j = 0 To Rect.Height - 1
                ret(j) = 0
                For i = Rect.Left To Rect.Right - 1
                    If bw(i + s * w) Then
                        ret(j) += 1
                        If ret(j) = Limit Then
                            Exit For
                        End If
                    End If
                Next
                s += 1
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Groups the indexes whose count is at least limit into CLoHi ranges. An index joins the
    ''' current range when it is no more than melt past that range's Hi. Example: with limit hits at
    ''' 2, 3, 5 and 9 and a melt of 2, the ranges are 2..5 and 9..9. Empty or Nothing input gives an
    ''' empty list.
    ''' </summary>
    Public Shared Function GetLinearHiLo(ByRef srcLiner() As UShort, ByVal limit As Integer, ByVal melt As Integer) As ArrayList

        Dim Arr As ArrayList = New ArrayList
        Dim LoHi As CLoHi = Nothing
        Dim i As Integer
        If srcLiner Is Nothing OrElse srcLiner.Length = 0 Then
            Return Arr
        End If

        For i = 0 To srcLiner.Length - 1
            If srcLiner(i) >= limit Then
                If LoHi Is Nothing Then
                    LoHi = New CLoHi(i, i)
                Else
                    If i - LoHi.Hi <= melt Then
                        LoHi.Hi = i
                    Else
                        Arr.Add(LoHi)
                        LoHi = New CLoHi(i, i)
                    End If
                End If
            End If
        Next
        If Not LoHi Is Nothing Then
            Arr.Add(LoHi)
        End If
        Return Arr

    End Function

#End Region

#Region "傾き"
    ''' <summary>
    ''' Fits a straight line with X as a function of Y, so the slope is dx/dy and the angle is
    ''' measured from vertical. Example: (10, 0) and (11, 100) give a slope of 0.01, which is about
    ''' 0.57 degrees. At least two points are needed; with fewer, CurveFitting returns one element
    ''' and Ret(1) is out of range.
    ''' </summary>
    Public Shared Function GetPointAngle(ByRef pos() As PointF) As Single
        Dim i As Integer
        Dim Ret() As Double
        Dim Dta(1, UBound(pos)) As Double
        For i = 0 To UBound(pos)
            Dta(1, i) = pos(i).X
            Dta(0, i) = pos(i).Y
        Next
        Ret = CurveFitting(Dta, 1)
        Return (CSng(Math.Atan(Ret(1)) * (180 / Math.PI)))

    End Function
#End Region

#Region "Print:近似曲線計算"
    ''' <summary>
    ''' Least-squares polynomial of degree M for points with x in D(0, i) and y in D(1, i). It
    ''' returns the coefficients A0(k) of x^k. It returns a single zero when M is not between 1 and
    ''' N - 1.
    ''' </summary>
    Public Shared Function CurveFitting(ByVal D(,) As Double, ByVal M As Integer) As Double()


        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim N As Integer
        Dim c As Double
        Dim A0() As Double
        Dim b As Double
        N = UBound(D, 2) + 1
        ReDim A0(0)
        If M <= 0 OrElse M >= N Then
            Return A0

        End If
        Dim a(M, M + 1) As Double
        Dim S(2 * M) As Double
        Dim U(M) As Double
        ReDim A0(M)
        ' Builds the normal equations from the power sums S(j) = Σx^j and U(j) = Σx^j * y. Example
        ' for M = 1 and points (0, 1), (1, 3), (2, 5): the system is 3a + 3b = 9 and 3a + 5b = 13,
        ' so a = 1 and b = 2.
        For i = 0 To N - 1
            For j = 0 To 2 * M
                S(j) = S(j) + D(0, i) ^ j
            Next j
            For j = 0 To M
                U(j) = U(j) + D(0, i) ^ j * D(1, i)
            Next j
        Next i
        For i = 0 To M
            For j = 0 To M
                a(i, j) = S(i + j)
            Next j
            a(i, M + 1) = U(i)
        Next i
        ' Gauss-Jordan elimination without pivoting. If every x is the same, a pivot becomes zero
        ' and the Double results turn NaN or infinite.
        For i = 0 To M
            c = a(i, i)
            For j = i To M + 1
                a(i, j) = a(i, j) / c
            Next j
            For k = 0 To M
                If k <> i Then
                    b = a(k, i)
                    For j = i To M + 1
                        a(k, j) = a(k, j) - b * a(i, j)
                    Next j
                End If
            Next k
        Next i
        For i = 0 To M
            A0(i) = a(i, M + 1)
        Next i
        Return A0
    End Function
#End Region

#Region "図形除去"
    ''' <summary>
    ''' Keeps only the areas covered by solid True squares of (l + 1) x (l + 1) pixels, so strokes
    ''' thinner than l + 1 drop out and large filled shapes remain. Every pixel is tried as a
    ''' top-left corner, so the work grows with w * h * l^2.
    ''' </summary>
    Public Shared Function BigSpot(ByRef bw() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal l As Integer) As Boolean()


        Dim x As Integer
        Dim y As Integer
        Dim ret(bw.Length - 1) As Boolean
        For x = 0 To w - 1
            For y = 0 To h - 1
                If GetSpot(bw, w, h, x, y, l) Then
                    SetSpot(ret, w, h, x, y, l)
                End If
            Next
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Checks the square from x to x + l and from y to y + l inclusive. Any False pixel returns
    ''' False, and so does a square that crosses the right or bottom edge, through Exit Function's
    ''' default value.
    ''' </summary>
    Public Shared Function GetSpot(ByRef bw() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal x As Integer, ByVal y As Integer, ByVal l As Integer) As Boolean
        Dim i, j As Integer
        For i = x To x + l
            For j = y To y + l
                If i >= w Then
                    Exit Function
                End If
                If j >= h Then
                    Exit Function
                End If
                If bw(i + j * w) = False Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Sets the (l + 1)-sided square True, clipped at the right and bottom edges of the mask.
    ''' </summary>
    Public Shared Sub SetSpot(ByRef bw() As Boolean, ByVal w As Integer, ByVal h As Integer, ByVal x As Integer, ByVal y As Integer, ByVal l As Integer)
        Dim i, j As Integer
        For i = x To x + l
            For j = y To y + l
                If i < w And j < h Then
                    bw(i + j * w) = True
                End If
            Next
        Next
    End Sub

#End Region

End Class
