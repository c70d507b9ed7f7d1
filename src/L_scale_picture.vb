Module L_scale_picture
    ''----------------------------------------------------------------------
    '' scale_picture - if a picture is larger than the available space, shrink it 
    ''----------------------------------------------------------------------
    Public Sub scale_picture(ByRef PictureBox1 As PictureBox, ByVal sz_picturefilename As String)
        Dim avail_height As Integer
        Dim avail_width As Integer
        Dim oSrcImage As Image
        Dim orig_height As Integer
        Dim orig_width As Integer
        Dim scale As Single

        ' Normal mode draws the bitmap unscaled from the top-left, so the resized copy below
        ' decides what is shown.
        PictureBox1.SizeMode = PictureBoxSizeMode.Normal

        avail_height = PictureBox1.Height
        avail_width = PictureBox1.Width

        ''Load the original image
        oSrcImage = Image.FromFile(sz_picturefilename)

        ''Get the sizes of the images         
        orig_height = oSrcImage.Height
        orig_width = oSrcImage.Width

        ''Shrink the picture if it's too large
        scale = 1.0
        ' The scale only ever shrinks. Width is checked at the height-based scale, so an 800x400
        ' image in a 200x200 box gets 0.5, then 0.25, and becomes 200x100.
        If orig_height > avail_height Then
            scale = avail_height / orig_height
        End If

        If orig_width * scale > avail_width Then
            scale = avail_width / orig_width
        End If

        ''If the picture is larger than the available space, shrink it
        PictureBox1.Image = oSrcImage
        Dim bm_src As New Bitmap(PictureBox1.Image)
        Dim newHt As Integer = CInt(bm_src.Height * scale)
        Dim newWd As Integer = CInt(bm_src.Width * scale)
        Dim dest As Bitmap = New Bitmap(newWd, newHt)
        Dim g As Graphics = Graphics.FromImage(dest)
        g.DrawImage(bm_src, 0, 0, dest.Width + 1, dest.Height + 1)
        g.Dispose()
        PictureBox1.Image = dest
        bm_src.Dispose()
        oSrcImage.Dispose()
    End Sub

End Module
