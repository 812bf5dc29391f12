''' <summary>
''' Scales an image uniformly to fit inside width × height, keeping its aspect ratio, and returns a
''' new 32-bit ARGB bitmap drawn with bicubic interpolation. The smaller of the two ratios wins: a
''' 400×200 image fitted into 100×100 gives ratios 0.25 and 0.5, so the result is 100×50. Smaller
''' images are scaled up.
''' </summary>
Public Module Images
    Public Function FitImage(ByVal img As Image, ByVal width As Integer, ByVal height As Integer) As Image
        Dim iOldWidth = img.Width, iOldHeight = img.Height
        Dim fNewWidth As Single = width / iOldWidth, fNewHeight As Single = height / iOldHeight
        Dim fFinalScale = Math.Min(fNewWidth, fNewHeight)
        'now we have scales calculated
        fNewWidth = iOldWidth * fFinalScale
        fNewHeight = iOldHeight * fFinalScale

        Dim resultImage = New Bitmap(CInt(fNewWidth), CInt(fNewHeight), System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim graphicsHandle = Graphics.FromImage(resultImage)
        graphicsHandle.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        graphicsHandle.DrawImage(img, 0, 0, fNewWidth, fNewHeight)
        graphicsHandle.Dispose()


        Return resultImage
    End Function
End Module
