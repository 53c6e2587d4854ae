' Scales a bitmap to a requested size. It can fit the image inside that box while keeping the
' source aspect ratio, and it samples either the nearest pixel or a bilinear blend of four
' neighbours. The target size is adjusted first. Each output pixel is then read from a clone of
' the source with GetPixel and written with SetPixel into a new 24-bit RGB bitmap, which is
' returned.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class BitmapResize

    Public Shared Function Resize(ByRef borg1 As Bitmap, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bBilinear As Boolean, ByVal bKeepAspectRatio As Boolean) As Bitmap
        Dim AR As Double
        Dim ARR As Double
        Dim ARL As Double
        ' The source width/height ratio is kept by shrinking one side of the requested box.
        ' Example: a 400×200 source (ratio 2) asked for 300×300 gets height 150, giving 300×150.
        ' Asked for 300×100, the height of 150 exceeds 100, so the width becomes 2×100 and the
        ' result is 200×100.
        If bKeepAspectRatio Then
            AR = borg1.Width
            ARL = borg1.Height
            ARR = AR / ARL
            AR = nWidth
            ARL = AR / ARR
            If CInt(ARL) > nHeight Then
                AR = borg1.Width
                ARL = nHeight
                AR = ARR * ARL
                nWidth = CInt(AR)
            Else
                nHeight = CInt(ARL)
            End If
        End If


        Dim bmInput As Bitmap
        Dim bmp As Bitmap
        Dim nX As Integer
        Dim nY As Integer
        Dim nIy As Integer
        Dim rRx As Double
        Dim rRy As Double
        bmp = Nothing
        ' Pixels are read from a clone, so the sampling loops never write to the caller's bitmap.
        bmInput = borg1.Clone
        bmp = New Bitmap(nWidth, nHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' Source pixels per output pixel on each axis: above 1 shrinks the image, below 1 enlarges
        ' it.
        rRx = (bmInput.Width / nWidth)
        rRy = (bmInput.Height / nHeight)
        If (bBilinear) Then
            Dim c0 As Color = New Color
            Dim c1 As Color = New Color
            Dim c2 As Color = New Color
            Dim c3 As Color = New Color
            Dim dI As Double
            Dim dJ As Double
            Dim dOmI As Double
            Dim dOmJ As Double
            Dim nI As Integer
            Dim nI1 As Integer
            Dim nJ1 As Integer
            Dim nRed As Byte
            Dim nRed1 As Byte
            Dim nRed2 As Byte
            Dim nGreen As Byte
            Dim nGreen1 As Byte
            Dim nGreen2 As Byte
            Dim nBlue As Byte
            Dim nBlue1 As Byte
            Dim nBlue2 As Byte

            For nX = 0 To bmp.Width - 1
                For nY = 0 To bmp.Height - 1
                    nI = Math.Floor((nX * rRx))
                    nIy = Math.Floor((nY * rRy))
                    nI1 = (nI + 1)
                    ' On the last source column the neighbour is clamped to the same pixel, so
                    ' GetPixel stays in range and the blend falls back to that edge pixel; the row
                    ' check below does the same.
                    If (nI1 >= bmInput.Width) Then
                        nI1 = nI
                    End If

                    nJ1 = (nIy + 1)
                    If (nJ1 >= bmInput.Height) Then
                        nJ1 = nIy
                    End If

                    ' Fractional position between the two source columns. Example: 300 px scaled
                    ' to 200 gives rRx 1.5, so output column 3 maps to 4.5 and columns 4 and 5 are
                    ' mixed half and half.
                    dI = ((nX * rRx) _
                                - nI)
                    dJ = ((nY * rRy) _
                                - nIy)
                    dOmI = (1 - dI)
                    dOmJ = (1 - dJ)
                    c0 = bmInput.GetPixel(nI, nIy)
                    c1 = bmInput.GetPixel(nI1, nIy)
                    c2 = bmInput.GetPixel(nI, nJ1)
                    c3 = bmInput.GetPixel(nI1, nJ1)
                    ' Each channel is blended along x within both rows, then between the rows
                    ' along y. The weights sum to 1, so values stay within 0 to 255 for the Byte
                    ' conversion.
                    nBlue1 = (dOmI * c0.B) + (dI * c1.B)
                    nBlue2 = (dOmI * c2.B) + (dI * c3.B)
                    nBlue = (dOmJ * nBlue1) + (dJ * nBlue2)
                    nGreen1 = (dOmI * c0.G) + (dI * c1.G)
                    nGreen2 = (dOmI * c2.G) + (dI * c3.G)
                    nGreen = (dOmJ * nGreen1) + (dJ * nGreen2)
                    nRed1 = (dOmI * c0.R) + (dI * c1.R)
                    nRed2 = (dOmI * c2.R) + (dI * c3.R)
                    nRed = (dOmJ * nRed1) + (dJ * nRed2)
                    bmp.SetPixel(nX, nY, System.Drawing.Color.FromArgb(255, nRed, nGreen, nBlue))
                Next

            Next

            Return bmp

        Else

            For nX = 0 To bmp.Width - 1
                For nY = 0 To bmp.Height - 1
                    ' The floored source position is used, so 400 px scaled to 200 reads every
                    ' second column.
                    bmp.SetPixel(nX, nY, bmInput.GetPixel(Math.Floor((nX * rRx)), Math.Floor((nY * rRy))))
                Next
            Next

            Return bmp

        End If


    End Function

End Class
