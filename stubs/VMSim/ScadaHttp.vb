' VMSim HTTP part: a stand-in for the VM system's SCADA web service that updates firmware, on
' http://127.0.0.1:(P + 2)/. POST /uploadfile takes a raw package; any other POST is a SOAP 1.2 call,
' named by the first element of the Body, answered with unqualified elements, enums by member name and
' errors as SOAP faults. UpdateStart writes the package's sections into the bus instrument of that
' address, a block every 100 ms, and at the end sets its version (the first "ver" of its data), which
' the TCP part then shows. "--make-package <dir>" writes the sample package into dir and ends.
' Package (.bsupd) layout, defined here: a 1024-byte header of text lines (NUL padded), "BSUPD1" then
' "key=value" lines: the attributes (instrument, version, firmware_id, description, requisite, ...) and
' one "section=name,addr,len" a section, whose len bytes follow the header in that order; then the
' trailer "`=" and the MD5 (32 hex) of all the bytes before it.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

Module ScadaHttp
    Const SoapNs As String = "http://www.w3.org/2003/05/soap-envelope"
    Const Block As Integer = 256

    Private Class Section
        Public Name As String, Addr As Long, Len As Integer, Ofs As Integer
    End Class

    ' The uploaded package, its attributes and sections.
    Dim Pkg As Byte() = {}
    Dim Attr As New Dictionary(Of String, String)
    Dim Secs As New List(Of Section)
    ' The update: state, abort cause and error, instrument, package, bytes written, last address.
    Dim St As String = "Idle", Cause As String = "fwupdAbortCauseNone", LastErr As String = "fwupdErrorCodeInactive"
    Dim Target As Unit, RVer As String, RId As Long, RSecs As List(Of Section), RPkg As Byte(), AddrPerByte As Double
    Dim Done, Total, EndTicks As Integer, LastAddr As Long
    Dim Run As Threading.Timer
    ' The instruments' flash: "instrument/section" -> bytes.
    Dim Flash As New Dictionary(Of String, Byte())

    Sub StartScadaHttp()
        If Opt("--make-package", "") <> "" Then MakePackage(Opt("--make-package", "")) : End
        Dim l As New HttpListener
        l.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Port + 2))
        l.Start()
        Console.WriteLine("VMSim: 127.0.0.1:{0} SCADA web service", Port + 2)
        Dim t As New Threading.Thread(Sub()
                                          Do
                                              Dim c = l.GetContext()
                                              Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(c))
                                          Loop
                                      End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve(c As HttpListenerContext)
        Dim m As New MemoryStream
        Try
            c.Request.InputStream.CopyTo(m)
        Catch ex As IOException
            ' The client dropped its request (a cancelled upload): nothing to answer.
            Return
        End Try
        Dim r As String = Nothing
        Try
            SyncLock S
                If c.Request.Url.AbsolutePath = "/uploadfile" Then
                    Upload(m.ToArray)
                Else
                    Dim doc As New XmlDocument
                    doc.LoadXml(Encoding.UTF8.GetString(m.ToArray))
                    Dim e = CType(doc.GetElementsByTagName("Body", SoapNs)(0).SelectSingleNode("*"), XmlElement)
                    r = SoapReply(e.LocalName, e)
                    If r IsNot Nothing Then r = String.Format("<m:{0}Response xmlns:m=""{1}"">{2}</m:{0}Response>", e.LocalName, e.NamespaceURI, r)
                End If
            End SyncLock
            c.Response.StatusCode = If(r Is Nothing, 202, 200)
        Catch ex As Exception
            Console.WriteLine("SCADA: fault, " & ex.Message)
            r = "<soap:Fault><soap:Code><soap:Value>soap:Receiver</soap:Value></soap:Code><soap:Reason><soap:Text xml:lang=""en"">" &
                Esc(ex.Message) & "</soap:Text></soap:Reason></soap:Fault>"
            c.Response.StatusCode = 500
        End Try
        If r IsNot Nothing Then
            Dim b = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body>" & r & "</soap:Body></soap:Envelope>")
            c.Response.ContentType = "application/soap+xml; charset=utf-8"
            c.Response.OutputStream.Write(b, 0, b.Length)
        End If
        c.Response.Close()
    End Sub

    Private Function Esc(t As String) As String
        Return System.Security.SecurityElement.Escape(t)
    End Function

    Private Function A(k As String) As String
        Return If(Attr.ContainsKey(k), Attr(k), "")
    End Function

    Private Function N(k As String) As Long
        Return If(Attr.ContainsKey(k), Num(Attr(k)), 0)
    End Function

    ' The reply elements of operation op with request element e; Nothing for the one-way ones.
    Private Function SoapReply(op As String, e As XmlElement) As String
        Dim R = Function(v) "<result>" & Esc(If(TypeOf v Is Boolean Or TypeOf v Is Double, XmlConvert.ToString(v), CStr(v))) & "</result>"
        Select Case op
            Case "PreValidate" : Return R(PreValid())
            Case "Validate" : Return R(Valid())
            Case "GetInstrument" : Return R(A("instrument"))
            Case "GetVersion" : Return R(A("version"))
            Case "GetHash" : Return R(Hash(Pkg, DataEnd))
            Case "GetAttributeString" : Return R(A(e("attr-name").InnerText))
            Case "GetAttributeLong" : Return R(CUInt(N(e("attr-name").InnerText)))
            Case "GetTotalBytes" : Return R(Secs.Sum(Function(x) x.Len))
            Case "SectionsCount" : Return R(Secs.Count)
            Case "GetSectionInfo", "GetSectionData"
                Dim x = Secs(CInt(e("pos").InnerText))
                If op = "GetSectionData" Then Return R(Convert.ToBase64String(Pkg, x.Ofs, x.Len))
                Return String.Format("<name>{0}</name><addr>{1}</addr><len>{2}</len>", Esc(x.Name), x.Addr, x.Len)
            Case "UpdateSetFix" : Return R(True)
            Case "UpdateStart" : UpdateStart(CInt(e("instrument-address").InnerText)) : Return R(St <> "Aborted")
            Case "GetUpdateState" : Return R(St)
            Case "IsUpdateInProgress" : Return R(Not {"Idle", "Finished", "Aborted"}.Contains(St))
            Case "GetUpdateProgressFraction" : Return R(If(Total = 0, 0.0, Done / Total))
            Case "GetCurrentByte" : Return R(Done)
            Case "GetUpdateLastAddress" : Return R(LastAddr)
            Case "GetUpdateAbortionCause" : Return R(Cause)
            Case "GetUpdateAbortionLastError" : Return R(LastErr)
            Case "UpdateAbort" : Abort("fwupdAbortCauseOther", "fwupdErrorCodeAbort") : Return Nothing
            Case "UpdateAbortReset"
                Cause = "fwupdAbortCauseNone" : LastErr = "fwupdErrorCodeInactive"
                If Run Is Nothing Then St = "Idle"
                Return Nothing
        End Select
        Throw New Exception("Operation not supported: " & op)
    End Function

    ' A new package: the header is read; what it holds is checked by PreValidate and Validate.
    Private Sub Upload(b As Byte())
        Pkg = b : Attr = New Dictionary(Of String, String) : Secs = New List(Of Section)
        If b.Length < 1024 Then Return
        Dim ofs = 1024
        For Each l In Encoding.ASCII.GetString(b, 0, 1024).Split(ControlChars.Lf)
            Dim kv = l.Split({"="c}, 2)
            If kv.Length < 2 Then Continue For
            If kv(0) = "section" Then
                Dim w = kv(1).Split(","c)
                Secs.Add(New Section With {.Name = w(0), .Addr = Num(w(1)), .Len = CInt(w(2)), .Ofs = ofs})
                ofs += CInt(w(2))
            Else
                Attr(kv(0)) = kv(1)
            End If
        Next
    End Sub

    Private Function PreValid() As Boolean
        Return Pkg.Length >= 1024 AndAlso Encoding.ASCII.GetString(Pkg, 0, 7) = "BSUPD1" & vbLf AndAlso Secs.Count > 0 AndAlso
            {"instrument", "version", "firmware_id"}.All(Function(k) Attr.ContainsKey(k))
    End Function

    ' End of the sections' data, where the trailer starts.
    Private Function DataEnd() As Integer
        Return 1024 + Secs.Sum(Function(x) x.Len)
    End Function

    Private Function Valid() As Boolean
        Return PreValid() AndAlso Pkg.Length = DataEnd() + 34 AndAlso Encoding.ASCII.GetString(Pkg, DataEnd, 34) = "`=" & Hash(Pkg, DataEnd)
    End Function

    Private Function Hash(b As Byte(), n As Integer) As String
        Return BitConverter.ToString(MD5.Create.ComputeHash(b, 0, Math.Min(n, b.Length))).Replace("-", "")
    End Function

    ' Starts writing the validated package into the instrument at bus address addr whose name starts
    ' with the package's instrument, or ends Aborted.
    Private Sub UpdateStart(addr As Integer)
        Dim u = S.Insts.Find(Function(x) x.AddrF = addr AndAlso A("instrument") <> "" AndAlso x.Name.StartsWith(A("instrument")))
        If u Is Nothing OrElse Not Valid() Then Abort("fwupdAbortCauseStart", If(u Is Nothing, "fwupdErrorCodeInvalidAddress", "fwupdErrorCodeInvalidArg")) : Return
        Target = u : RVer = A("version") : RId = N("firmware_id") : RSecs = Secs : RPkg = Pkg
        AddrPerByte = Math.Max(1, N("address_increment")) / Math.Max(1, N("bytes_per_address"))
        Done = 0 : EndTicks = 0 : Total = Secs.Sum(Function(x) x.Len) : LastAddr = Secs(0).Addr
        For Each x In Secs : Flash(u.Name & "/" & x.Name) = New Byte(x.Len - 1) {} : Next
        St = "Started"
        Console.WriteLine("SCADA: update of {0} to {1} started", u.Name, RVer)
        Run = New Threading.Timer(AddressOf Tick, Nothing, 100, 100)
    End Sub

    Private Sub Abort(c As String, er As String)
        If Run IsNot Nothing Then Run.Dispose() : Run = Nothing
        St = "Aborted" : Cause = c : LastErr = er
        Console.WriteLine("SCADA: update aborted, {0} {1}", c, er)
    End Sub

    ' One step of the update: Started, WaitingForStartAck, WaitingForBlockAck (a block a step),
    ' WaitingForEndAck (1 s), Finished with the version of an application firmware (not FPGA 2 or
    ' bootloader 15) set to the package's.
    Private Sub Tick(o As Object)
        SyncLock S
            Select Case St
                Case "Started" : St = "WaitingForStartAck"
                Case "WaitingForStartAck" : St = "WaitingForBlockAck"
                Case "WaitingForBlockAck"
                    Dim i = Done, k = 0
                    While i >= RSecs(k).Len : i -= RSecs(k).Len : k += 1 : End While
                    Dim x = RSecs(k), n = Math.Min(Block, x.Len - i)
                    Array.Copy(RPkg, x.Ofs + i, Flash(Target.Name & "/" & x.Name), i, n)
                    Done += n
                    LastAddr = x.Addr + CLng(Math.Floor((i + n - 1) * AddrPerByte))
                    If Done = Total Then St = "WaitingForEndAck"
                Case "WaitingForEndAck"
                    EndTicks += 1
                    If EndTicks < 10 Then Return
                    If RId <> 2 AndAlso RId <> 15 Then
                        Dim v = RVer.Split("."c), r = v(2), t = Target.Tab(Target.VerTab)
                        Put(t, Target.VerPar, CInt(v(0)) * 10 + CInt(v(1)), 2)
                        Put(t, Target.VerPar + 2, CInt(Mid(r, 1, 2)) + (CInt(Mid(r, 3, 2)) << 7) + (CInt(Mid(r, 5, 2)) << 11), 2)
                    End If
                    St = "Finished"
                    Run.Dispose() : Run = Nothing
                    Console.WriteLine("SCADA: update of {0} finished, version {1}", Target.Name, RVer)
            End Select
        End SyncLock
    End Sub

    ' The sample package dir/sample.bspkg: a .bsupd for MN1 (two sections with a gap), BN1 and TD1 (its
    ' requisite on the bootloader version is not met), each also written as a file into dir.
    Private Sub MakePackage(dir As String)
        Dim hdrs = {"instrument=MN|version=12.1.220301|firmware_id=1|description=MN main firmware|address_increment=1|bytes_per_address=1|section=app,0x4000,8192|section=data,0x6400,2048",
                    "instrument=BN|version=12.1.220301|firmware_id=1|description=BN main firmware|section=app,0x0,6144",
                    "instrument=TD|version=12.1.220301|firmware_id=1|description=TD main firmware|requisite=(VBOOT>=302.0.220101)&(VFW>=12.0.210101)|section=app,0x0,4096"}
        Directory.CreateDirectory(dir)
        Using z As New ZipArchive(File.Create(Path.Combine(dir, "sample.bspkg")), ZipArchiveMode.Create)
            For Each h In hdrs
                Dim b As New MemoryStream, hb = Encoding.ASCII.GetBytes("BSUPD1" & vbLf & h.Replace("|", vbLf) & vbLf)
                b.Write(hb, 0, hb.Length)
                b.SetLength(1024) : b.Position = 1024
                Upload(b.ToArray)
                For i = 1 To DataEnd() - 1024 : b.WriteByte((i * 7 + h.Length) And 255) : Next
                Dim t = Encoding.ASCII.GetBytes("`=" & Hash(b.ToArray, CInt(b.Length)))
                b.Write(t, 0, t.Length)
                Dim name = A("instrument").ToLower & "_main.bsupd"
                File.WriteAllBytes(Path.Combine(dir, name), b.ToArray)
                Using es = z.CreateEntry(name).Open() : b.WriteTo(es) : End Using
            Next
        End Using
    End Sub
End Module
