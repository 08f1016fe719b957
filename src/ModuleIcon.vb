' Helpers that draw icons and text onto GDI+ surfaces: coloured badges (rectangle, rounded, circle
' or triangle) with fitted text, plain colour swatches, icons rescaled onto picture boxes and
' buttons, and bitmaps resized into fixed frames. DrawRoundTextIcon is the badge painter called
' from paint handlers. The button and picture helpers pick a size, call SetImageIcon to turn the
' Icon into a bitmap, and store the result through ByRef property arguments. IconFromBitmap turns
' finished bitmaps back into Icons, and the two GetRescaledImage overloads either keep proportion
' inside a frame or stretch to an exact size. No state is shared, and each routine that creates a
' Graphics disposes it itself.
Imports System.Drawing.Drawing2D

Module ModuleIcon
    ' **************************************************************************************
    ' Disegna l'Icona Rettangolare / Ellittiche Rotonde o Quadrate con al ginterno il testo
    ' **************************************************************************************	
    Public Sub DrawRoundTextIcon(g As Graphics, Text As String, TextFont As Font, BackGroundColor As Color, BackColor As Color, ForeColor As Color, Optional eMode As eModeRectangle = eModeRectangle.Rounded, Optional eTextAlign As eModeTextAlign = eModeTextAlign.middle, Optional Square As Boolean = True, Optional Border As Single = 0, Optional BorderColor As Integer = 0, Optional AutoSize As Boolean = False)
        ' The drawing size is the clip bounds rounded to whole pixels, so the badge fills whatever
        ' region is being painted; all the work is done by the overload below.
        DrawRoundTextIcon(g, Size.Round(g.ClipBounds.Size), Text, TextFont, BackGroundColor, BackColor, ForeColor, eMode, eTextAlign, Square, Border, BorderColor, AutoSize)
    End Sub

    ''' <summary>
    ''' Draws Source onto Dest in place with its top-left corner at Loc; parts that fall beyond
    ''' Dest's edges are cut off.
    ''' </summary>
    Public Sub DrawImageToImage(Dest As Bitmap, Source As Bitmap, Loc As Point)
        Dim g As Graphics = Graphics.FromImage(Dest)
        g.SmoothingMode = SmoothingMode.HighQuality
        g.CompositingQuality = CompositingQuality.HighQuality
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.DrawImage(Source, Loc)
        g.Dispose()

    End Sub

    Public Function DrawTextOnImage(Text As String, ByVal Image As Image, ByVal TextFont As Font, ByVal ForeColor As Color) As Bitmap
        ' Works on a copy, so the Image passed in is left as it was and the caller gets the new
        ' bitmap.
        Dim bmp As Bitmap = New Bitmap(Image)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.InterpolationMode = InterpolationMode.Bicubic
        g.SmoothingMode = SmoothingMode.HighQuality
        g.CompositingQuality = CompositingQuality.HighQuality
        ' Measuring with bmp.Size as the layout box lets long text wrap at the image width, so
        ' only the height decides whether it fits.
        Dim sizeText As SizeF = g.MeasureString(Text, TextFont, bmp.Size)
        ' Shrinks the font one unit at a time until the text is no taller than 98% of the image;
        ' for a 32 px image the limit is 31.36 px.
        Do While sizeText.Height > bmp.Size.Height * 0.98
            TextFont = New Font(TextFont.FontFamily, TextFont.Size - 1, TextFont.Style, TextFont.Unit)
            sizeText = g.MeasureString(Text, TextFont, bmp.Size)
        Loop
        Dim pt As New PointF((bmp.Width - sizeText.Width) / 2, (bmp.Height - sizeText.Height) / 2)
        g.DrawString(Text, TextFont, New SolidBrush(ForeColor), pt)
        g.Dispose()
        Return bmp
    End Function

    Public Sub DrawRoundTextIcon(g As Graphics, SizeRect As Size, Text As String, TextFont As Font, BackGroundColor As Color, BackColor As Color, ForeColor As Color, Optional eMode As eModeRectangle = eModeRectangle.Rounded, Optional eTextAlign As eModeTextAlign = eModeTextAlign.middle, Optional Square As Boolean = True, Optional Border As Single = 0, Optional BorderColor As Integer = 0, Optional AutoSize As Boolean = False)
        ' Rect starts at the clip origin with the requested size; the border colour arrives as a
        ' packed ARGB integer and is unpacked here.
        Dim Rect As New RectangleF(g.ClipBounds.Location, SizeRect)
        Dim BordCol As Color = Color.FromArgb(BorderColor)

        ' The whole clip is cleared to BackGroundColor first, so the area around the shape shows
        ' that colour.
        g.Clear(BackGroundColor)
        g.InterpolationMode = InterpolationMode.Bicubic
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.CompositingQuality = CompositingQuality.HighQuality


        ' Square mode keeps the shorter side: a 100x60 area becomes a 60x60 box at (20,0). These
        ' offsets count from (0,0), not from the clip location, and New Point rounds the halved
        ' values to whole pixels.
        If Square And Rect.Width > Rect.Height Then
            Rect = New RectangleF(Rect.Location, Rect.Size) With {.Size = New Size(Rect.Height, Rect.Height), .Location = New Point((Rect.Width - Rect.Height) / 2, 0)}

        ElseIf Square And Rect.Width < Rect.Height Then
            Rect = New RectangleF(Rect.Location, Rect.Size) With {.Size = New Size(Rect.Width, Rect.Width), .Location = New Point(0, (Rect.Height - Rect.Width) / 2)}
        End If
        ' A box smaller than the clip in either direction is centred in it: a locked 40x40 box in
        ' a 100x60 clip goes to (30,10).
        If g.ClipBounds.Size.Width > Rect.Width OrElse g.ClipBounds.Size.Height > Rect.Height Then
            Rect = New RectangleF(Rect.Location, Rect.Size) With {.Location = New Point((g.ClipBounds.Size.Width - Rect.Width) / 2, (g.ClipBounds.Size.Height - Rect.Height) / 2)}
        End If

        Select Case eMode
            Case eModeRectangle.Rounded
                ' The rounded shape uses a fixed corner diameter of 8 and draws no outline,
                ' whatever Border is.
                DrawRoundedFillRectangle(g, Rect, 8, BackColor)
            Case eModeRectangle.Rectangle
                g.FillRectangle(New SolidBrush(BackColor), Rect)
                If Border > 0 Then
                    ' The box is pulled in by one pixel on each side before the outline is drawn,
                    ' and the text below is then fitted to this smaller box.
                    Rect.Inflate(-1, -1)
                    g.DrawRectangle(New Pen(BordCol, Border), Rectangle.Round(Rect))
                End If
            Case eModeRectangle.Circle
                g.FillEllipse(New SolidBrush(BackColor), Rect)
                If Border > 0 Then
                    ' As with the rectangle, the ellipse outline is drawn on a box one pixel
                    ' smaller, which the text then uses too.
                    Rect.Inflate(-1, -1)
                    g.DrawEllipse(New Pen(BordCol, Border), Rect)
                End If
            Case eModeRectangle.Triangle
                ' The apex is at top centre. The vertices are measured from Rect.Location, and the
                ' border is not inset.
                Dim pts As PointF() = {New PointF(Rect.X + Rect.Width / 2, Rect.Y), New PointF(Rect.Right, Rect.Bottom), New PointF(Rect.X, Rect.Bottom)}
                g.FillPolygon(New SolidBrush(BackColor), pts)
                If Border > 0 Then
                    g.DrawPolygon(New Pen(BordCol, Border), pts)
                End If
        End Select

        ' Text is measured against the shape's box and wraps at its width; this size places the
        ' text below.
        Dim sizeText As SizeF = g.MeasureString(Text, TextFont, Rect.Size)
        ' Shrinking only happens when AutoSize is set; otherwise text taller than the box is drawn
        ' at full size and runs past it.
        Do While sizeText.Height > Rect.Size.Height * 0.98 And AutoSize = True
            TextFont = New Font(TextFont.FontFamily, TextFont.Size - 1, TextFont.Style, TextFont.Unit)
            sizeText = g.MeasureString(Text, TextFont, Rect.Size)
        Loop

        ' An alignment not listed below leaves pt at (0,0), the graphics origin.
        Dim pt As PointF = Nothing
        Select Case eTextAlign
            Case eModeTextAlign.Top
                pt = New PointF(Rect.Location.X + (Rect.Width - sizeText.Width) / 2, Rect.Location.Y)
            Case eModeTextAlign.Botton
                pt = New PointF(Rect.Location.X + (Rect.Width - sizeText.Width) / 2, Rect.Location.Y + (Rect.Height - sizeText.Height))
            Case eModeTextAlign.middle
                ' Middle centres the block both ways: a 30x14 text in a 60x60 box at (20,0) starts
                ' at (35,23).
                pt = New PointF(Rect.Location.X + (Rect.Width - sizeText.Width) / 2, Rect.Location.Y + (Rect.Height - sizeText.Height) / 2)
            Case eModeTextAlign.left
                pt = New PointF(Rect.Location.X, Rect.Location.Y + (Rect.Height - sizeText.Height) / 2)
            Case eModeTextAlign.right
                ' Right puts the text's right edge on the box's right edge. Left and right both
                ' centre vertically, and Top and Botton both centre horizontally.
                pt = New PointF(Rect.Location.X + Rect.Width - sizeText.Width, Rect.Location.Y + (Rect.Height - sizeText.Height) / 2)
        End Select

        g.DrawString(Text, TextFont, New SolidBrush(ForeColor), pt)

    End Sub

    ''' <summary>
    ''' Builds a rounded rectangle from four corner circles plus two overlapping bars. For 40x30
    ''' at (0,0) with Diameter 8, the circles sit at (0,0), (32,0), (0,22) and (32,22), and the
    ''' bars are 40x22 at (0,4) and 32x30 at (4,0). Positions are measured from Rect.Location.
    ''' </summary>
    Public Sub DrawRoundedFillRectangle(ByVal g As Graphics, ByVal Rect As RectangleF, ByVal Diameter As Single, ByVal FillColor As Color)
        ' One Diameter-square box is moved to each corner in turn, filling the four corner circles
        ' with the same brush.
        Dim ctRect As New RectangleF(Rect.Location, New SizeF(Diameter, Diameter))
        Dim bsh As New SolidBrush(FillColor)
        ctRect.Location = New PointF(Rect.X, Rect.Y)
        g.FillEllipse(bsh, ctRect)
        ctRect.Location = New PointF(Rect.Right - Diameter, Rect.Y)
        g.FillEllipse(bsh, ctRect)
        ctRect.Location = New PointF(Rect.X, Rect.Bottom - Diameter)
        g.FillEllipse(bsh, ctRect)
        ctRect.Location = New PointF(Rect.Right - Diameter, Rect.Bottom - Diameter)
        g.FillEllipse(bsh, ctRect)

        ' The two bars overlap in the middle and each reaches the edges between the circles, so
        ' with the circles they cover the box except the bits outside each quarter circle.
        Dim RectFill As RectangleF

        RectFill = Rect
        RectFill.Location = New PointF(Rect.X, Rect.Y + Diameter / 2)
        RectFill.Size = New SizeF(Rect.Width, Rect.Height - Diameter)
        g.FillRectangle(bsh, RectFill)

        RectFill = Rect
        RectFill.Location = New PointF(Rect.X + Diameter / 2, Rect.Y)
        RectFill.Size = New SizeF(Rect.Width - Diameter, Rect.Height)
        g.FillRectangle(bsh, RectFill)

    End Sub

    ' ******************************************************
    ' Disegna una Icona 'ico' sopra 'Pic', con scalatura
    ' ******************************************************
    Public Sub SetPicturesIcon(Pic As PictureBox, Ico As Icon, IcoSize As Size, Optional Align As eModeTextAlign = eModeTextAlign.middle)
        ' A Nothing box is ignored. Only IcoSize.Width sizes the icon, because SetImageIcon
        ' replaces bmOut before its height is ever used.
        If Pic IsNot Nothing Then
            Dim bmOut As New Bitmap(IcoSize.Width, IcoSize.Height)
            Select Case Align
                Case eModeTextAlign.Top
                    Dim bmTmp As New Bitmap(Pic.Width, Pic.Height)
                    ' SetImageIcon replaces bmOut through ByRef with the icon, at most IcoSize.Width
                    ' wide, which is then drawn at the top centre of the box-sized bmTmp.
                    SetImageIcon(bmOut, Ico, New Point(0, 0), bmOut.Size.Width)
                    DrawImageToImage(bmTmp, bmOut, New Point((Pic.Width - bmOut.Width) / 2, 0))
                    bmOut = bmTmp

                ' Botton mirrors Top: the icon sits centred along the bottom edge of a box-sized
                ' bitmap.
                Case eModeTextAlign.Botton
                    Dim bmTmp As New Bitmap(Pic.Width, Pic.Height)
                    SetImageIcon(bmOut, Ico, New Point(0, 0), bmOut.Size.Width)
                    DrawImageToImage(bmTmp, bmOut, New Point((Pic.Width - bmOut.Width) / 2, Pic.Height - bmOut.Height))
                    bmOut = bmTmp

                ' Any other alignment keeps just the icon bitmap, which CenterImage then places in
                ' the middle of the box.
                Case Else
                    SetImageIcon(bmOut, Ico, New Point(0, 0), bmOut.Size.Width)

            End Select
            ' CenterImage shows the bitmap unscaled and centred; for Top and Botton the bitmap is
            ' already box-sized, so their edge placement holds.
            Pic.SizeMode = PictureBoxSizeMode.CenterImage
            Pic.Image = bmOut
        End If
    End Sub

    Public Sub SetPicturesIcon(Pic As PictureBox, Ico As Icon)
        If Pic IsNot Nothing Then
            ' Replaces Pic.Image with the icon at the box's width; VB copies the ByRef result back
            ' into the Image property after SetImageIcon returns.
            SetImageIcon(Pic.Image, Ico, New Point(0, 0), Pic.Size.Width)
        End If
    End Sub

    ' ****************************************************************************************
    ' Disegna un'icona su di un ToolStripDropDownButton e riscala automaticamente l'immagine
    ' ammesse dimensioni 64,48,32,20,16 px
    ' ****************************************************************************************	
    Public Sub SetButtonImage(bt As ToolStripDropDownButton, Ico As Icon, Optional Text As String = "", Optional toolTipText As String = "", Optional toolTip As ToolTip = Nothing)

        ' Takes the button's shorter side and snaps it down to the first listed size it exceeds: a
        ' 40x25 button gives 25, which first exceeds 20. A side of exactly 32 also gives 20
        ' because the test is strict, and a side of 16 or less is kept as it is.
        Dim ImgSize As Integer = IIf(bt.Width > bt.Height, bt.Height, bt.Width)
        Dim Rescaling() As String = Split("64,48,32,20,16", ",")
        For i As Integer = 0 To Rescaling.Length - 1
            Dim icoSzn As Integer = CInt(Rescaling(i))
            If ImgSize > icoSzn Then
                ImgSize = icoSzn
                Exit For
            End If
        Next
        ' The size is capped at the icon's own width, so a 16 px icon stays 16 px on a larger
        ' button.
        ImgSize = IIf(Ico.Size.Width > ImgSize, ImgSize, Ico.Size.Width)

        bt.ToolTipText = toolTipText

        ' bt.Image gets the icon bitmap through ByRef copy-back; the next line draws Text centred
        ' over it and replaces the image again. This overload does not set bt.Text.
        SetImageIcon(bt.Image, Ico, New Point(0, 0), ImgSize)
        bt.Image = DrawTextOnImage(Text, bt.Image, bt.Font, bt.ForeColor)

    End Sub

    ' ****************************************************************************************
    ' Disegna un'icona su di un ToolStripbutton e riscala automaticamente l'immagine
    ' ammesse dimensioni 64,48,32,20,16 px
    ' ****************************************************************************************	
    Public Sub SetButtonImage(bt As ToolStripButton, Ico As Icon, Optional Text As String = "", Optional toolTipText As String = "", Optional toolTip As ToolTip = Nothing)

        Dim ImgSize As Integer = IIf(bt.Width > bt.Height, bt.Height, bt.Width)
        Dim Rescaling() As String = Split("64,48,32,20,16", ",")
        For i As Integer = 0 To Rescaling.Length - 1
            Dim icoSzn As Integer = CInt(Rescaling(i))
            If ImgSize > icoSzn Then
                ImgSize = icoSzn
                Exit For
            End If
        Next
        ImgSize = IIf(Ico.Size.Width > ImgSize, ImgSize, Ico.Size.Width)

        bt.ToolTipText = toolTipText
        ' Unlike the drop-down overload, Text also becomes the button text, besides being drawn
        ' into the image below.
        bt.Text = Text
        SetImageIcon(bt.Image, Ico, New Point(0, 0), ImgSize)
        bt.Image = DrawTextOnImage(Text, bt.Image, bt.Font, bt.ForeColor)

    End Sub

    ' ****************************************************************************************
    ' Disegna un'icona su di un Button e riscala automaticamente l'immagine
    ' ammesse dimensioni 64,48,32,20,16 px
    ' ****************************************************************************************	
    Public Sub SetButtonImage(bt As Button, Ico As Icon, Optional UseButtontSize As Boolean = False, Optional Text As String = "", Optional toolTipText As String = "", Optional toolTip As ToolTip = Nothing, Optional PaddingUser As Integer = 0)

        ' Starts from the shorter side less that axis's padding and PaddingUser: a 50x40 button
        ' with 4 px vertical padding and PaddingUser 2 gives 34, which the snapping below turns
        ' into 32.
        Dim ImgSize As Integer = IIf(bt.Width > bt.Height, bt.Height - bt.Padding.Vertical - PaddingUser, bt.Width - bt.Padding.Horizontal - PaddingUser)
        bt.Text = Text
        bt.ImageAlign = ContentAlignment.MiddleCenter

        ' With UseButtontSize the padded size is passed on without snapping or capping at the
        ' icon's width.
        If UseButtontSize = False Then
            Dim Rescaling() As String = Split("64,48,32,20,16", ",")
            For i As Integer = 0 To Rescaling.Length - 1
                Dim icoSzn As Integer = CInt(Rescaling(i))
                If ImgSize > icoSzn Then
                    ImgSize = icoSzn
                    Exit For
                End If
            Next
            ImgSize = IIf(Ico.Size.Width > ImgSize, ImgSize, Ico.Size.Width)

        End If

        ' Button images get no text drawn over them; Text goes to bt.Text and the image is
        ' centred.
        SetImageIcon(bt.Image, Ico, New Point(0, 0), ImgSize)

        ' The tooltip is only registered when a ToolTip component is passed in.
        If toolTip IsNot Nothing Then toolTip.SetToolTip(bt, toolTipText)
    End Sub

    ' ***************************************************************
    ' Genera un'icona da un colore
    ' ***************************************************************
    Public Function NewColorIcon(Col As Color, Size As Size, ForeColor As Color, Optional Text As String = "", Optional Font As Font = Nothing) As Icon

        ' The returned Icon owns its own handle; the bitmap and the handle GetHicon made are released.
        Using bmp As Bitmap = NewColorImage(Col, Size, ForeColor, Text, Font)
            Return IconFromBitmap(bmp)
        End Using
    End Function

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' An Icon of the bitmap that owns its handle, so disposing or collecting it releases the
    ''' handle. The handle GetHicon makes for it is destroyed on Windows; Mono's user32 has no
    ''' DestroyIcon.
    ''' </summary>
    Public Function IconFromBitmap(bmp As Bitmap) As Icon
        Dim hIcon As IntPtr = bmp.GetHicon
        ' The clone is taken while hIcon is still valid, because the Icon from FromHandle only
        ' wraps the handle that is destroyed on the next line.
        IconFromBitmap = CType(Icon.FromHandle(hIcon).Clone, Icon)
        If Environment.OSVersion.Platform <> PlatformID.Unix Then DestroyIcon(hIcon)
    End Function

    Public Function NewColorImage(Col As Color) As Bitmap
        ' A plain 16x16 swatch with no text.
        Return NewColorImage(Col, New Size(16, 16), Color.Black, "", Nothing)
    End Function

    Public Function NewColorImage(Col As Color, ForeColor As Color, Optional Text As String = "", Optional Font As Font = Nothing) As Bitmap
        Return NewColorImage(Col, New Size(16, 16), ForeColor, Text, Font)
    End Function

    Public Function NewColorImage(Col As Color, Size As Size, ForeColor As Color, Optional Text As String = "", Optional TextFont As Font = Nothing) As Bitmap
        Dim NewColBitMap As New Bitmap(Size.Width, Size.Height)
        Dim g As Graphics
        g = Graphics.FromImage(NewColBitMap)
        g.Clear(Col)
        ' An empty Text gives a plain fill; the font and smoothing settings are only set up when
        ' there is text to draw.
        If Text <> "" Then

            ' The default is a 10 px serif font; with GraphicsUnit.Pixel its size is in pixels,
            ' not points.
            If TextFont Is Nothing Then TextFont = New Font(Drawing.FontFamily.GenericSerif, 10, FontStyle.Regular, GraphicsUnit.Pixel)
            g.InterpolationMode = InterpolationMode.Bicubic
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.CompositingQuality = CompositingQuality.HighQuality

            Dim sizeText As SizeF = g.MeasureString(Text, TextFont, Size)
            ' Same fit rule as DrawTextOnImage: the font shrinks one unit at a time until the text
            ' is no taller than 98% of the bitmap.
            Do While sizeText.Height > Size.Height * 0.98
                TextFont = New Font(TextFont.FontFamily, TextFont.Size - 1, TextFont.Style, TextFont.Unit)
                sizeText = g.MeasureString(Text, TextFont, Size)
            Loop

            Dim pt As New PointF((Size.Width - sizeText.Width) / 2, (Size.Height - sizeText.Height) / 2)
            g.DrawString(Text, TextFont, New SolidBrush(ForeColor), pt)

        End If
        g.Dispose()
        Return NewColBitMap
    End Function

    Public Sub SetImageIcon(ByRef Img As Image, Ico As Icon, pt As Point, Optional width As Single = 16)
        ' Asks the Icon for its frame nearest to width x width. If that frame is still wider, the
        ' icon's default bitmap is stretched to width x width, offset by pt; a narrower frame is
        ' kept at its own size, and pt is only used on the stretch path.
        Img = New Icon(Ico, New Size(width, width)).ToBitmap
        If Img.Size.Width > width Then
            Img = GetRescaledImage(Ico.ToBitmap, width, width, pt)
        End If
    End Sub

    ' ****************************************************************************************
    ' Ridiscalauna Bitmap quadrata
    ' ****************************************************************************************	
    Public Function GetRescaledImage(ByRef cImg As Bitmap, size As Drawing.Size, MaxSize As Drawing.Size, background As Color, Optional Proportionality As Boolean = True, Optional Alpha As Byte = 100) As Bitmap
        'scaled destination
        Dim dImg As Bitmap

        'ptr X and Y
        Dim ptr As New Point(0, 0)

        'destination size (default size)
        Dim dSize As New Size(size)

        'alpha shot
        Dim alphaShot As New SolidBrush(Color.FromArgb(Int(Alpha * 255 / 100), background))

        'avoid invalid size
        If (size.Height <= 0 Or size.Width <= 0) Then
            ' A zero or negative size returns an empty 1x1 bitmap before anything is drawn.
            dImg = New Bitmap(1, 1)
            Return dImg
        End If

        'check if exist a max size
        If MaxSize.Width < size.Width Or MaxSize.Height < size.Height Then
            'assign the max size
            dSize = New Size(MaxSize)
        End If

        'if is a proportionality resize
        If Proportionality Then
            'the ratio
            Dim Ratio As Single = (cImg.Width / cImg.Height)

            'set proportionality height, or width when the image is relatively taller
            If dSize.Width / Ratio > dSize.Height Then dSize.Width = (dSize.Height * Ratio) Else dSize.Height = (dSize.Width / Ratio)
        End If

        ' Example: a 200x100 source in a 64x64 frame has ratio 2, and 64/2=32 is not above 64, so
        ' the height becomes 32 and the image is drawn at (0,16), with background above and below.
        If size.Width <> dSize.Width Or size.Height <> dSize.Height Then
            'if destination size is minor, set position for center
            ptr.X = (size.Width - dSize.Width) / 2
            ptr.Y = (size.Height - dSize.Height) / 2
        End If

        ' The bitmap always has the requested size, not dSize, so a MaxSize smaller than size
        ' leaves a background margin round the image; when MaxSize is smaller in either direction
        ' it replaces both dimensions.
        dImg = New Bitmap(size.Width, size.Height, Imaging.PixelFormat.Format32bppArgb)

        Using g As Graphics = Graphics.FromImage(dImg)
            'set background color
            g.Clear(background)
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            ' Alpha is a percentage turned into a 0-255 channel: 40 gives Int(102)=102. Below 100
            ' a rectangle of the background colour at that alpha is laid over the drawn image; at
            ' 100 nothing is laid over it.
            g.DrawImage(cImg, ptr.X, ptr.Y, dSize.Width, dSize.Height)

            'clear alpha
            If Alpha < 100 Then g.FillRectangle(alphaShot, ptr.X, ptr.Y, dSize.Width, dSize.Height)
        End Using
        'returning new image
        Return dImg
    End Function

    ''' <summary>
    ''' Stretches cImg to exactly W x H without keeping proportion. A non-zero Origin shifts the
    ''' drawing, leaving that strip transparent and cutting off the far edges. cImg is only read.
    ''' </summary>
    Public Function GetRescaledImage(ByRef cImg As Bitmap, W As Integer, H As Integer, Origin As Point) As Bitmap

        Dim newImage As Image = New Bitmap(W, H, Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(newImage)
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            g.DrawImage(cImg, Origin.X, Origin.Y, W, H)
        End Using
        Return newImage
    End Function

End Module
