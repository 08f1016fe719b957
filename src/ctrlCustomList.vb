' Two ListView controls with the same setup: details view, grid lines, and a progress bar and
' status label docked at the bottom. Each draws a background image with an alpha value.
' ctrlCustomListCheck builds on SelectVisibleCheckboxListView, and ctrlCustomList builds on
' ListView. Each keeps its source image in m_BackgroundImage and gives the base a copy from
' GetRescaledImage when the size, back color, visibility or image changes, disposing the copy it
' replaces. Busy locks the control while work runs, and ListViewStrumComparer orders items by
' their text.
Imports CustDrawListViews

Public Class ctrlCustomListCheck
    Inherits SelectVisibleCheckboxListView

    ''' <summary>
    ''' Both child controls stay hidden until Busy is set to True.
    ''' </summary>
    Friend WithEvents Progress As New ProgressBar
    Friend TextMsg As New System.Windows.Forms.Label
    Private m_busy As Boolean = False
    Private m_BackgroundImageResize As Boolean = True
    Dim m_BackgroundImage As Image
    ''' <summary>
    ''' Passed to GetRescaledImage on each rerender. As a Byte it ranges from 0 to 255.
    ''' </summary>
    Dim m_BackgroundAlpha As Byte = 100

    Public Sub New()
        MyBase.New()

        MultiSelect = True
        FullRowSelect = True
        ResizeRedraw = True
        GridLines = True
        View = View.Details
        Font = New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point)

        ' A blank 100 x 100 image, so the rerender always has a source before a real image is set.
        m_BackgroundImage = New Bitmap(100, 100, Imaging.PixelFormat.Format32bppArgb)

        BackColor = SystemColors.Window
        BackgroundImageTiled = True
        HeaderStyle = ColumnHeaderStyle.Nonclickable
        ShowItemToolTips = True
        UseCompatibleStateImageBehavior = False
        Controls.Add(Progress)
        Controls.Add(TextMsg)

        With TextMsg
            .AutoSize = True
            .TextAlign = ContentAlignment.MiddleCenter
            .Text = ""
            .Dock = DockStyle.Bottom
            .Visible = False
        End With

        With Progress
            .Visible = False
            .Dock = DockStyle.Bottom
        End With
        ' Sets the z-order of the two bottom-docked children, which decides how they stack at the
        ' bottom edge.
        TextMsg.BringToFront()
        Progress.BringToFront()

    End Sub


    Public Property BackgroundImageResize As Boolean
        Get
            Return m_BackgroundImageResize
        End Get
        Set(value As Boolean)
            m_BackgroundImageResize = value
            ' Rerenders right away so the new mode shows without waiting for a resize.
            ctrlCustomList_Resize(Me, New System.EventArgs)
        End Set
    End Property

    Public Property ProgressValue As Single
        Get
            Return Progress.Value
        End Get
        Set(value As Single)
            ' The Single is converted to an Integer. ProgressBar.Value throws outside Minimum to
            ' Maximum (0 to 100 by default), and in that case the style is not changed. At 100 the
            ' bar switches to marquee, and a lower value switches it back to continuous.
            Progress.Value = value
            If value >= 100 Then
                Progress.Style = ProgressBarStyle.Marquee
            ElseIf Progress.Style = ProgressBarStyle.Marquee Then
                Progress.Style = ProgressBarStyle.Continuous
            End If
        End Set
    End Property

    Public Property BackgroundAlpha As Byte
        Get
            Return m_BackgroundAlpha
        End Get
        Set(value As Byte)
            ' Stores the new alpha, which takes effect on the next rerender from Resize,
            ' BackColorChanged or VisibleChanged.
            If m_BackgroundAlpha <> value Then
                m_BackgroundAlpha = value
                MyBase.BackgroundImage = m_BackgroundImage
            End If

        End Set
    End Property

    Public Property BackgroundImage As Object
        Get
            Return m_BackgroundImage
        End Get
        Set(value As Object)
            ' The value becomes the source image, and the base immediately gets a rendered copy of
            ' it.
            m_BackgroundImage = value
            ctrlCustomList_Resize(Me, New System.EventArgs)

        End Set
    End Property

    Public Property Busy As Boolean
        Get
            Return m_busy
        End Get
        Set(ByVal value As Boolean)
            ' Set TextMsg.Text before Busy = True, because the label is shown only if it already
            ' has text. Leaving busy clears the text. DoEvents lets the UI repaint before the
            ' caller continues.
            m_busy = value
            Me.Enabled = Not m_busy
            If TextMsg.Text <> "" Then TextMsg.Visible = m_busy
            Progress.Visible = m_busy
            If m_busy Then
                Cursor = Cursors.WaitCursor
            Else
                TextMsg.Text = ""
                Cursor = Cursors.Default
            End If
            My.Application.DoEvents()
        End Set
    End Property

    Private Sub ctrlCustomList_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        ' GetRescaledImage takes the back color, so a color change needs a new render.
        ctrlCustomList_Resize(Me, New System.EventArgs)

    End Sub

Private Sub ctrlCustomList_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    ' The rendered copy it replaces is disposed; BackgroundAlpha may have handed the base the source.
    Dim oldBmp As Image = MyBase.BackgroundImage
    ' If resize of image is needed...
    If m_BackgroundImageResize And Size.Width > 0 And Size.Height > 0 Then
        ' In resize mode the control size is passed as the target; otherwise the image's own size
        ' is passed.
        MyBase.BackgroundImage = GetRescaledImage(m_BackgroundImage, Size, m_BackgroundImage.Size, MyBase.BackColor, True, m_BackgroundAlpha)
    Else
        MyBase.BackgroundImage = GetRescaledImage(m_BackgroundImage, m_BackgroundImage.Size, m_BackgroundImage.Size, MyBase.BackColor, True, m_BackgroundAlpha)
    End If
    ' Skipping the source matters because BackgroundAlpha can make the base hold m_BackgroundImage
    ' itself.
    If oldBmp IsNot Nothing AndAlso oldBmp IsNot m_BackgroundImage Then oldBmp.Dispose()
End Sub

Private Sub ctrlCustomList_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
    ' Rerenders whenever the control becomes visible, so the copy matches its current size and
    ' color.
    If Visible Then ctrlCustomList_Resize(Me, New System.EventArgs())
End Sub

    'This class handles the mechanism of sorting
    Public Class ListViewStrumComparer
        Implements IComparer
        ''' <summary>
        ''' Compare reads only each item's Text, so col does not change the result.
        ''' </summary>
        Private col As Integer
        Private order As SortOrder

        Public Sub New()
            col = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
            col = column
            Me.order = order
        End Sub

        ''' <summary>
        ''' Compares the two items' Text with the VB string operators and flips the sign for
        ''' Descending. For example, "b" against "a" gives 1 ascending and -1 descending, and equal
        ''' texts give 0.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnVal As Integer = -1

            Dim listviewX As ListViewItem, listviewY As ListViewItem
            listviewX = CType(x, ListViewItem)
            listviewY = CType(y, ListViewItem)

            If listviewX.Text Is Nothing Or listviewY.Text Is Nothing Then returnVal = 0

            ' Compare the item as a string
            If listviewX.Text < listviewY.Text Then
                returnVal = -1
            ElseIf listviewX.Text > listviewY.Text Then
                returnVal = 1
            Else
                returnVal = 0
            End If

            ' Reverse the value if a desending sort is specified
            If (order = SortOrder.Descending) Then returnVal *= -1

            Return returnVal
        End Function


    End Class
End Class


''' <summary>
''' Same as ctrlCustomListCheck but based on ListView. Here BackgroundImageResize and
''' BackgroundAlpha rerender, but only when the value actually changes.
''' </summary>
Public Class ctrlCustomList
    Inherits ListView

    Friend WithEvents Progress As New ProgressBar
    Friend TextMsg As New System.Windows.Forms.Label
    Private m_busy As Boolean = False
    Private m_BackgroundImageResize As Boolean = True
    Dim m_BackgroundImage As Image
    Dim m_BackgroundAlpha As Byte = 100

    Public Sub New()
        MultiSelect = True
        FullRowSelect = True
        ResizeRedraw = True
        GridLines = True
        View = View.Details
        Font = New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point)

        m_BackgroundImage = New Bitmap(100, 100, Imaging.PixelFormat.Format32bppArgb)

        BackColor = SystemColors.Window
        BackgroundImageTiled = True
        HeaderStyle = ColumnHeaderStyle.Nonclickable
        ShowItemToolTips = True
        UseCompatibleStateImageBehavior = False
        Controls.Add(Progress)
        Controls.Add(TextMsg)

        With TextMsg
            .AutoSize = True
            .TextAlign = ContentAlignment.MiddleCenter
            .Text = ""
            .Dock = DockStyle.Bottom
            .Visible = False
        End With

        With Progress
            .Visible = False
            .Dock = DockStyle.Bottom
        End With
        TextMsg.BringToFront()
        Progress.BringToFront()

    End Sub

    Public Property BackgroundImageResize As Boolean
        Get
            Return m_BackgroundImageResize
        End Get
        Set(value As Boolean)
            ' Setting the same value again skips the rerender.
            If m_BackgroundImageResize <> value Then
                m_BackgroundImageResize = value
                ctrlCustomList_Resize(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property ProgressValue As Single
        Get
            Return Progress.Value
        End Get
        Set(value As Single)
            Progress.Value = value
            If value >= 100 Then
                Progress.Style = ProgressBarStyle.Marquee
            ElseIf Progress.Style = ProgressBarStyle.Marquee Then
                Progress.Style = ProgressBarStyle.Continuous
            End If
        End Set
    End Property

    Public Property BackgroundAlpha As Byte
        Get
            Return m_BackgroundAlpha
        End Get
        Set(value As Byte)
            If m_BackgroundAlpha <> value Then
                m_BackgroundAlpha = value
                ' Unlike ctrlCustomListCheck, an alpha change rerenders at once.
                ctrlCustomList_Resize(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property BackgroundImage As Object
        Get
            Return m_BackgroundImage
        End Get
        Set(value As Object)
            m_BackgroundImage = value
            ctrlCustomList_Resize(Me, New System.EventArgs)

        End Set
    End Property

    Public Property Busy As Boolean
        Get
            Return m_busy
        End Get
        Set(ByVal value As Boolean)
            m_busy = value
            Me.Enabled = Not m_busy
            If TextMsg.Text <> "" Then TextMsg.Visible = m_busy
            Progress.Visible = m_busy
            If m_busy Then
                Cursor = Cursors.WaitCursor
            Else
                TextMsg.Text = ""
                Cursor = Cursors.Default
            End If
            My.Application.DoEvents()
        End Set
    End Property

    Private Sub ctrlCustomList_BackColorChanged(sender As Object, e As EventArgs) Handles Me.BackColorChanged
        ctrlCustomList_Resize(Me, New System.EventArgs)

    End Sub

Private Sub ctrlCustomList_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    ' The rendered copy it replaces is disposed.
    Dim oldBmp As Image = MyBase.BackgroundImage
    ' If resize of image is needed...
    If m_BackgroundImageResize And Size.Width > 0 And Size.Height > 0 Then
        MyBase.BackgroundImage = GetRescaledImage(m_BackgroundImage, Size, m_BackgroundImage.Size, BackColor, True, m_BackgroundAlpha)
    Else
        MyBase.BackgroundImage = GetRescaledImage(m_BackgroundImage, m_BackgroundImage.Size, m_BackgroundImage.Size, BackColor, True, m_BackgroundAlpha)
    End If
    ' In this class the base only ever holds rendered copies, so the previous one is always
    ' disposed.
    If oldBmp IsNot Nothing Then oldBmp.Dispose()
End Sub

Private Sub ctrlCustomList_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
    If Visible Then ctrlCustomList_Resize(Me, New System.EventArgs())
End Sub

End Class
