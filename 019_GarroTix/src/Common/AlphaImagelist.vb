Namespace Common
    ''' <summary>
    ''' Adds icons and images to image lists with their alpha channel kept: the list is switched
    ''' to 32-bit colour and each picture goes in as a 32-bit bitmap of the list's image size.
    ''' </summary>
    Public NotInheritable Class AlphaImagelist

        Private Sub New()
        End Sub

        Public Shared Sub AddFromImage(ByVal MyIcon As Icon, ByVal MyImageList As ImageList)
            If MyIcon Is Nothing OrElse MyImageList Is Nothing Then Exit Sub
            Dim sized As Icon = New Icon(MyIcon, MyImageList.ImageSize)
            Using bitmap As Bitmap = sized.ToBitmap()
                AddFromImage(bitmap, MyImageList)
            End Using
            sized.Dispose()
        End Sub

        Public Shared Sub AddFromImage(ByVal MyImage As Image, ByVal MyImageList As ImageList)
            If MyImage Is Nothing OrElse MyImageList Is Nothing Then Exit Sub
            If MyImageList.ColorDepth <> ColorDepth.Depth32Bit AndAlso MyImageList.Images.Count = 0 Then
                MyImageList.ColorDepth = ColorDepth.Depth32Bit
            End If
            Dim size As Size = MyImageList.ImageSize
            Dim bitmap As New Bitmap(size.Width, size.Height, Imaging.PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(bitmap)
                g.Clear(Color.Transparent)
                g.DrawImage(MyImage, New Rectangle(0, 0, size.Width, size.Height))
            End Using
            MyImageList.Images.Add(bitmap)
        End Sub

    End Class
End Namespace
