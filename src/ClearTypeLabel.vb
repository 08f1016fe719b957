' Label that sets a chosen text rendering hint on the paint Graphics before base painting, and
' repaints when the hint changes.
Imports System.Drawing.Text
Imports System.Windows.Forms
Public Class ClearTypeLabel 'will show colored font smoothing on a colored background
    Inherits Label

    Private _hint As TextRenderingHint = TextRenderingHint.SystemDefault
    Public Property TextRenderingHint() As TextRenderingHint
        Get
            Return _hint
        End Get
        Set(ByVal value As TextRenderingHint)
            ' Equal values skip Invalidate, which avoids needless repaints.
            If value <> _hint Then
                _hint = value
                Invalidate()
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' Must come before MyBase.OnPaint so that the base label draws its text with this hint.
        pe.Graphics.TextRenderingHint = TextRenderingHint
        MyBase.OnPaint(pe)
    End Sub

End Class
