' VMSim: a stand-in for the VM15/VM25 system (its SCADA) and its bus instruments, for CymeLio to talk to on
' 127.0.0.1 only. Main loads the state (data file or the built-in default below) and starts the listeners;
' each protocol part is in its own file (ScadaTcp.vb: the TCP links) and works on the shared State S.
' Usage: mono VMSim.exe [--port P] [--data file] | --make-package dir (ScadaHttp.vb: writes the sample package)
Imports System.IO
Imports System.IO.Compression

Module Program
    Public Args As String()
    Public S As New State
    Public Port As Integer

    ' Value of the command-line option name (e.g. "--port"), or def when it is absent.
    Public Function Opt(name As String, def As String) As String
        Dim i = Array.IndexOf(Args, name)
        Return If(i >= 0 AndAlso i + 1 < Args.Length, Args(i + 1), def)
    End Function

    Sub Main(a As String())
        Args = a
        Port = CInt(Opt("--port", "4000"))
        Dim data = Opt("--data", "")
        S.Load(If(data = "", DefaultData, File.ReadAllText(data)))
        StartScadaHttp()
        StartTcp()
        StartVMLink()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ' Big-endian read / write of an n-byte number at ofs.
    Public Function BE(b As Byte(), ofs As Integer, n As Integer) As Long
        Dim v As Long = 0
        For i = 0 To n - 1 : v = v * 256 + b(ofs + i) : Next
        Return v
    End Function

    Public Sub Put(b As Byte(), ofs As Integer, v As Long, n As Integer)
        For i = 0 To n - 1 : b(ofs + i) = CByte((v >> (8 * (n - 1 - i))) And 255) : Next
    End Sub

    Public Function Num(s As String) As Long
        If s.StartsWith("0x") Then Return Convert.ToInt64(s.Substring(2), 16)
        Return CLng(s)
    End Function

    ' Data file: one item a line, '#' starts a comment, numbers decimal or 0x-hex.
    '   scada                                          the following lines fill the SCADA's tables (client 0)
    '   inst <name> <AddrF> <AddrC> <EnableMask> <EEsize> <EEid char> <EEver>   a present bus instrument
    '   client <id> <type 1 Panel|2 HMI|3 OCX|5 VMLink> <EEsize> <EEid char> <EEver>
    '   ver <tab> <par> <a.b.yymmdd>                    SwVer (a*10+b) u16 + SwRev u16 of the last unit's table
    '                                                   (a unit's first: its version, set by a firmware update)
    '   set <tab> <par> <byte> ...                      raw bytes in the last unit's table
    '   xml <text>                                      last client's memory = id, ver, Int32 len, gzip(text)
    ' EEPROM images are id, ver, then (seed*31 + offset) mod 256 (seed = AddrF or client id). A client's
    ' memory length (table 1 par 4: u16 for Panel/VMLink, u32 for HMI/OCX) is the size of its image.
    Const DefaultData As String = "
scada
ver 0 0 12.0.210511
inst BN1 26 240 0x400000 4096 A 3
ver 0 0 12.0.210511
ver 0 46 301.2.210419   # bootloader version
set 0 99 0x01           # FW type: generic application
inst NG1 40 255 0x800 29932 N 4
ver 0 21 12.0.210511
ver 0 46 301.2.210419
set 0 8 0 42            # FPGA version 42
inst TD1 56 144 0x40 8192 T 2
ver 0 0 12.0.210511
ver 0 230 301.2.210419
set 0 4 0 17            # FPGA version 17
inst MN1 113 208 0x8000000 256 M 1
ver 0 6 12.0.210511
ver 0 12 301.2.210419
client 2 1 8192 P 2
ver 1 0 12.0.210511
set 1 14 0x00 0x1E 0xC0 0x12 0x34 0x56   # MAC
set 6 43 1 0 0 127      # IP 127.0.0.1, reversed
set 10 189 3            # display IMX6
client 3 2 2 P 3
ver 1 0 12.0.210511
set 30 189 2            # display TFT
xml <?xml version=""1.0"" encoding=""utf-8""?><HMI><Param Name=""Language"" Value=""EN""/><Param Name=""Units"" Value=""mbar""/></HMI>
"
End Module

' One unit: the SCADA (client 0), a client (panel, HMI, ...) or a bus instrument.
Public Class Unit
    Public Name As String
    Public Id As Integer, Type As Integer            ' clients: id and eClientType
    Public AddrF As Integer, AddrC As Integer, Mask As UInteger   ' instruments
    Public EE As Byte() = {}
    Public VerTab As Integer = -1, VerPar As Integer     ' where its version is (its first "ver")
    Public Tabs As New Dictionary(Of Integer, Byte())

    ' Table t, 256 bytes made on first use; a parameter number is a byte offset in it.
    Public Function Tab(t As Integer) As Byte()
        If Not Tabs.ContainsKey(t) Then Tabs(t) = New Byte(255) {}
        Return Tabs(t)
    End Function
End Class

Public Class State
    Public Scada As New Unit With {.Name = "system"}
    Public Insts As New List(Of Unit), Clients As New List(Of Unit)
    Public PollMask As UInteger, Service As Boolean, LastCode As Integer

    Public Function Client(id As Integer) As Unit
        If id = 0 Then Return Scada
        Return Clients.Find(Function(c) c.Id = id)
    End Function

    ' Unit of an EEPROM address: the instrument with that AddrF, or for 0 the selected client (table 0 par 101).
    Public Function EEUnit(addr As Integer) As Unit
        If addr = 0 Then Return Clients.Find(Function(c) c.Id = Scada.Tab(0)(101))
        Return Insts.Find(Function(u) u.AddrF = addr)
    End Function

    Public Function Present() As UInteger
        Dim m As UInteger = 0
        For Each u In Insts : m = m Or u.Mask : Next
        Return m
    End Function

    ' Next login code, 1..50, not used by a client.
    Public Function NewCode() As Integer
        Do
            LastCode = LastCode Mod 50 + 1
        Loop While Client(LastCode) IsNot Nothing
        Return LastCode
    End Function

    Public Sub Load(data As String)
        Dim u As Unit = Nothing
        For Each line In data.Split(ControlChars.Lf)
            Dim l = line.Split("#"c)(0).Trim
            Dim w = l.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If w.Length = 0 Then Continue For
            Select Case w(0)
                Case "scada"
                    u = Scada
                Case "inst"
                    u = New Unit With {.Name = w(1), .AddrF = Num(w(2)), .AddrC = Num(w(3)), .Mask = Num(w(4))}
                    u.EE = Pattern(Num(w(5)), w(6), Num(w(7)), u.AddrF)
                    Insts.Add(u)
                Case "client"
                    u = New Unit With {.Id = Num(w(1)), .Type = Num(w(2)), .Name = "client " & w(1)}
                    u.EE = Pattern(Num(w(3)), w(4), Num(w(5)), u.Id)
                    Clients.Add(u)
                Case "ver"
                    If u.VerTab < 0 Then u.VerTab = Num(w(1)) : u.VerPar = Num(w(2))
                    Dim v = w(3).Split("."c), r = v(2)
                    Put(u.Tab(Num(w(1))), Num(w(2)), CInt(v(0)) * 10 + CInt(v(1)), 2)
                    Put(u.Tab(Num(w(1))), Num(w(2)) + 2, CInt(Mid(r, 1, 2)) + (CInt(Mid(r, 3, 2)) << 7) + (CInt(Mid(r, 5, 2)) << 11), 2)
                Case "set"
                    For i = 3 To w.Length - 1 : u.Tab(Num(w(1)))(Num(w(2)) + i - 3) = Num(w(i)) : Next
                Case "xml"
                    Dim z As New MemoryStream
                    Using g As New GZipStream(z, CompressionMode.Compress)
                        Dim b = System.Text.Encoding.UTF8.GetBytes(l.Substring(3).Trim)
                        g.Write(b, 0, b.Length)
                    End Using
                    Dim gz = z.ToArray
                    Dim img(gz.Length + 5) As Byte
                    img(0) = u.EE(0) : img(1) = u.EE(1)
                    BitConverter.GetBytes(gz.Length).CopyTo(img, 2)
                    gz.CopyTo(img, 6)
                    u.EE = img
            End Select
        Next
        For Each c In Clients
            Put(c.Tab(1), 4, c.EE.Length, If(c.Type = 2 Or c.Type = 3, 4, 2))
        Next
    End Sub

    Private Function Pattern(size As Integer, id As String, ver As Integer, seed As Integer) As Byte()
        Dim b(size - 1) As Byte
        For i = 2 To size - 1 : b(i) = (seed * 31 + i) And 255 : Next
        b(0) = Asc(id) : b(1) = ver
        Return b
    End Function
End Class
