' Stand-in for the outside library CustDrawListViews: a ListView whose rows can hide or lock their
' check box. Column 0 of such rows is drawn here; the user can't toggle their box.
Imports System.Drawing
Imports System.Windows.Forms

Public Class SelectVisibleCheckboxListView
    Inherits ListView

    Public Sub New()
        OwnerDraw = True
    End Sub

    Protected Overrides Sub OnDrawColumnHeader(e As DrawListViewColumnHeaderEventArgs)
        e.DrawDefault = True
        MyBase.OnDrawColumnHeader(e)
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawListViewItemEventArgs)
        ' In Details view the cells are drawn in OnDrawSubItem.
        e.DrawDefault = View <> View.Details
        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnDrawSubItem(e As DrawListViewSubItemEventArgs)
        Dim it = TryCast(e.Item, SelectVisibleCheckboxListViewItem)
        If e.ColumnIndex > 0 OrElse Not CheckBoxes OrElse it Is Nothing OrElse (it.ShowCheckBox AndAlso it.CheckBoxEnabled) Then
            e.DrawDefault = True
        Else
            Dim row = e.Item.Bounds
            Dim lbl = e.Item.GetBounds(ItemBoundsPortion.Label)
            Dim foreCol = e.Item.ForeColor
            If e.Item.Selected Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, Rectangle.FromLTRB(lbl.Left, row.Top, lbl.Right, row.Bottom))
                foreCol = SystemColors.HighlightText
            End If
            If it.ShowCheckBox Then
                ' A locked box is drawn greyed.
                Dim sz = Math.Min(13, Math.Min(lbl.Left - row.Left, row.Height))
                Dim box As New Rectangle(row.Left + (lbl.Left - row.Left - sz) \ 2, row.Top + (row.Height - sz) \ 2, sz, sz)
                ControlPaint.DrawCheckBox(e.Graphics, box, If(it.Checked, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Inactive)
            End If
            TextRenderer.DrawText(e.Graphics, e.Item.Text, e.Item.Font, lbl, foreCol, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
        End If
        MyBase.OnDrawSubItem(e)
    End Sub

    Private m_Undo As Boolean

    ' Only the program (through the item's Checked) changes a hidden or locked box.
    Private Shared Function Locked(item As ListViewItem) As Boolean
        Dim it = TryCast(item, SelectVisibleCheckboxListViewItem)
        Return it IsNot Nothing AndAlso Not it.m_Setting AndAlso Not (it.ShowCheckBox AndAlso it.CheckBoxEnabled)
    End Function

    Protected Overrides Sub OnItemCheck(ice As ItemCheckEventArgs)
        If m_Undo Then Return
        If Locked(Items(ice.Index)) Then
            ice.NewValue = ice.CurrentValue
            Return
        End If
        MyBase.OnItemCheck(ice)
    End Sub

    Protected Overrides Sub OnItemChecked(e As ItemCheckedEventArgs)
        If m_Undo Then Return
        If Locked(e.Item) Then
            ' Mono's ListViewItem ignores the NewValue set above, so the toggle is undone here, unseen.
            m_Undo = True
            Try
                e.Item.Checked = Not e.Item.Checked
            Finally
                m_Undo = False
            End Try
            Return
        End If
        MyBase.OnItemChecked(e)
    End Sub
End Class

Public Class SelectVisibleCheckboxListViewItem
    Inherits ListViewItem

    Private m_Show As Boolean = True
    Private m_Enabled As Boolean = True
    Friend m_Setting As Boolean

    Public Sub New(text As String)
        MyBase.New(text)
    End Sub

    Public Property ShowCheckBox As Boolean
        Get
            Return m_Show
        End Get
        Set(value As Boolean)
            m_Show = value
            Redraw()
        End Set
    End Property

    Public Property CheckBoxEnabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
            Redraw()
        End Set
    End Property

    ''' <summary>
    ''' Set through this item, the check state changes even when the box is hidden or locked.
    ''' </summary>
    Public Shadows Property Checked As Boolean
        Get
            Return MyBase.Checked
        End Get
        Set(value As Boolean)
            m_Setting = True
            Try
                MyBase.Checked = value
            Finally
                m_Setting = False
            End Try
        End Set
    End Property

    Private Sub Redraw()
        If ListView IsNot Nothing Then ListView.Invalidate(Bounds)
    End Sub
End Class
