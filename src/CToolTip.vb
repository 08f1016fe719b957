' Draws an owner-drawn tooltip that can show, for each registered control, an optional image, a
' title, a key and a message, each with its own font and color. SetToolTip stores or updates a
' ToolTipControl entry and calls ComputeTooltipArea, which measures the texts and stores the tip
' size and draw positions in that entry. It then registers a run of zeros with the base ToolTip so
' the base shows a tip for that control. When a tip pops up, OnPopup copies the hovered control's
' entry into m_oCurrent and sets the tip size, and OnDraw then paints only from m_oCurrent. This
' means the Popup event must run before Draw for the right entry to be painted.
Imports System.Drawing.Drawing2D

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CToolTip
    Inherits ToolTip

    'ToolTip overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the ToolTip Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the ToolTip Component Designer
    'It can be modified using the ToolTip Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Point size shared by the three Arial fonts created in New, so title, key and message all
    ''' start at the same size.
    ''' </summary>
    Private Const FONT_SIZE As Single = 10.0

    ''' <summary>
    ''' A registered control with its texts, its optional image, and the layout in Loc filled in by
    ''' ComputeTooltipArea. Because this is a Structure, an entry read from the list is a copy, and
    ''' changes only last if the copy is written back by index.
    ''' </summary>
    Public Structure ToolTipControl
        Dim Ctl As Control
        Dim Img As Bitmap
        Dim Tit As String
        Dim Key As String
        Dim Msg As String
        Dim Loc As stc_ToolTipDim
    End Structure
    ''' <summary>
    ''' Layout of one entry. rTot is the whole tip size including the 8-unit margins, and the PointF
    ''' fields are the top-left draw positions of the image, title, key and message.
    ''' </summary>
    Public Structure stc_ToolTipDim
        Dim rTot As System.Drawing.Size
        Dim Img As PointF
        Dim Tit As PointF
        Dim Key As PointF
        Dim Msg As PointF

    End Structure

    ''' <summary>
    ''' One entry per control when entries are added through SetToolTip, which matches controls by
    ''' reference before appending.
    ''' </summary>
    Private ToolTipControls As New List(Of ToolTipControl)
    ''' <summary>
    ''' Message text as OnDraw draws it, with " - " in front when the entry has a key.
    ''' </summary>
    Private m_sMsgLine As String
    ''' <summary>
    ''' The entry being laid out or drawn. ComputeTooltipArea and OnPopup set it, and OnDraw reads
    ''' it.
    ''' </summary>
    Private m_oCurrent As ToolTipControl

    ''' <summary>
    ''' Message-only form: the key and title are empty and there is no image.
    ''' </summary>
    Public Sub SetToolTip(cCtl As Control, sMsg As String)
        SetToolTip(cCtl, String.Empty, sMsg, String.Empty)
    End Sub

    Public Sub SetToolTip(cCtl As Control, sKey As String, sMsg As String, sTit As String)
        SetToolTip(cCtl, sKey, sMsg, sTit, Nothing)
    End Sub

    ''' <summary>
    ''' If cCtl is already registered, its entry is updated in place; otherwise a new entry is
    ''' appended. Either way the entry's layout is then recomputed. A Nothing title is turned into
    ''' an empty string before it is stored.
    ''' </summary>
    Public Sub SetToolTip(cCtl As Control, sKey As String, sMsg As String, sTit As String, cImg As Bitmap)
        Dim bNew As Boolean = False
        Dim oItem As New ToolTipControl
        Dim iIdx As Integer

        Try
            If sTit Is Nothing Then sTit = String.Empty
            For i As Integer = 0 To ToolTipControls.Count - 1
                oItem = ToolTipControls.Item(i)
                If oItem.Ctl Is cCtl Then
                    ' Here bNew = True means the control was found. False makes the block below
                    ' append a new entry.
                    bNew = True
                    oItem.Tit = sTit
                    oItem.Key = sKey
                    oItem.Msg = sMsg
                    oItem.Img = cImg
                    ' The Structure copy has to be stored back, or the new texts would be lost.
                    ToolTipControls.Item(i) = oItem
                    iIdx = i
                    Exit For
                End If
            Next i
            If bNew = False Then
                oItem = New ToolTipControl
                oItem.Ctl = cCtl
                oItem.Tit = sTit
                oItem.Key = sKey
                oItem.Msg = sMsg
                oItem.Img = cImg
                ToolTipControls.Add(oItem)
                iIdx = ToolTipControls.Count - 1
            End If

            ' iIdx points at either the updated entry or the one just appended, so only that
            ' entry's layout is recomputed.
            ComputeTooltipArea(iIdx)

        Catch ex As Exception
            ' Any exception is passed to DebugAssert and is not raised to the caller.
            DebugAssert(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Measures the entry's texts with a scratch Graphics, writes the total size and the draw
    ''' positions into the entry's Loc, and registers the control with the base ToolTip. It returns
    ''' the run of zeros it gave the base.
    ''' </summary>
    Private Function ComputeTooltipArea(ByVal iIdx As Integer) As String

        Dim fArea_W As Single, fArea_H As Single
        Dim fFnt_Sys_W As Single
        ' If an exception happens before sPlaceholder is reset to "0", the returned value is still
        ' "M".
        Dim sPlaceholder As String = "M", iW_Img As Single

        Try

            ' The copy is edited below and stored back into the list once the layout is done.
            m_oCurrent = ToolTipControls(iIdx)
            ' Calcola lo spazio necessario per le due scritte

            Dim bmp As New Bitmap(200, 100)
            ' The bitmap exists only to supply a Graphics for MeasureString, and its 200 x 100
            ' size does not limit the measurements.
            Dim g As Graphics = Graphics.FromImage(bmp)

            Dim sizeT As SizeF = g.MeasureString(m_oCurrent.Tit, m_cFnt_Tit)
            Dim sizeM As SizeF = g.MeasureString(m_oCurrent.Msg, m_cFnt_Msg)
            Dim sizeK As SizeF = g.MeasureString(m_oCurrent.Key, m_cFnt_Key)

            ' Example: a title 80 wide, a key 30, a message 120 and " - " 15 give a width of
            ' Max(80, 165) = 165.
            fArea_W = Math.Max(sizeT.Width, sizeM.Width + sizeK.Width + g.MeasureString(" - ", m_cFnt_Msg).Width)
            ' The second line's height uses the key's measured height, with a fixed gap of 4 below
            ' the title.
            fArea_H = sizeT.Height + 4 + sizeK.Height

            ' Se è stata impostata un'immagine allora lo spazio dedicato al testo deve tenerne conto
            iW_Img = 0
            If (Not m_oCurrent.Img Is Nothing) Then
                ' An image adds its width plus a fixed gap of 4, and raises the height to the
                ' image height if the image is taller.
                fArea_W += m_oCurrent.Img.Width + 4 ' Lo spazio dall'immagine è fisso = 4
                fArea_H = Math.Max(fArea_H, m_oCurrent.Img.Height)
                iW_Img = m_oCurrent.Img.Width
            End If

            ' Ora che si conosce lo spazio occupato dal contenuto del tooltip, lo alloca
            fArea_W = fArea_W + 8  ' alloca 8 punti di margine
            ' Example: 165 of text with a 16-wide image gives 165 + 20 + 8 = 193. CInt then rounds
            ' both values to the nearest integer for rTot.
            fArea_H = fArea_H + 8  ' alloca 8 punti di margine
            m_oCurrent.Loc.rTot = New Size(CInt(fArea_W), CInt(fArea_H))

            ' Calcola le coordinate di stampa
            m_oCurrent.Loc.Img = Nothing
            ' Immagine
            If Not m_oCurrent.Img Is Nothing Then
                m_oCurrent.Loc.Img.X = 4
                ' Centers the image vertically. For example, a total height of 44 and an image 16
                ' high give Y = 14.
                m_oCurrent.Loc.Img.Y = (m_oCurrent.Loc.rTot.Height - m_oCurrent.Img.Height) / 2
            Else
                m_oCurrent.Loc.Img.X = 0
                m_oCurrent.Loc.Img.Y = 0
            End If

            ' Titolo
            m_oCurrent.Loc.Tit = Nothing
            If m_oCurrent.Tit = "" Then
                m_oCurrent.Loc.Tit.X = 0
                ' The -4 cancels the +4 that Key.Y adds below, so with an empty title the key line
                ' starts at (height - key height) / 2 plus the measured title height.
                m_oCurrent.Loc.Tit.Y = (m_oCurrent.Loc.rTot.Height - sizeK.Height) / 2 - 4
            Else
                ' Text starts after the image plus a gap of 4. Without an image, Img.X and iW_Img
                ' are both 0, so X is 4.
                m_oCurrent.Loc.Tit.X = m_oCurrent.Loc.Img.X + iW_Img + 4
                m_oCurrent.Loc.Tit.Y = 4 ' fisso
            End If

            ' Key
            m_oCurrent.Loc.Key = Nothing
            ' The key always takes the same left edge as a non-empty title.
            m_oCurrent.Loc.Key.X = m_oCurrent.Loc.Img.X + iW_Img + 4
            m_oCurrent.Loc.Key.Y = m_oCurrent.Loc.Tit.Y + sizeT.Height + 4

            ' Descrizione
            m_oCurrent.Loc.Msg = Nothing
            ' The message starts the key's measured width minus 6 to the right of the key's start,
            ' and on the same line as the key.
            m_oCurrent.Loc.Msg.X = m_oCurrent.Loc.Key.X + sizeK.Width - 6
            m_oCurrent.Loc.Msg.Y = m_oCurrent.Loc.Tit.Y + sizeT.Height + 4

            ' Stores the finished layout back into the list.
            ToolTipControls(iIdx) = m_oCurrent
            sPlaceholder = "0"
            ' Grows a string of zeros in m_cFnt_Sys until its measured width reaches fArea_W. For
            ' example, with zeros about 7 wide and an area of 193, it stops at about 28 zeros.
            ' m_cFnt_Sys is the message box font until the first draw, and after that it is the
            ' font OnDraw was given.
            Do
                fFnt_Sys_W = g.MeasureString(sPlaceholder, m_cFnt_Sys).Width
                If fFnt_Sys_W < fArea_W Then
                    sPlaceholder += "0"
                Else
                    Exit Do
                End If
            Loop
            g.Dispose()
            bmp.Dispose()
            ' The base ToolTip only needs some text to show a tip for the control; what the user
            ' sees is painted by OnDraw.
            MyBase.SetToolTip(m_oCurrent.Ctl, sPlaceholder)
            Debug.Print("Tooltip set: " & m_oCurrent.Ctl.Name & " " & sPlaceholder)

        Catch ex As Exception
            DebugAssert(ex)
        End Try

        Return sPlaceholder

    End Function

    'non funzionano, mancano almeno DrawToolTipEventArgs
    <ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Shadows Property OwnerDraw As Boolean
        Get
            ' This only reads or writes the local flag. The base OwnerDraw, set to True in New, is
            ' left unchanged, so OnDraw keeps painting.
            Return m_bOwnerDraw
        End Get
        Set(value As Boolean)
            m_bOwnerDraw = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern: the base stays non-balloon as New set it.
    ''' </summary>
    <ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Shadows Property IsBalloon As Boolean
        Get
            Return m_bIsBalloon
        End Get
        Set(value As Boolean)
            m_bIsBalloon = value
        End Set
    End Property

    ''' <summary>
    ''' OnDraw takes its text colors from TitleColor, KeyColor and DescriptionColor, not from this
    ''' value.
    ''' </summary>
    <ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Shadows Property ForeColor As Color
        Get
            Return m_ForeColor
        End Get
        Set(value As Color)
            m_ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Passes through to the base. OnDraw clears the tip with this color, then draws the background
    ''' image over it if one is set.
    ''' </summary>
    <ComponentModel.Description("Gets or sets the background color for the ToolTip." & vbLf & vbLf & "Note: No background color will be taken into account if a background image is set!")>
    Public Shadows Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Removes the first entry whose control Equals cCtl. Exit For is needed because changing the
    ''' list inside For Each would make the next iteration throw.
    ''' </summary>
    Sub RemoveToolTip(cCtl As Control)
        For Each Item In ToolTipControls
            If Item.Ctl.Equals(cCtl) Then
                ToolTipControls.Remove(Item)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a copy of the entry, so changing it does not update the list. For an unregistered
    ''' control it returns an empty entry whose Ctl is Nothing.
    ''' </summary>
    Function GetToolTip(ByVal cCtl As Control) As ToolTipControl

        Dim c As New ToolTipControl

        For Each cItem In ToolTipControls
            If cItem.Ctl Is cCtl Then
                c = cItem
                Exit For
            End If
        Next

        Return c
    End Function

    ' Attributo inutile quanto una pezza da piedi
    <ComponentModel.DefaultValue("ToolTip title")>
    Public Shadows Property ToolTipTitle As String
        Get
            ' The value is stored in a Shared field, while OnDraw draws each entry's own Tit.
            Return m_sTTT
        End Get
        Set(value As String)
            m_sTTT = value
        End Set
    End Property

    <ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Shadows Property Size As Size
        Get
            ' OnPopup uses this size only when AutoSize is False. The default is 100 x 70.
            Return m_Size
        End Get
        Set(value As Size)
            m_Size = value
        End Set
    End Property

    <ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Shadows Property AutoSize As Boolean
        Get
            ' When True, OnPopup sizes the tip to the entry's computed rTot instead of Size.
            Return m_bAutoSize
        End Get
        Set(value As Boolean)
            m_bAutoSize = value

        End Set
    End Property

    ''' <summary>
    ''' Resizes the given bitmap using Bicubic interpolation
    ''' </summary>
    ''' <param name="cImg">bitmap to be resized</param>
    ''' <param name="nW">new width</param>
    ''' <param name="nH">new height</param>
    ''' <returns>the resized Bitmap</returns>
    Private Function ResizeBitmap(cImg As Bitmap, nW As Integer, nH As Integer) As Bitmap

        ' Draws the whole source stretched into a new nW x nH bitmap and leaves the source
        ' unchanged. The caller must dispose the returned bitmap.
        Dim resizedBmp As New Bitmap(nW, nH)

        Using g As Graphics = Graphics.FromImage(resizedBmp)

            g.SmoothingMode = SmoothingMode.HighQuality
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            g.PixelOffsetMode = PixelOffsetMode.HighQuality

            ' set the SmoothingMode back HighQuality for the DrawImage method
            g.SmoothingMode = SmoothingMode.HighQuality

            ' draw the image
            g.DrawImage(cImg, New Rectangle(0, 0, nW, nH))

        End Using

        Return resizedBmp

    End Function ' ResizeBitmap

    Private Property ToolTipDescription As String
        Get
            Return m_sTTM
        End Get
        Set(value As String)
            ' Repeated passes are needed because one Replace only halves a run: four spaces become
            ' two, then one. Blank lines are collapsed the same way, so "a\n\n\nb" becomes "a\nb".
            Dim sTmp As String = value
            Do While sTmp.Contains("  ")
                sTmp = sTmp.Replace("  ", " ")
            Loop

            Do While sTmp.Contains(vbLf & vbLf)
                sTmp = sTmp.Replace(vbLf & vbLf, vbLf)
            Loop

            m_sTTM = sTmp
        End Set
    End Property
    Private Property ToolTipKey As String
        Get
            Return m_sTTK
        End Get
        Set(value As String)
            ' Same collapsing of spaces and line feeds as ToolTipDescription, stored in the key
            ' field.
            Dim sTmp As String = value
            Do While sTmp.Contains("  ")
                sTmp = sTmp.Replace("  ", " ")
            Loop

            Do While sTmp.Contains(vbLf & vbLf)
                sTmp = sTmp.Replace(vbLf & vbLf, vbLf)
            Loop

            m_sTTK = sTmp
        End Set
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
    Public Property TitleColor As Color
        Get
            ' The colors below are kept in Shared fields and read by OnDraw when each brush is
            ' created.
            Return m_iClr_Tit
        End Get
        Set(value As Color)
            m_iClr_Tit = value
        End Set
    End Property
    Public Property DescriptionColor As Color
        Get
            Return m_iClr_Msg
        End Get
        Set(value As Color)
            m_iClr_Msg = value
        End Set
    End Property
    Public Property KeyColor As Color
        Get
            Return m_iClr_Key
        End Get
        Set(value As Color)
            m_iClr_Key = value
        End Set
    End Property

    Public Shadows Property BackgroundImage As Bitmap
        Get
            ' Kept in a Shared field, and stretched to the tip's size on each draw.
            Return m_cBGI
        End Get
        Set(value As Bitmap)
            m_cBGI = value
        End Set
    End Property

    Public Property TitleFont As Font
        Get
            ' The fonts are used both for measuring in ComputeTooltipArea and for drawing.
            ' Changing one later does not update layouts already stored by SetToolTip.
            Return m_cFnt_Tit
        End Get
        Set(value As Font)
            m_cFnt_Tit = value
        End Set
    End Property
    Public Property KeyFont As Font
        Get
            Return m_cFnt_Key
        End Get
        Set(value As Font)
            m_cFnt_Key = value
        End Set
    End Property
    Public Property DescriptionFont As Font
        Get
            Return m_cFnt_Msg
        End Get
        Set(value As Font)
            m_cFnt_Msg = value
        End Set
    End Property

    <ComponentModel.Browsable(False), ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Shadows Property StripAmpersands As Boolean
        Get
            ' Stored per instance only.
            Return m_bStripAmpersands
        End Get
        Set(value As Boolean)
            m_bStripAmpersands = value
        End Set
    End Property

    Dim m_bOwnerDraw As Boolean               ' Internal use
    Dim m_bIsBalloon As Boolean               ' Internal use
    Dim m_ForeColor As Color                  ' Internal use
    Dim m_Size As Size = New Size(100, 70)
    Dim m_bAutoSize As Boolean = True
    ''' <summary>
    ''' Shared fields hold one value for every CToolTip in the process. A setter on one instance
    ''' affects all of them, and each New resets the colors, fonts and background image for all.
    ''' </summary>
    Dim Shared m_sTTT As String = String.Empty
    Dim Shared m_sTTM As String = String.Empty
    Dim Shared m_sTTK As String = String.Empty
    Dim Shared m_iClr_Tit As Color = Color.Black
    Dim Shared m_iClr_Msg As Color = Color.Black
    Dim Shared m_iClr_Key As Color = Color.Black
    Dim Shared m_cBGI As Bitmap
    Dim m_bStripAmpersands As Boolean

    Dim Shared m_cFnt_Msg As Font                         ' Internal use
    Dim Shared m_cFnt_Tit As Font
    Dim Shared m_cFnt_Key As Font
    Dim Shared m_cFnt_Sys As Font                  ' Initial size of the tooltip

    ''' <summary>
    ''' Runs before each tip is shown. It finds the hovered control's entry, cancels the tip if none
    ''' is found, and sets the size the base will use.
    ''' </summary>
    Private Sub OnPopup(sender As Object, e As PopupEventArgs)

        Dim bFound As Boolean = False

        Try
            For Each oItem In ToolTipControls
                If oItem.Ctl Is e.AssociatedControl Then
                    m_oCurrent = oItem ' Rende testo e colori disponibili anche all'esterno
                    bFound = True
                    Exit For
                End If
            Next

            ' A control registered with the base but missing from the list gets no tip.
            e.Cancel = Not (bFound)
            If AutoSize = False Then
                e.ToolTipSize = Size
            Else
                e.ToolTipSize = m_oCurrent.Loc.rTot
            End If
        Catch ex As Exception
            DebugAssert(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Paints the current entry in this order: back color, scaled background image, border, image,
    ''' then the three text lines.
    ''' </summary>
    Private Sub OnDraw(sender As Object, e As DrawToolTipEventArgs)

        Dim g As Graphics = e.Graphics

        ' Keeps the font the tip was given, so later ComputeTooltipArea calls measure the zeros in
        ' that font.
        m_cFnt_Sys = CType(e.Font.Clone, Font)

        Try
            ' Cancella lo sfondo
            g.Clear(BackColor)

            ' Immagine di sfondo (dimensione fittata al tooltip reale)
            If Not m_cBGI Is Nothing Then
                ' Works on a clone, so the shared m_cBGI is never disposed here. The clone and the
                ' resized copy are both disposed after drawing.
                Dim BGClone As Bitmap = CType(m_cBGI.Clone, Bitmap)
                Dim BGResized As Bitmap = ResizeBitmap(BGClone, m_oCurrent.Loc.rTot.Width, m_oCurrent.Loc.rTot.Height)
                g.DrawImage(BGResized, 0, 0)
                BGResized.Dispose()
                BGClone.Dispose()
            End If

            ' The border is drawn after the background image so the image cannot cover it.
            e.DrawBorder() 'draws the border of the tooltip
            ' Immagine customizzata (se presente)
            If Not m_oCurrent.Img Is Nothing Then
                ' Drawn at its own size, matching the width and height counted in
                ' ComputeTooltipArea.
                g.DrawImageUnscaled(m_oCurrent.Img, m_oCurrent.Loc.Img.X, m_oCurrent.Loc.Img.Y)
            End If

            Using bTit As New SolidBrush(m_iClr_Tit), bKey As New SolidBrush(m_iClr_Key), bMsg As New SolidBrush(m_iClr_Msg)
                ' Trim(vbLf) removes only leading and trailing line feeds, and only for drawing;
                ' the layout was measured with them included.
                g.DrawString(m_oCurrent.Tit.Trim(vbLf), m_cFnt_Tit, bTit, m_oCurrent.Loc.Tit.X, m_oCurrent.Loc.Tit.Y)
                g.DrawString(m_oCurrent.Key.Trim(vbLf), m_cFnt_Key, bKey, m_oCurrent.Loc.Key.X, m_oCurrent.Loc.Key.Y)
                ' The " - " separator matches the extra width that ComputeTooltipArea added for
                ' it.
                If m_oCurrent.Key <> "" Then m_sMsgLine = " - " & m_oCurrent.Msg Else m_sMsgLine = m_oCurrent.Msg
                g.DrawString(m_sMsgLine.Trim(vbLf), m_cFnt_Msg, bMsg, m_oCurrent.Loc.Msg.X, m_oCurrent.Loc.Msg.Y)
            End Using

        Catch ex As Exception
            DebugAssert(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Turns on owner drawing and hooks Popup and Draw; both handlers depend on entries created by
    ''' SetToolTip. The initial delay of 1 ms shows the tip almost immediately.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        MyBase.OwnerDraw = True
        MyBase.IsBalloon = False
        AddHandler Popup, AddressOf OnPopup
        AddHandler Draw, AddressOf OnDraw
        InitialDelay = 1
        ReshowDelay = 500
        BackColor = Color.LightGray
        m_iClr_Msg = Color.Black
        m_iClr_Tit = Color.Black
        m_iClr_Key = Color.Black
        m_cBGI = Nothing
        ShowAlways = False
        m_cFnt_Msg = New System.Drawing.Font("Arial", FONT_SIZE, System.Drawing.FontStyle.Regular)
        m_cFnt_Tit = New System.Drawing.Font("Arial", FONT_SIZE, System.Drawing.FontStyle.Bold)
        m_cFnt_Key = New System.Drawing.Font("Arial", FONT_SIZE, System.Drawing.FontStyle.Bold)
        m_cFnt_Sys = System.Drawing.SystemFonts.MessageBoxFont
    End Sub
End Class
