''' <summary>
''' A modal pick-one dialog: each constructor turns its input into label/value DictionaryEntry pairs
''' and passes them to init, which builds the form and fills the combo box. OK or Cancel sets
''' DialogResult and closes the form. The closing handler then keeps the chosen entry only when the
''' result is OK and resets it otherwise. SelectedItem exposes that entry after the dialog returns.
''' </summary>
Public Class DialogCombo

    Public Sub New(ByVal Title As String, ByVal Choises As List(Of String), Optional ByVal Caption As String = "Select Choise")
        Dim Lista As New List(Of DictionaryEntry)

        For Each Scelta As String In Choises
            ' Label and value are the same string, so SelectedItem.Value gives back the chosen
            ' text.
            Lista.Add(New DictionaryEntry(Scelta, Scelta))
        Next

        init(Title, Lista, Caption)
    End Sub

    Public Sub New(ByVal Title As String, ByVal Choises As List(Of String), ByVal Values As List(Of Object), Optional ByVal Caption As String = "Select Choise")
        Dim Lista As New List(Of DictionaryEntry)

        For i As Integer = 0 To Choises.Count - 1
            ' Each label takes the value at its own index, also a repeated one. Values needs at
            ' least as many items as Choises.
            Lista.Add(New DictionaryEntry(Choises(i), Values(i)))
        Next

        init(Title, Lista, Caption)
    End Sub

    Public Sub New(ByVal Title As String, ByVal Choises As List(Of DictionaryEntry), Optional ByVal Caption As String = "Select Choise")
        init(Title, Choises, Caption)
    End Sub

    ''' <summary>
    ''' Must run once, from a constructor, because it calls InitializeComponent before touching any
    ''' control.
    ''' </summary>
    Private Sub init(ByVal Title As String, ByVal Choises As List(Of DictionaryEntry), Optional ByVal Caption As String = "Select Choise")

        ' Cet appel est exigé par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Text = Title

        ' These strings must match DictionaryEntry's Key and Value property names exactly.
        ComboChoise.DisplayMember = "Key"
        ComboChoise.ValueMember = "Value"

        ComboChoise.Items.Clear()
        For Each Scelta As DictionaryEntry In Choises
            ComboChoise.Items.Add(Scelta)
        Next

        LabelCaption.Text = Caption
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stays a DictionaryEntry with Key and Value Nothing unless the form closes with OK.
    ''' </summary>
    Private m_SelectedItem As DictionaryEntry = Nothing

    Private Sub DialogCombo_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            ' With no selection, SelectedItem is Nothing, which becomes the same empty entry that
            ' Cancel leaves.
            m_SelectedItem = ComboChoise.SelectedItem
        Else
            m_SelectedItem = Nothing
        End If
    End Sub


    Private Sub DialogCombo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Icon = My.Resources.Balance
        ResizeFontControls(Me)
    End Sub

    Public ReadOnly Property SelectedItem As DictionaryEntry
        Get
            Return m_SelectedItem
        End Get
    End Property

    Private Sub ComboChoise_Keypress(sender As Object, e As KeyPressEventArgs) Handles ComboChoise.KeyPress
        ' Marking every key press handled drops typed characters, so the choice comes from the
        ' list.
        e.Handled = True
    End Sub
End Class
