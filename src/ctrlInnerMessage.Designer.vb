<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlInnerMessage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlInnerMessage))
        Me.Msg = New System.Windows.Forms.Label()
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.m_Icon = New PictureBoxText()
        Me.ButtonClose = New PictureBoxText()
        Me.TableLayoutPanel.SuspendLayout()
        CType(Me.m_Icon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Msg
        '
        Me.Msg.AutoSize = True
        Me.Msg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Msg.Location = New System.Drawing.Point(52, 0)
        Me.Msg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Msg.Name = "Msg"
        Me.Msg.Size = New System.Drawing.Size(323, 52)
        Me.Msg.TabIndex = 0
        Me.Msg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Msg.UseWaitCursor = True
        '
        'TableLayoutPanel
        '
        Me.TableLayoutPanel.ColumnCount = 3
        Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.TableLayoutPanel.Controls.Add(Me.Msg, 1, 0)
        Me.TableLayoutPanel.Controls.Add(Me.m_Icon, 0, 0)
        Me.TableLayoutPanel.Controls.Add(Me.ButtonClose, 2, 0)
        Me.TableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        Me.TableLayoutPanel.RowCount = 1
        Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel.Size = New System.Drawing.Size(395, 52)
        Me.TableLayoutPanel.TabIndex = 1
        Me.TableLayoutPanel.UseWaitCursor = True
        '
        'm_Icon
        '
        Me.m_Icon.AutoFontSize = False
        Me.m_Icon.Border = 0.5!
        Me.m_Icon.BorderColor = System.Drawing.Color.Black
        Me.m_Icon.Color = System.Drawing.Color.Green
        Me.m_Icon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_Icon.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.m_Icon.Icon = CType(resources.GetObject("m_Icon.Icon"), System.Drawing.Icon)
        Me.m_Icon.Image = CType(resources.GetObject("m_Icon.Image"), System.Drawing.Bitmap)
        Me.m_Icon.Location = New System.Drawing.Point(0, 0)
        Me.m_Icon.LockSize = New System.Drawing.Size(0, 0)
        Me.m_Icon.Margin = New System.Windows.Forms.Padding(0)
        Me.m_Icon.Name = "m_Icon"
        Me.m_Icon.Size = New System.Drawing.Size(48, 52)
        Me.m_Icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.m_Icon.Square = True
        Me.m_Icon.TabIndex = 1
        Me.m_Icon.TabStop = False
        Me.m_Icon.TextAlign = eModeTextAlign.middle
        Me.m_Icon.type = eModeRectangle.Rectangle
        Me.m_Icon.UseWaitCursor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.AutoFontSize = False
        Me.ButtonClose.Border = 0.5!
        Me.ButtonClose.BorderColor = System.Drawing.Color.Black
        Me.ButtonClose.Color = System.Drawing.Color.Green
        Me.ButtonClose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonClose.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ButtonClose.Icon = CType(resources.GetObject("ButtonClose.Icon"), System.Drawing.Icon)
        Me.ButtonClose.Image = CType(resources.GetObject("ButtonClose.Image"), System.Drawing.Bitmap)
        Me.ButtonClose.Location = New System.Drawing.Point(379, 0)
        Me.ButtonClose.LockSize = New System.Drawing.Size(0, 0)
        Me.ButtonClose.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(16, 52)
        Me.ButtonClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.ButtonClose.Square = False
        Me.ButtonClose.TabIndex = 2
        Me.ButtonClose.TabStop = False
        Me.ButtonClose.TextAlign = eModeTextAlign.Top
        Me.ButtonClose.type = eModeRectangle.Rectangle
        '
        'ctrlInnerMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ctrlInnerMessage"
        Me.Size = New System.Drawing.Size(395, 52)
        Me.UseWaitCursor = True
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        CType(Me.m_Icon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents Msg As System.Windows.Forms.Label
    Private WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private WithEvents m_Icon As PictureBoxText
    Friend WithEvents ButtonClose As PictureBoxText

End Class
