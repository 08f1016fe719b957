''' <summary>
''' A PictureBox that paints itself one of two ways: with no icon, its Paint handler draws a
''' coloured shape with text through ModuleIcon.DrawRoundTextIcon; with an icon, it hands the icon
''' to SetPicturesIcon, which sets it as the base Image. Setting Image keeps the source bitmap in
''' m_image and derives m_Icon from it, and each resize rebuilds m_Icon from m_image at the new
''' size. m_RefreshIcon marks the shown icon as stale, so SetPicturesIcon runs on a paint only after
''' an icon, image, alignment or size change. Most property setters store the value and repaint only
''' when it changes.
''' </summary>
Public Class PictureBoxText
    Inherits PictureBox

    ''' <summary>
    ''' Source bitmap kept so a resize can rebuild m_Icon at the new size; Nothing when the icon was
    ''' set directly.
    ''' </summary>
    Dim m_image As Bitmap
    Dim m_ForeColor As Color = Color.Black
    ''' <summary>
    ''' Clear colour round the shape; it follows BackColor through the BackColorChanged handler.
    ''' </summary>
    Dim m_BackGround As Color = Color.White
    ''' <summary>
    ''' Fill colour of the shape itself.
    ''' </summary>
    Dim m_Color As Color = Color.Green
    Dim m_Text As String = ""
    Dim m_square As Boolean = True
    Dim m_type As eModeRectangle = eModeRectangle.Rectangle
    Dim m_TextAlign As eModeTextAlign = eModeTextAlign.middle
    Dim m_Icon As Icon = Nothing
    ''' <summary>
    ''' Pen width for the rectangle, circle and triangle outlines; zero or less draws no outline.
    ''' </summary>
    Dim m_Border As Single = 0.5
    Dim m_BorderColor As Color = Color.Black
    ''' <summary>
    ''' Set when the shown icon must be rebuilt on the next paint; cleared as soon as that paint
    ''' starts placing it.
    ''' </summary>
    Dim m_RefreshIcon As Boolean = False
    ''' <summary>
    ''' A size of (0,0) means no lock: the shape then fills the clip bounds and the icon uses a
    ''' Width x Width box.
    ''' </summary>
    Dim m_LockSize As Size
    Dim m_AutofontSize As Boolean = False

    Public Sub New()
        MyBase.New()

        ' Both constructors set a bold 10 pt Arial and zero margin and padding, so the shape can
        ' fill the whole control.
        MyBase.Font = New Font("Arial", 10.0F, FontStyle.Bold)
        Margin = New Padding(0)
        Padding = New Padding(0)
        m_LockSize = New Size(0, 0)

    End Sub

    Public Sub New(Text As String, bgColor As Color)
        MyBase.New()

        m_Color = bgColor
        m_Text = Text
        m_LockSize = New Size(0, 0)
        MyBase.Font = New Font("Arial", 10.0F, FontStyle.Bold)
        Margin = New Padding(0)
        Padding = New Padding(0)
        Invalidate()
    End Sub

    Private Sub PictureBoxText_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        m_BackGround = BackColor
    End Sub

    Private Sub PictureBoxText_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If m_Icon Is Nothing Then
            If m_LockSize = New Size(0, 0) Then
                ' DrawRoundTextIcon clears the whole clip first, covering any base Image left from
                ' an earlier icon.
                ModuleIcon.DrawRoundTextIcon(e.Graphics, m_Text, Font, m_BackGround, m_Color, m_ForeColor, m_type, m_TextAlign, m_square, m_Border, m_BorderColor.ToArgb(), m_AutofontSize)
            Else
                ModuleIcon.DrawRoundTextIcon(e.Graphics, m_LockSize, m_Text, Font, m_BackGround, m_Color, m_ForeColor, m_type, m_TextAlign, m_square, m_Border, m_BorderColor.ToArgb(), m_AutofontSize)

            End If
        Else
            ' Placing the icon sets the base Image, which repaints the control; clearing the flag
            ' first keeps that repaint from placing the icon again.
            If m_RefreshIcon AndAlso m_Icon IsNot Nothing Then
                m_RefreshIcon = False
                If m_LockSize = New Size(0, 0) Then
                    ' Only the width of this size reaches SetImageIcon, so the icon is scaled to
                    ' at most the control's width.
                    ModuleIcon.SetPicturesIcon(Me, m_Icon, New Size(Width, Width), m_TextAlign)
                Else
                    ModuleIcon.SetPicturesIcon(Me, m_Icon, m_LockSize, m_TextAlign)

                End If
            End If
        End If
    End Sub

    Public Overrides Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Drawing.Font)
            MyBase.Font = value
            Me.Invalidate()
        End Set
    End Property

    Public Overrides Property ForeColor As Color
        Get
            ' ForeColor lives in a field, not in the base property, and is the colour of the
            ' shape's text.
            Return m_ForeColor
        End Get
        Set(ByVal value As Color)
            If m_ForeColor <> value Then
                m_ForeColor = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            If m_Text <> value Then
                m_Text = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property Color As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            If m_Color <> value Then
                m_Color = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property AutoFontSize As Boolean
        Get
            ' When set, the text shrinks to fit the shape's height.
            Return m_AutofontSize
        End Get
        Set(ByVal value As Boolean)
            If m_AutofontSize <> value Then
                m_AutofontSize = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property TextAlign As eModeTextAlign
        Get
            Return m_TextAlign
        End Get
        Set(ByVal value As eModeTextAlign)
            If m_TextAlign <> value Then
                m_TextAlign = value
                ' Alignment also moves a shown icon, so it is flagged for rebuilding.
                If m_Icon IsNot Nothing Then m_RefreshIcon = True
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property Square As Boolean
        Get
            Return m_square
        End Get
        Set(ByVal value As Boolean)
            If m_square <> value Then
                ' The shape follows Square at once; the icon takes the new proportion only when
                ' Image or a resize next rescales m_image.
                m_square = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property LockSize As Size
        Get
            Return m_LockSize
        End Get
        Set(ByVal value As Size)
            If m_LockSize <> value Then
                ' With no icon the locked size replaces the clip size and is centred in it; with
                ' an icon its width sizes the icon at the next refresh.
                m_LockSize = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property type As eModeRectangle
        Get
            Return m_type
        End Get
        Set(ByVal value As eModeRectangle)
            If m_type <> value Then
                m_type = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property Border As Single
        Get
            Return m_Border
        End Get
        Set(ByVal value As Single)
            If m_Border <> value Then
                m_Border = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            If m_BorderColor <> value Then
                m_BorderColor = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Overloads Property Image As Bitmap
        Get
            ' This shadows the base Image: the getter returns a new bitmap of the current icon,
            ' not the bitmap passed in, and Nothing when no icon is held.
            If m_Icon Is Nothing Then
                Return Nothing
            Else
                Return m_Icon.ToBitmap()
            End If
        End Get
        Set(value As Bitmap)
            m_image = value
            If m_image IsNot Nothing Then
                Dim bmScale As Bitmap
                ' Square scales to Width x Width, otherwise to the control's size, stretching
                ' without keeping proportion.
                If m_square Then
                    bmScale = ModuleIcon.GetRescaledImage(value, Width, Width, New Point(0, 0))
                Else
                    bmScale = ModuleIcon.GetRescaledImage(value, Width, Height, New Point(0, 0))
                End If
                m_Icon = ModuleIcon.IconFromBitmap(bmScale)
                ' The Icon from IconFromBitmap owns its own handle, so the scaled bitmap can be
                ' released right away.
                bmScale.Dispose()
            Else
                m_image = Nothing
                ' Without an image the badge is drawn again.
                m_Icon = Nothing
            End If
            m_RefreshIcon = True
            Invalidate()
        End Set
    End Property

    Public Property Icon As Icon
        Get
            Return m_Icon
        End Get
        Set(value As Icon)
            ' Any value is stored while no icon is held; otherwise only one that Equals reports as
            ' different. Setting Nothing returns the control to drawing the shape.
            If ((m_Icon Is Nothing) OrElse (Not m_Icon.Equals(value))) Then
                m_Icon = value
                ' The icon replaces the image, so a resize no longer rebuilds the icon from it.
                m_image = Nothing
                m_RefreshIcon = True
                Me.Invalidate()
            End If
        End Set
    End Property

    Private Sub PictureBoxText_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Rebuilds the icon from the kept source at the new size; an icon set directly is only
        ' placed again.
        If m_image IsNot Nothing Then
            Dim bmScale As Bitmap
            If m_square Then
                bmScale = ModuleIcon.GetRescaledImage(m_image, Width, Width, New Point(0, 0))
            Else
                bmScale = ModuleIcon.GetRescaledImage(m_image, Width, Height, New Point(0, 0))
            End If

            m_Icon = ModuleIcon.IconFromBitmap(bmScale)
            bmScale.Dispose()
        End If

        m_RefreshIcon = True
        Me.Invalidate()
    End Sub
End Class
