' VMSim TCP part: a stand-in for the VM15/VM25 SCADA command link (port P) and the link of each bus
' instrument (port P + AddrF). Requests: "FCMD" N or "ECM" Nhi Nlo, then checksum and payload (command
' byte first); replies: "RSPT" N or "ERS" Nhi Nlo, checksum, payload (status byte first). The length
' bytes + checksum + payload sum to FF (mod 256). Each reply goes out in one write.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module ScadaTcp
    Const BadAdr As Byte = &HC
    Const BadMsg As Byte = &HF

    ' One listener on P for the system and one on P + AddrF for each present instrument.
    Public Sub StartTcp()
        Listen(Port, Nothing)
        For Each u In S.Insts : Listen(Port + u.AddrF, u) : Next
    End Sub

    Sub Listen(p As Integer, u As Unit)
        Dim l As New TcpListener(IPAddress.Loopback, p)
        l.Start()
        Console.WriteLine("VMSim: 127.0.0.1:{0} {1}", p, If(u Is Nothing, "system", u.Name))
        Dim t As New Thread(Sub()
                                Do
                                    Dim w As New Thread(Sub(o) Serve(o, u)) With {.IsBackground = True}
                                    w.Start(l.AcceptTcpClient())
                                Loop
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Sub Serve(c As TcpClient, u As Unit)
        c.NoDelay = True
        Dim st = c.GetStream()
        Try
            Do
                Dim ext As Boolean
                Dim p = ReadFrame(st, ext)
                If p Is Nothing OrElse p(0) = &H5A Then Exit Do   ' link closed, or 'Z' force quit
                Console.WriteLine("{0} <- {1}", If(u Is Nothing, "system", u.Name), BitConverter.ToString(p, 0, Math.Min(p.Length, 12)))
                Dim r As Byte()
                SyncLock S
                    r = Answer(u, p)
                End SyncLock
                If r IsNot Nothing Then
                    Dim f = Frame(ext, r)
                    st.Write(f, 0, f.Length)
                End If
            Loop
        Catch ex As Exception   ' link lost or a malformed request: this link ends
        End Try
        c.Close()
    End Sub

    ' Next request payload (Nothing when the link closes); ext is True for ECMD. Bad checksums are skipped.
    Function ReadFrame(st As IO.Stream, ByRef ext As Boolean) As Byte()
        Dim w As Integer = 0
        Do
            Dim b = st.ReadByte()
            If b < 0 Then Return Nothing
            w = (w << 8) Or b
            ext = (w And &HFFFFFF) = &H45434D                      ' "ECM"
            If ext Or w = &H46434D44 Then                           ' "FCMD"
                Dim h = ReadN(st, If(ext, 3, 2))                    ' length, checksum
                If h Is Nothing Then Return Nothing
                Dim p = ReadN(st, If(ext, h(0) * 256 + h(1), h(0)))
                If p Is Nothing Then Return Nothing
                If (h.Sum(Function(x) CInt(x)) + p.Sum(Function(x) CInt(x))) Mod 256 = 255 AndAlso p.Length > 0 Then Return p
                Console.WriteLine("VMSim: bad frame skipped")
                w = 0
            End If
        Loop
    End Function

    Function ReadN(st As IO.Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte, i = 0
        While i < n
            Dim k = st.Read(b, i, n - i)
            If k <= 0 Then Return Nothing
            i += k
        End While
        Return b
    End Function

    Function Frame(ext As Boolean, p As Byte()) As Byte()
        Dim f(p.Length + 5) As Byte
        System.Text.Encoding.ASCII.GetBytes(If(ext, "ERS", "RSPT")).CopyTo(f, 0)
        If ext Then f(3) = p.Length >> 8
        f(4) = p.Length And 255
        p.CopyTo(f, 6)
        f(5) = 255 - (p.Length \ 256 + p.Length Mod 256 + p.Sum(Function(x) CInt(x))) Mod 256
        Return f
    End Function

    ' Status 0 and n bytes of t from a.
    Function Data(t As Byte(), a As Long, n As Long) As Byte()
        Dim r(n) As Byte
        Array.Copy(t, a, r, 1, n)
        Return r
    End Function

    ' Reply payload to request p on the link of instrument u (Nothing: the system link); Nothing = no reply.
    Function Answer(u As Unit, p As Byte()) As Byte()
        Select Case p(0)
            Case &H49   ' 'I' login: st, code (a new one on the system link, the caller's own on an instrument link)
                Return {0, If(u Is Nothing, S.NewCode(), p(1))}
            Case &H40   ' '@' client list: st, n, (id, type) x n
                Dim cl As New List(Of Byte) From {0, S.Clients.Count}
                For Each c In S.Clients : cl.Add(c.Id) : cl.Add(c.Type) : Next
                Return cl.ToArray
            Case &H53   ' 'S' scan: st, found mask u32 = request mask And present instruments
                Dim sr(4) As Byte
                Put(sr, 1, BE(p, 1, 4) And S.Present(), 4)
                Return sr
            Case &H50   ' 'P' poll mask
                S.PollMask = BE(p, 1, 4)
                Return {0, 0}
            Case &H83, &H84   ' client table read / write: id, 2|1, tab, par, n [, data]
                Dim c = S.Client(p(1))
                If c Is Nothing OrElse CInt(p(4)) + p(5) > 256 Then Return {BadAdr}
                Dim t = c.Tab(p(3))
                If p(0) = &H83 Then Return Data(t, p(4), p(5))
                Array.Copy(p, 6, t, p(4), p(5))
                If p(3) = 1 AndAlso t(51) = 1 Then   ' IP refresh: table 6 par 43 to table 1 par 10, flags cleared
                    Array.Copy(c.Tab(6), 43, t, 10, 4)
                    t(51) = 0 : c.Tab(6)(42) = 0
                End If
                Return {0}
            Case &H33, &H34   ' EEPROM read / write: addr u16 (AddrF, 0 = selected client), ofst u32, n u32 [, data]
                Dim e = S.EEUnit(BE(p, 1, 2)), o = BE(p, 3, 4), n = BE(p, 7, 4)
                Dim ok = e IsNot Nothing AndAlso o + n <= e.EE.Length
                If p(0) = &H34 Then
                    If ok Then Array.Copy(p, 11, e.EE, o, n)
                    Return {If(ok, 0, BadAdr)}
                End If
                If ok Then Return Data(e.EE, o, n)
                Dim er(n) As Byte   ' n+1 bytes also on error: the caller waits for that length
                er(0) = BadAdr
                Return er
            Case &H31, &H32   ' service mode on / off: no reply
                S.Service = p(0) = &H31
                Return Nothing
            Case &H52, &HE1   ' instrument table: 'R' AddrC+tab, par, n / E1 tab u16, par u16, len u16
                If u Is Nothing Then Return {BadAdr}
                Dim t, a, n As Integer
                If p(0) = &H52 Then
                    t = (p(1) - u.AddrC) And 255 : a = p(2) : n = p(3)
                Else
                    t = BE(p, 1, 2) : a = BE(p, 3, 2) : n = BE(p, 5, 2)
                End If
                If a + n > 256 Then Return {BadAdr}
                Return Data(u.Tab(t), a, n)
        End Select
        Return {BadMsg}
    End Function
End Module
