' Restricts typing to decimal or hexadecimal input, using the current culture's separators, and
' reads the text back as Integer, Single or Decimal. Setting Stored or Sent to True takes a
' snapshot of the numeric text. HandleValidation then colours the text against both snapshots: the
' original colour when it matches the stored value, blue when it matches only the sent value, and
' red otherwise. While bTrkChg is True, OnTextChanged re-evaluates both flags on every edit.
Imports System.ComponentModel
Imports System.Globalization


Partial Class NumericTextBox
    Inherits TextBox


    Private SpaceOK As Boolean = False
    ''' <summary>
    ''' Set by OnKeyPress for the key being handled, and reset at the start of each call because the
    ''' field keeps the previous key's verdict.
    ''' </summary>
    Private bErr As Boolean
    Private HexOK As Boolean = False
    Private IsHex As Boolean = False
    Private DecOK As Boolean = True
    Private GrpOK As Boolean = False
    Private NegOK As Boolean = True
    Private bTrkChg As Boolean = False
    Private bValidated As Boolean = True
    Private bSent As Boolean = False
    ''' <summary>
    ''' Snapshots taken by Stored and Sent. They are compared with Val of the current text, which
    ''' stops at the first unreadable character and uses '.' as the decimal point in every culture.
    ''' </summary>
    Private SnapVal As Single
    Private SnapSnt As Single
    ''' <summary>
    ''' Colour read right after InitializeComponent; HandleValidation restores it when the text
    ''' matches the stored snapshot.
    ''' </summary>
    Friend iForeColor As System.Drawing.Color

    Public Sub New()
        MyBase.New()

        'Required by the Windows Form Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        iForeColor = ForeColor
    End Sub

    ''' <summary>
    ''' A key is rejected by setting e.Handled and beeping. Digits and backspace always pass. A
    ''' separator passes only when allowed and not already present, a space when AllowSpace is on,
    ''' and a–f or A–F in hexadecimal mode. Every other character is refused, including control
    ''' characters other than backspace.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim DecimalSeparator As String
        Dim GroupSeparator As String
        Dim NegativeSign As String
        Dim KeyInput As String

        'Cause the base event to be raised...
        MyBase.OnKeyPress(e)

        ' Separators are read on every key, so the culture in force at that moment decides which
        ' character counts as decimal and which as group.
        Dim ni As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
        ' Get Decimal Seperator for the Current Culture.
        DecimalSeparator = ni.NumberDecimalSeparator
        GroupSeparator = ni.NumberGroupSeparator
        NegativeSign = ni.NegativeSign
        KeyInput = e.KeyChar.ToString

        bErr = False
        ' Allow digits 0-9
        If [Char].IsDigit(e.KeyChar) Then
        ElseIf KeyInput.Equals(DecimalSeparator) = True OrElse KeyInput.Equals(GroupSeparator) = True OrElse KeyInput.Equals(NegativeSign) Then
            ' A separator whose Allow flag is off reaches the final Else and is refused. One
            ' already in the text is also refused, so at most one decimal separator and one group
            ' separator can be typed.
            If KeyInput.Equals(DecimalSeparator) And DecOK Then
                If InStr(Me.Text, DecimalSeparator) Then
                    'non fare nulla
                    bErr = True
                End If
            ElseIf KeyInput.Equals(GroupSeparator) And GrpOK Then
                If InStr(Me.Text, GroupSeparator) Then
                    'non fare nulla
                    bErr = True
                End If
            ElseIf KeyInput.Equals(NegativeSign) And NegOK Then
                ' The sign key never inserts itself; it toggles a leading sign and is then
                ' swallowed. With "12" it gives "-12", and a second press gives "12" again. If the
                ' sign is found anywhere, the first character is the one dropped.
                If InStr(Me.Text, NegativeSign) Then
                    Me.Text = Mid(Me.Text, 2, Me.Text.Length)
                Else
                    Me.Text = NegativeSign & Me.Text
                End If
                Me.SelectionStart = Me.Text.Length
                bErr = True
            Else
                bErr = True
            End If
        ElseIf e.KeyChar = vbBack Then
            ' Allow the backspace key
        ElseIf SpaceOK Then
            If e.KeyChar = " "c Then
                'NOP allowed
            ElseIf HexOK Then
                If (e.KeyChar >= "a"c And e.KeyChar <= "f"c) Or (e.KeyChar >= "A"c And e.KeyChar <= "F"c) Then
                Else
                    bErr = True
                End If
            Else
                bErr = True
            End If
        ElseIf HexOK Then
            If (e.KeyChar >= "a"c And e.KeyChar <= "f"c) Or (e.KeyChar >= "A"c And e.KeyChar <= "F"c) Then
            Else
                bErr = True
            End If
        Else
            'non siamo ne dentro lo spazio(rs232 e tcp/ip, ne dentro hex (phone) quindi..
            bErr = True
        End If
        If bErr = True Then
            e.Handled = True
            Beep()
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        'Cause the base event to be raised...
        MyBase.OnTextChanged(e)
        ' Each flag becomes whether the current number equals its snapshot. Setting a flag to True
        ' re-snapshots the same value, and each setter recolours. After storing 12, typing "125"
        ' makes Stored False and the text red, unless 125 is the sent value.
        If bTrkChg Then
            Sent = Val(Me.Text) = SnapSnt
            Stored = Val(Me.Text) = SnapVal
        End If
    End Sub

    ''' <summary>
    ''' Hex text goes through VB conversion of "&amp;H" plus the text, so "FF" gives 255. Decimal
    ''' text uses Int32.Parse, which refuses group separators. Any failure, including empty text,
    ''' yields 0 instead of an exception.
    ''' </summary>
    Public ReadOnly Property IntValue() As Integer
        Get
            Try
                If Me.IsHex Then
                    Return CInt("&H" + Me.Text)
                Else
                    Return Int32.Parse(Me.Text)
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Parsed like IntValue but without a Try, so empty or unparsable text throws. Single.Parse
    ''' accepts the current culture's group separators.
    ''' </summary>
    Public ReadOnly Property SingleValue() As Single
        Get
            If Me.IsHex Then
                Return CSng("&H" + Me.Text)
            Else
                Return Single.Parse(Me.Text)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same rules as SingleValue but parsed to Decimal; it throws on empty or unparsable text.
    ''' </summary>
    Public ReadOnly Property DecimalValue() As Decimal
        Get
            If Me.IsHex Then
                Return CDec("&H" + Me.Text)
            Else
                Return Decimal.Parse(Me.Text)
            End If
        End Get
    End Property

    Public Property AllowSpace() As Boolean
        Get
            Return SpaceOK
        End Get
        Set(ByVal Value As Boolean)
            SpaceOK = Value
        End Set
    End Property

    Public Property AllowDecimal() As Boolean
        Get
            Return DecOK
        End Get
        Set(ByVal Value As Boolean)
            DecOK = Value
        End Set
    End Property

    ''' <summary>
    ''' Switching converts the current text: "255" becomes "FF", "FF" becomes 255, and empty becomes
    ''' 0. If conversion fails, the text is left as it was. Setting the mode it has changes nothing.
    ''' </summary>
    Public Property IsHexadecimal() As Boolean
        Get
            Return IsHex
        End Get
        Set(ByVal Value As Boolean)
            ' IsHex and HexOK change before the conversion. If the conversion fails, the box is
            ' therefore in the new mode while still holding the old text.
            If Value = IsHex Then Exit Property
            IsHex = Value
            HexOK = Value
            Try
                If IsHex Then
                    Me.Text = Hex(Me.Text)
                Else
                    If Me.Text = "" Then
                        Me.Text = 0
                    Else
                        Me.Text = CLng("&H" + Me.Text)
                    End If
                End If
            Catch
            End Try
            Me.SelectionStart = Me.Text.Length
        End Set
    End Property

    Public Property AllowGroup() As Boolean
        Get
            Return GrpOK
        End Get
        Set(ByVal Value As Boolean)
            GrpOK = Value
        End Set
    End Property

    Public Property AllowNegative() As Boolean
        Get
            Return NegOK
        End Get
        Set(ByVal Value As Boolean)
            NegOK = Value
        End Set
    End Property

    ''' <summary>
    ''' When the text equals both snapshots, the stored test wins. Blue therefore means the value
    ''' matches what was last sent but not what was last stored.
    ''' </summary>
    Private Sub HandleValidation()
        If Val(Me.Text) = Me.SnapVal Then
            Me.ForeColor = Me.iForeColor
        ElseIf Val(Me.Text) = Me.SnapSnt Then
            Me.ForeColor = Color.Blue
        Else
            Me.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' True snapshots the current number; False keeps the old snapshot, so the colour still
    ''' compares against it.
    ''' </summary>
    Public Property Stored() As Boolean
        Get
            Return bValidated
        End Get
        Set(ByVal value As Boolean)
            bValidated = value
            If bValidated Then
                SnapVal = Val(Me.Text)
            End If
            HandleValidation()
        End Set
    End Property

    Public Property Sent() As Boolean
        Get
            Return bSent
        End Get
        Set(ByVal value As Boolean)
            bSent = value
            If bSent Then
                SnapSnt = Val(Me.Text)
            End If
            HandleValidation()
        End Set
    End Property
End Class
