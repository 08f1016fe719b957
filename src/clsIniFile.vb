Imports System.IO
''' <summary>
''' An INI file ([Section] and Key=Value lines), read when created and written back on every change.
''' A missing file, section or key gives the default.
''' </summary>
Public Class clsIniFile
    Private ReadOnly m_Path As String
    ''' <summary>
    ''' Holds every line of the file, including comments and blank lines, so a write-back keeps them
    ''' and their order.
    ''' </summary>
    Private ReadOnly m_Lines As New List(Of String)

    Public Sub New(ByVal sPath As String)
        m_Path = sPath
        ' Without a file the list starts empty, and the first write creates the file.
        If File.Exists(sPath) Then m_Lines.AddRange(File.ReadAllLines(sPath))
    End Sub

    ''' <summary>
    ''' The index of the key's line, or -1; iSection is the section's header line, or -1.
    ''' </summary>
    Private Function FindKey(ByVal sSection As String, ByVal sKey As String, ByRef iSection As Integer) As Integer
        Dim inSection As Boolean = False
        iSection = -1
        For i As Integer = 0 To m_Lines.Count - 1
            Dim s As String = m_Lines(i).Trim
            ' A trimmed line in brackets is a header. Each header turns inSection on or off, so a
            ' key matches only between its section's header and the next header.
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                inSection = String.Equals(s.Substring(1, s.Length - 2).Trim, sSection, StringComparison.OrdinalIgnoreCase)
                ' If the section header appears more than once, iSection ends on the last matching
                ' header when the key is not found.
                If inSection Then iSection = i
            ElseIf inSection AndAlso s.Contains("=") AndAlso
                   String.Equals(s.Substring(0, s.IndexOf("=")).Trim, sKey, StringComparison.OrdinalIgnoreCase) Then
                ' The first match wins. Section and key names are compared ignoring case and
                ' surrounding spaces, so " Port = 5" matches "port".
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function GetString(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
        Dim iSection As Integer
        Dim i As Integer = FindKey(sSection, sKey, iSection)
        If i < 0 Then Return sDefault
        ' The value is the text after the first "=", trimmed. For example, "Name = a=b" gives
        ' "a=b".
        Return m_Lines(i).Substring(m_Lines(i).IndexOf("=") + 1).Trim
    End Function

    Public Function GetBoolean(ByVal sSection As String, ByVal sKey As String, ByVal bDefault As Boolean) As Boolean
        Dim s As String = GetString(sSection, sKey, Nothing)
        If s Is Nothing Then Return bDefault
        Dim b As Boolean
        If Boolean.TryParse(s, b) Then Return b
        ' Boolean.TryParse accepts "True" or "false" in any case. Anything else goes through Val,
        ' which reads a leading number: "1" gives True, while "0" and "abc" give False.
        Return Val(s) <> 0
    End Function

    Public Sub WriteString(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        Dim iSection As Integer
        Dim i As Integer = FindKey(sSection, sKey, iSection)
        If i >= 0 Then
            ' The line is rewritten as key=value with no spaces, using the key's case as passed
            ' in.
            m_Lines(i) = sKey & "=" & sValue
        ElseIf iSection >= 0 Then
            ' A new key goes just after the header, so it becomes the first line of its section.
            m_Lines.Insert(iSection + 1, sKey & "=" & sValue)
        Else
            ' A missing section is appended at the end of the file.
            m_Lines.Add("[" & sSection & "]")
            m_Lines.Add(sKey & "=" & sValue)
        End If
        ' Every write saves the whole file.
        File.WriteAllLines(m_Path, m_Lines)
    End Sub

    Public Sub WriteBoolean(ByVal sSection As String, ByVal sKey As String, ByVal bValue As Boolean)
        WriteString(sSection, sKey, bValue.ToString)
    End Sub
End Class
