''' <summary>
''' Wraps one picture with its identifier, description, type and mode, and derives resized copies of
''' it on demand. The private Rescale fits the stored Image inside a target size while keeping its
''' proportions. Rescaled and Icon first scale to the requested width, pass that size to Rescale,
''' then center the result on a canvas cleared to a background colour. Image is a public field that
''' must be set before any of these methods run, since each reads its width and height.
''' </summary>
Public Class CImage

    Public Id As String 'key univoca dell'immagine
    Public TT As String 'descrizione immagine
    Public Type As eHMI_ImgType
    Public Mode As eHMI_ImgMode
    Public Image As Image

#Region "Funzioni private"
    Private Function Rescale(ByVal W As Integer, ByVal H As Integer) As Image
        Return Rescale(New Size(W, H))
    End Function
    ''' <summary>
    ''' Letterboxes the image by comparing width/height ratios to decide which side limits the fit,
    ''' then shrinks the other side and centers it. For a 200x100 source into 100x100, the target
    ''' ratio 1 is below 2, so locH = floor(0.5*100) = 50 and locY = 25, leaving bands top and
    ''' bottom. The bitmap is never cleared, so those bands stay transparent in the ARGB format.
    ''' </summary>
    Private Function Rescale(ByVal ToSize As Size) As Image
        Dim bmp As Bitmap = New Global.System.Drawing.Bitmap(ToSize.Width, ToSize.Height, Imaging.PixelFormat.Format32bppArgb)
        'Calcolo la proporzione dell'immagine originale
        Dim originalAspect As Double = Image.Width / Image.Height
        'Calcolo la proporzione dell'immagine finale
        Dim rescaledAspect As Double = (bmp.Width / bmp.Height)
        Dim locX As Integer = 0 'Translate X
        Dim locY As Integer = 0 'Translate Y
        Dim locW As Integer = bmp.Width 'Rescaled Image WIDTH
        Dim locH As Integer = bmp.Height 'Rescaled Image HEIGHT

        ' Equal ratios keep the full-canvas rectangle, so the image is drawn at the canvas size
        ' with no offset.
        If originalAspect = rescaledAspect Then
            '! Se le proporzioni sono identiche, allora la prima funzione potrebbe operare!
        ElseIf rescaledAspect > originalAspect Then
            'In questo caso l'immagine riscalata presenta una WIDTH maggiore, ovvero né in grado di ospitare proporzionalmente una WIDTH maggiore dell'immagine sorgente. Ne consegue uno scostamento di locX
            locW = Convert.ToInt32(Math.Floor(originalAspect * locH))
            locX = Convert.ToInt32(Math.Floor((bmp.Width - locW) / 2))
        Else
            locH = Convert.ToInt32(Math.Floor((1 / originalAspect) * locW))
            locY = Convert.ToInt32(Math.Floor((bmp.Height - locH) / 2))
        End If
        Using g As Graphics = Global.System.Drawing.Graphics.FromImage(bmp)

            With g
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                .CompositingMode = Drawing2D.CompositingMode.SourceOver
                .DrawImage(Image, locX, locY, locW, locH)
            End With
        End Using

        Return bmp
    End Function
#End Region

#Region "Funzioni Pubbliche"
    ''' <summary>
    ''' Makes the image's width match Size.Width, keeps its height proportional, and centers it on
    ''' an opaque canvas filled with bgColor. A tall image overflows vertically: 100x200 into 50x50
    ''' gives scale 0.5, a 50x100 image and a Y offset of -25, so only its middle half shows. The
    ''' canvas format has no alpha channel.
    ''' </summary>
    Public Function Rescaled(ByVal Size As Size, ByVal bgColor As Color) As Image
        Dim bmp As Bitmap = New Global.System.Drawing.Bitmap(Size.Width, Size.Height, Imaging.PixelFormat.Format32bppRgb)
        Dim scale As Single = Size.Width / Image.Width
        ' Assigning the Single product to Integer rounds to the nearest whole number instead of
        ' truncating.
        Dim iW As Integer = Image.Width * scale
        Dim iH As Integer = Image.Height * scale
        Dim Immg As Image = Rescale(iW, iH)
        Dim locP As New PointF(((bmp.Width - Immg.Width) / 2), ((bmp.Height - Immg.Height) / 2))
        Using g As Graphics = Global.System.Drawing.Graphics.FromImage(bmp)
            With g
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                .CompositingMode = Drawing2D.CompositingMode.SourceOver
                .Clear(bgColor)
                .DrawImage(Immg, locP)
            End With
        End Using
        'Depot
        Immg.Dispose()
        Return bmp
    End Function
    ''' <summary>
    ''' Same scaling and centering as Rescaled, but on a default-format bitmap, which keeps alpha,
    ''' so a transparent bgColor leaves the uncovered area of the icon transparent.
    ''' </summary>
    Public Function Icon(ByVal Size As Size, ByVal bgColor As Color) As Icon
        Dim bmp As New Bitmap(Size.Width, Size.Height)
        Dim scale As Single = Size.Width / Image.Width
        Dim newW As Integer = Image.Width * scale
        Dim newH As Integer = Image.Height * scale
        Dim newImg As Image = Rescale(newW, newH)
        Dim Offset As New PointF(((bmp.Width - newImg.Width) / 2), ((bmp.Height - newImg.Height) / 2))
        Using g As Graphics = Graphics.FromImage(bmp)
            With g
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                .CompositingMode = Drawing2D.CompositingMode.SourceOver
                .Clear(bgColor)
                .DrawImage(newImg, Offset)
            End With
        End Using
        'Depot
        newImg.Dispose()
        ' The returned Icon owns a handle of its own, so bmp can be disposed.
        Dim TmpIco As Icon = IconFromBitmap(bmp)
        bmp.Dispose()
        Return TmpIco
    End Function
#End Region

    Public Sub New(ByVal sID As String, ByVal sTT As String, ByVal eType As eHMI_ImgType, ByVal eMode As eHMI_ImgMode)
        Id = sID
        TT = sTT
        Type = eType
        Mode = eMode
    End Sub

End Class
''' <summary>
''' Holds CImage entries in a Visual Basic Collection, each stored under a key built by AddImage.
''' </summary>
Public Class CImages
    Public IMG As New Collection
    ''' <summary>
    ''' Builds a CImage and chooses how its picture is produced from eType: eNat and any type not
    ''' listed store a clone of cImg, so the caller's image is not shared; eStX passes the optional
    ''' size, while eCmd and eSts pass eMode to the resource helpers. iW and iH are read only for
    ''' eStX.
    ''' </summary>
    Public Sub AddImage(ByRef eType As eHMI_ImgType, ByRef sID As String, ByRef sMsg As String, ByRef eMode As eHMI_ImgMode, ByRef eID As eHMI_Img, ByRef cImg As Image, Optional ByRef iW As UInteger = 0, Optional ByRef iH As UInteger = 0)
        Try
            Dim TmpImg As New CImage(sID, sMsg, eType, eMode)
            Select Case eType
                Case eHMI_ImgType.eNat
                    TmpImg.Image = cImg.Clone
                Case eHMI_ImgType.eStX
                    TmpImg.Image = modGenerale.GetResource_Sts(cImg, iW, iH)
                Case eHMI_ImgType.eCmd
                    TmpImg.Image = modGenerale.GetResource_Cmd(cImg, eMode)
                Case eHMI_ImgType.eSts
                    TmpImg.Image = modGenerale.GetResource_Sts(cImg, eMode)
                Case Else
                    TmpImg.Image = cImg.Clone
            End Select
            ' The key is the enum value padded to three digits, an underscore and the member name,
            ' so a member with value 7 gets a key starting with "007_".
            Dim sKey As String = Format(CInt(eID), "000") & "_" & eID.ToString
            ' Collection keys must be unique and are compared without regard to case; adding an
            ' eID already present throws, the catch below runs and the image is not stored.
            IMG.Add(TmpImg, sKey, Nothing, Nothing)
            TmpImg = Nothing
        Catch ex As Exception
            DebugAssert(Nothing)
        End Try
    End Sub
End Class
