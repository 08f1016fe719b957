' Describes one firmware image: the raw bitstream plus the metadata that PopulateFields reads back
' from modUpdate.ScadaObject after uploading and validating the image. A requirement expression
' from the "requisite" attribute is split by SetRequisites into a flat token list and a table of
' variables. The caller fills in each variable's Version, then CheckRequisite evaluates the tokens
' and records the result for each variable. ExtractSection and ExtractFlatBinary rely on the same
' upload and Validate step to read the image's sections back, and the latter writes them to a
' stream. Instances sort by Key, which is the instrument followed by the two-digit id.
Imports System.Collections.Generic
Imports CymeLio.VMInstruments
Imports System.Drawing
Imports System.ComponentModel
Imports System.IO
Imports System.Text

Public Class Firmware
    Implements IComparable(Of Firmware)

    Public Enum eFirmwareID
        None = 0
        Main = 1
        BootLoader = 15
        FPGA = 2
    End Enum

    ''' <summary>
    ''' Flat token list built by SetRequisites. Each token is "(", ")", "&amp;", "|" or one
    ''' comparison text such as "FW&gt;=1.2", and CheckRequisite walks it in order.
    ''' </summary>
    Private m_Requisites As New List(Of String)
    ''' <summary>
    ''' Holds one entry per distinct variable name, which is the upper-case text before the
    ''' comparison sign. SortedList rejects duplicate keys, so SplitRequisite checks ContainsKey
    ''' before adding.
    ''' </summary>
    Private m_RequisitesVar As New SortedList(Of String, Requisite)

    ''' <summary>
    ''' State for one variable. The caller sets Version to the value found on the device, and
    ''' ValRequisite writes OK, Op and Need so the outcome of each comparison can be reported
    ''' afterwards.
    ''' </summary>
    Public Class Requisite
        Public Version As DeviceVersion
        Public OK As Boolean = False
        Public Op As String = ""
        Public Need As DeviceVersion = Nothing

        Public Sub New()
            Version = Nothing
        End Sub

        Public Sub New(ver As DeviceVersion)
            Version = ver
        End Sub
    End Class

    Public FileName As String
    ''' <summary>
    ''' il nome dell'istrumento a cui si addice questo firmware
    ''' </summary>
    Public Instrument As String
    Public Version As String
    ''' <summary>
    ''' il bitstream del firmware
    ''' </summary>
    Public Bitstream As Byte()
    ''' <summary>
    ''' id della firmware
    '''1=fw, 2=fpga, 15=bootloader
    ''' </summary>
    Public FirmwareId As UInt32

    Public Hash As String
    Public Description As String
    Public Size As UInt32
    Public Order As UInt32 = 0
    Public HideForUser As Boolean = False
    Public FixSupported As Boolean = False
    Public ForceUpdate As Boolean = False
    Public ForceDowngrade As Boolean = False
    Public Priority As Boolean = True
    Public Display As eDeviceType = eDeviceType.UnKnown
    ''' <summary>
    ''' True for any of the three IMX6 display kinds. EstimatedUpdateTime uses it only for PA and
    ''' VL.
    ''' </summary>
    Public ReadOnly Property isIMX6 As Boolean
        Get
            Return Display = eDeviceType.IMX6 Or Display = eDeviceType.IMX6_VM15 Or Display = eDeviceType.IMX6_VL
        End Get
    End Property

    ''' <summary>
    ''' la dimensione in bytes del firmware (equivalente a Size)
    ''' </summary>
    Public ReadOnly Property FileSize As UInt32
        Get
            ' Counted from the raw array, whereas Size is the total that ScadaObject reports in
            ' PopulateFields. Bitstream must be set before this is read.
            Return Bitstream.Length
        End Get
    End Property

    Public ReadOnly Property Requisites As List(Of String)
        Get
            Return m_Requisites
        End Get
    End Property

    ''' <summary>
    ''' inizializza
    ''' </summary>
    ''' <param name="Require">la stringa dei requisiti</param>
    ''' <returns>la lista delle variabili dei requisiti</returns>
    Public Function SetRequisites(Require As String) As SortedList(Of String, Requisite)

        ' Characters are upper-cased and spaces are dropped. "(" becomes a token of its own, while
        ' "&", "|" and ")" close the pending text through SplitRequisite. Example: "(fw>=1.2 &
        ' hw=3)|bl<2" gives the tokens "(", "FW>=1.2", "&", "HW=3", ")", "|", "BL<2" and the
        ' variables BL, FW and HW, each with Version Nothing.
        Dim i As Integer = 0
        Dim str As String = ""

        ' Both collections are cleared first, so each call replaces the previous expression and
        ' any Version values the caller had set.
        m_Requisites.Clear()
        m_RequisitesVar.Clear()

        For Each ch In Require.ToCharArray()
            Dim Lettera As String = ch
            If Lettera = "(" Then
                m_Requisites.Add(Lettera)
            ElseIf Lettera = "&" Or Lettera = "|" Or Lettera = ")" Or i = Require.Length Then
                SplitRequisite(str, Lettera)
                str = ""
            Else
                str += Lettera.ToUpper.Trim()
            End If
            i += 1
        Next
        ' The text after the last operator has no closing character, so it is flushed here; an
        ' empty remainder adds nothing.
        SplitRequisite(str, "")

        Return m_RequisitesVar

    End Function

    ''' <summary>
    ''' Adds the comparison text and then its operator to the token list. An empty text, as between
    ''' ")" and "|", adds only the operator. The variable name is everything before the first
    ''' '&gt;', '&lt;' or '=', so a text without a sign uses the whole text as its name.
    ''' </summary>
    Private Sub SplitRequisite(Requisite As String, Operatore As String)
        Dim str As String = ""
        If Requisite = "" Then
            If Operatore.Trim <> "" Then m_Requisites.Add(Operatore.Trim())
            Exit Sub
        End If
        For Each ch In Requisite
            Dim Lettera As String = ch
            If Lettera = ">" Or Lettera = "<" Or Lettera = "=" Then
                Exit For
            End If
            str += Lettera.ToUpper
        Next

        str = str.ToUpper.Trim()
        If m_RequisitesVar.ContainsKey(str) = False And str <> "" Then
            m_RequisitesVar.Add(str, New Requisite)
        End If

        m_Requisites.Add(Requisite)
        If Operatore.Trim <> "" Then m_Requisites.Add(Operatore.Trim())
    End Sub

    Public ReadOnly Property RequisitesVar As SortedList(Of String, Requisite)
        Get
            Return m_RequisitesVar
        End Get
    End Property

    ''' <summary>
    ''' Evaluates the expression last stored by SetRequisites against the variables whose Version
    ''' the caller has filled in.
    ''' </summary>
    Public Function CheckRequisite() As Boolean
        Return CheckRequisite(m_Requisites, m_RequisitesVar)
    End Function

    ''' <summary>
    ''' Evaluates one comparison token. It returns True when the token has no comparison sign or
    ''' names a variable missing from Params. It returns False, with OK cleared, when that
    ''' variable's Version is Nothing. Operator text other than the five listed leaves the result
    ''' True but still records Op and Need.
    ''' </summary>
    Private Function ValRequisite(Func As String, Params As SortedList(Of String, Requisite)) As Boolean
        Dim b As Boolean = True
        Dim param As New List(Of String)
        Dim op As String = ""
        Dim word As String = ""
        ' Every comparison character goes into op and splits the text, so "FW>=1.2" gives op
        ' ">=" and param {"FW", "1.2"}.
        For Each ch In Func.ToCharArray()
            Dim Lettera As String = CStr(ch)
            If Lettera = ">" Or Lettera = "<" Or Lettera = "=" Then
                op += Lettera
                If word <> "" Then
                    param.Add(word.Trim())
                    word = ""
                End If
            Else
                word += Lettera.ToUpper.Trim()
            End If
        Next
        param.Add(word.Trim())

        If param.Count > 1 Then
            If Params.ContainsKey(param.Item(0)) Then
                Dim v As New DeviceVersion(param.Item(1))
                If Params.Item(param.Item(0)).Version Is Nothing Then
                    b = False
                Else
                    Select Case op
                        Case ">"
                            b = (Params.Item(param.Item(0)).Version > v)
                        Case ">="
                            b = (Params.Item(param.Item(0)).Version >= v)
                        Case "<"
                            b = (Params.Item(param.Item(0)).Version < v)
                        Case "<="
                            b = (Params.Item(param.Item(0)).Version <= v)
                        Case "="
                            b = (Params.Item(param.Item(0)).Version = v)
                    End Select
                    Params.Item(param.Item(0)).Op = op
                    Params.Item(param.Item(0)).Need = v
                End If
                Params.Item(param.Item(0)).OK = b
            End If
        End If

        Return b
    End Function

    ''' <summary>
    ''' verifica i requisiti richiesti da questo firware
    ''' </summary>
    ''' <param name="Requisites">lista dei requisiti</param>
    ''' <param name="Params">lista dei parametri passati</param>
    ''' <returns>true se tutto bene</returns>
    Public Function CheckRequisite(Requisites As List(Of String), Params As SortedList(Of String, Requisite)) As Boolean
        ' Tokens are combined strictly left to right, with no precedence between & and |, so
        ' "A|B&C" is evaluated as (A|B)&C. VB And and Or do not short-circuit, so every comparison
        ' runs and every variable gets its OK, Op and Need. An empty list gives True.
        Dim Val As Boolean = True

        If Requisites.Count > 0 Then

            Dim ris As Boolean = True
            Dim op As String = ""
            Dim i As Integer = 0

            For i = 0 To Requisites.Count - 1
                Dim str As String = Requisites.Item(i)
                If str = "(" Then
                    ' Scans forward from this "(" with a depth counter to find the matching ")".
                    ' Nested pairs inside are handled by the recursion on the inner range.
                    Dim par2 As Integer = i, depth As Integer = 0
                    For index = i To Requisites.Count - 1 'the matching ")"
                        If Requisites.Item(index) = "(" Then depth += 1
                        If Requisites.Item(index) = ")" Then depth -= 1
                        If depth = 0 Then par2 = index : Exit For
                    Next

                    ' If no matching ")" exists, par2 stays at i and the "(" is passed over as if
                    ' it were not there.
                    If i < par2 Then

                        If op = "" Then
                            ' Example: for the tokens "(", "A", "|", "B", ")", "&", "C", the range
                            ' i+1 to par2-1 is {"A", "|", "B"}. It is evaluated recursively, then
                            ' "&" combines that result with C.
                            ris = CheckRequisite(Requisites.GetRange(i + 1, par2 - i - 1), Params)
                        ElseIf op = "&" Then
                            ris = ris And CheckRequisite(Requisites.GetRange(i + 1, par2 - i - 1), Params)
                        ElseIf op = "|" Then
                            ris = ris Or CheckRequisite(Requisites.GetRange(i + 1, par2 - i - 1), Params)
                        End If
                        op = ""
                        ' Jumping to the ")" lets Next continue with the token after it, so the
                        ' inner tokens are not evaluated a second time.
                        i = par2
                    End If


                ElseIf str = "&" Or str = "|" Then
                    op = str
                ElseIf op = "&" Then
                    ris = ris And ValRequisite(str, Params)
                ElseIf op = "|" Then
                    ris = ris Or ValRequisite(str, Params)
                Else
                    ' A comparison with no pending operator, such as the first token, replaces ris
                    ' instead of combining with it.
                    ris = ValRequisite(str, Params)
                End If

            Next

            Val = ris

        End If

        Return Val

    End Function

    ''' <summary>
    ''' la stima del tempo di aggiornamento del firmware
    ''' </summary>
    Public ReadOnly Property EstimatedUpdateTime As TimeSpan
        Get
            'stima simpatica 
            ' PA, VL     : 1 min con IMX6, altrimenti 5 min
            ' le altre   : 5 KBytes/s
            If Instrument = "PA" OrElse Instrument = "VL" Then
                If isIMX6 Then
                    Return New TimeSpan(0, 1, 0)
                Else
                    Return New TimeSpan(0, 5, 0)
                End If
            End If
            ' Other instruments are estimated at 5000 bytes of Size per second: a Size of 50,000
            ' gives 10 seconds. Size stays 0 until PopulateFields sets it.
            Return New TimeSpan(CLng(Size) * TimeSpan.TicksPerSecond \ 5000)
        End Get
    End Property


    Public Shared ReadOnly InstrumentsWithPollableBootloader() As String = {}

    Public ReadOnly Property HasPollableBootloader() As Boolean
        Get
            ' Array.IndexOf returns -1 for an unlisted name, so the result depends only on
            ' membership in InstrumentsWithPollableBootloader.
            Return Array.IndexOf(InstrumentsWithPollableBootloader, Instrument) <> -1
        End Get
    End Property


    Public ReadOnly Property Key As String
        Get
            ' The two-digit padding keeps numeric order in the string sort: "PA_01" < "PA_02" <
            ' "PA_15", whereas "PA_2" would sort after "PA_15".
            Return Instrument & "_" & FirmwareId.ToString("00")
        End Get
    End Property

    ''' <summary>
    ''' si prende l'hash dal fine del file
    ''' </summary>
    Public ReadOnly Property HashFromFile As String
        Get
            Dim res As String = ""
            Try
                ' The hash is the 32 ASCII characters starting two bytes after the last '`' byte.
                ' Without a '`', LastIndexOf gives -1 and reading starts at byte 1. If Bitstream
                ' is Nothing, the range runs past the end or the text is not hex, an empty string
                ' is returned.
                res = Encoding.ASCII.GetString(Bitstream, Array.LastIndexOf(Bitstream, CByte(Asc("`"))) + 2, 32)
                'check it
                If System.Text.RegularExpressions.Regex.Match(res, "[^0-9a-fA-F]").Success Then Throw New Exception(My.Resources.sInvalidHash)
            Catch ex As Exception
                res = ""
            End Try
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Bitstream must be set before calling. The method uploads the image to modUpdate.ScadaObject
    ''' and asks it to validate. On success it copies the id, version, instrument, size, description
    ''' and flags into this object and returns True; on failure it logs a warning and returns False.
    ''' </summary>
    Public Function PopulateFields() As Boolean

        ' The hash is taken from the bitstream tail first. With pre-validation this value is kept;
        ' otherwise ScadaObject.GetHash replaces it below.
        Hash = HashFromFile

        modGenerale.LogEvent(String.Format("Validation Fw {0} ...", FileName), EventLogEntryType.Information)
        Dim b As Boolean

        If modUpdate.DoPreValidationOnly Then
            Dim PreBuffer As Byte()
            ' Pre-validation sends only the first 1024 bytes, and Array.Copy throws if Bitstream
            ' is shorter than that.
            ReDim PreBuffer(1023)
            Array.Copy(Bitstream, PreBuffer, PreBuffer.Length)
            modGenerale.LogEvent(String.Format("Upload {1}bytes Fw {0}", FileName, PreBuffer.Length), EventLogEntryType.Information)
            b = modUpdate.ScadaObject.UploadFile(PreBuffer, Nothing)
            If b Then
                b = modUpdate.ScadaObject.PreValidate 'this CHECK fix support
            Else
                ' An upload failure raises an exception with ScadaObject.LastError as its inner
                ' exception instead of returning False.
                Throw New Exception("Error upload file to scada", modUpdate.ScadaObject.LastError)
            End If
        Else
            ' valida il fw
            modUpdate.ScadaObject.UploadFile(Me, Nothing)
            b = modUpdate.ScadaObject.Validate() 'this CHECK fix support
        End If

        'indica se il fw è valido o meno
        If b Then

            FirmwareId = modUpdate.ScadaObject.GetAttributeLong("firmware_id")
            Version = modUpdate.ScadaObject.GetVersion
            Instrument = modUpdate.ScadaObject.GetInstrument
            If Not modUpdate.DoPreValidationOnly Then Hash = modUpdate.ScadaObject.GetHash

            Size = modUpdate.ScadaObject.GetTotalBytes

            Description = modUpdate.ScadaObject.GetAttributeString("description")

            HideForUser = (modUpdate.ScadaObject.GetAttributeLong("hideforuser") <> 0)
            FixSupported = (modUpdate.ScadaObject.GetAttributeLong("fix_supported") <> 0)
            ' Display is read only for PA and VL. Other instruments keep the value already set,
            ' which starts as UnKnown.
            If (Instrument = "PA" OrElse Instrument = "VL") Then
                Select Case modUpdate.ScadaObject.GetAttributeString("display").ToUpper
                    Case "BW"
                        Display = eDeviceType.BW
                    Case "TFT"
                        Display = eDeviceType.TFT
                    Case "IMX6"
                        Display = eDeviceType.IMX6
                    Case "IMX6_VM15"
                        Display = eDeviceType.IMX6_VM15
                    Case "IMX6_VL"
                        Display = eDeviceType.IMX6_VL
                    Case Else
                        Try
                            ' Any other text is parsed as an eDeviceType name or number. A parse
                            ' or conversion failure falls back to UnKnown.
                            Display = CByte([Enum].Parse(GetType(eDeviceType), modUpdate.ScadaObject.GetAttributeString("display")))
                        Catch ex As Exception
                            Display = eDeviceType.UnKnown
                        End Try
                End Select
            End If

            ' One "force_update" attribute drives both flags: 2 means a forced update, 1 a forced
            ' downgrade, and any other value neither.
            ForceUpdate = (modUpdate.ScadaObject.GetAttributeLong("force_update") = 2)
            ForceDowngrade = (modUpdate.ScadaObject.GetAttributeLong("force_update") = 1)

            ' If any of these reads throws, Order falls back to 0 and Priority to False. If the
            ' throw comes before SetRequisites, the previous requisite lists stay in place.
            Try
                Order = modUpdate.ScadaObject.GetAttributeLong("order")
                Priority = (modUpdate.ScadaObject.GetAttributeLong("priority") = 1)
                SetRequisites(modUpdate.ScadaObject.GetAttributeString("requisite"))
            Catch ex As Exception
                Order = 0
                Priority = False
            End Try


            modGenerale.LogEvent(String.Format("Fw {1}, type {2}-id{3}, v{0} OK", Version, Instrument, Description, FirmwareId), EventLogEntryType.Information)
            Return True
        End If

        modGenerale.LogEvent(String.Format("Fw {0} Not Valid", FileName), EventLogEntryType.Warning)
        Return False
    End Function

    ''' <summary>
    ''' estrae una sezione dal firmware del fw 
    ''' (presumibilmente il bootloader)
    ''' </summary>
    ''' <param name="SectionName">the section name to extract</param>
    ''' <param name="DoUpload">se non uploadato o validato</param>
    Public Function ExtractSection(SectionName As String, Optional DoUpload As Boolean = True) As Byte()

        ' Validate runs regardless of DoUpload, so with DoUpload False the caller must already
        ' have uploaded this firmware to ScadaObject.
        If DoUpload Then modUpdate.ScadaObject.UploadFile(Me, Nothing)

        If Not modUpdate.ScadaObject.Validate Then Throw New Exception(My.Resources.sErrorUpdPackageValidation)

        Dim sectionNum As Integer = -1
        Dim sectionCount As Integer = modUpdate.ScadaObject.SectionsCount()
        ' A linear search by name: the first section whose name matches wins, and Nothing is
        ' returned when none does.
        For i = 0 To sectionCount - 1
            Dim sectionAddress As UInt32
            Dim sectionLength As UInt32
            If modUpdate.ScadaObject.GetSectionInfo(i, sectionAddress, sectionLength) = SectionName Then
                sectionNum = i
                Exit For
            End If
        Next

        If sectionNum < 0 Then Return Nothing
        Return modUpdate.ScadaObject.GetSectionData(sectionNum)

    End Function

    Public Delegate Sub ProgressHandler(ByVal sender As Object, ByVal percentage As Integer)

    ''' <summary>
    ''' Writes all sections as one contiguous image and pads the gaps between sections with filler.
    ''' A section that starts at or before the end of the previous one is written without padding.
    ''' Progress goes from 0 to 100 through ProgressHandler.
    ''' </summary>
    Public Sub ExtractFlatBinary(S As Stream, Optional ByVal ProgressHandler As ProgressHandler = Nothing, Optional filler As Byte = &HFF)

        ' Transfer the bitstream to scada
        modUpdate.ScadaObject.UploadFile(Me, Nothing)
        If Not modUpdate.ScadaObject.Validate Then
            Throw New Exception(My.Resources.sErrorUpdPackageValidation)
        End If
        Dim sectionCount As Integer = modUpdate.ScadaObject.SectionsCount()
        ' Section addresses and lengths are in address units; these two attributes convert an
        ' address gap into bytes.
        Dim addrIncrement As UInt32 = modUpdate.ScadaObject.GetAttributeLong("address_increment")
        Dim bytesPerAddress As UInt32 = modUpdate.ScadaObject.GetAttributeLong("bytes_per_address")

        ' Il metodo poteva essere più efficiente, però visto che abbiamo a 
        ' che fare con un solo file non ho voluto complicare
        Dim addrEnd As UInt32 = 0
        Dim addrStart As UInt32

        Dim sectionStart As UInt32
        Dim sectionLength As UInt32

        modUpdate.ScadaObject.GetSectionInfo(0, sectionStart, sectionLength)
        addrStart = sectionStart
        modUpdate.ScadaObject.GetSectionInfo(sectionCount - 1, sectionStart, sectionLength)
        ' The progress span runs from the start of the first section to the end of the last
        ' section.
        Dim addrEndAll As UInt32 = sectionStart + sectionLength - 1

        If ProgressHandler IsNot Nothing Then ProgressHandler.Invoke(Me, 0)

        Dim buffer As Byte()

        For i = 0 To sectionCount - 1
            Dim sectionName = modUpdate.ScadaObject.GetSectionInfo(i, sectionStart, sectionLength)
            ' addrEnd = 0 marks that no section has been written yet.
            If addrEnd = 0 Then
                ' Inizio sezione
                addrEnd = sectionStart
            ElseIf sectionStart > addrEnd Then
                ' nuova sezione, aggiunta filler
                ReDim buffer(CInt((sectionStart - addrEnd) * bytesPerAddress \ addrIncrement) - 1)
                ' The buffer just sized holds (sectionStart - addrEnd) * bytesPerAddress \
                ' addrIncrement bytes. A gap of 64 addresses with 3 bytes per address and an
                ' increment of 2 gives 96 filler bytes.
                For ib = 0 To buffer.Length - 1
                    buffer(ib) = filler
                Next
                S.Write(buffer, 0, buffer.Length)
                If ProgressHandler IsNot Nothing Then ProgressHandler.Invoke(Me, Math.Min(100, CInt(100 * (sectionStart - addrStart) \ (addrEndAll - addrStart + 1))))
            End If
            Dim sectionData = modUpdate.ScadaObject.GetSectionData(i)

            S.Write(sectionData, 0, sectionData.Length)

            ' addrEnd becomes the first address after this section and is the reference for the
            ' next gap.
            addrEnd = sectionStart + sectionLength

            ' This is the share of the address span covered so far. With addrStart &H1000,
            ' addrEndAll &H1FFF (a span of 4096) and addrEnd &H1800, 100 * 2048 \ 4096 gives 50.
            ' Math.Min caps the value at 100.
            If ProgressHandler IsNot Nothing Then ProgressHandler.Invoke(Me, Math.Min(100, CInt(100 * (addrEnd - addrStart) \ (addrEndAll - addrStart + 1))))
        Next

        If ProgressHandler IsNot Nothing Then ProgressHandler.Invoke(Me, 100)

    End Sub

#Region "Ordinamento"

    Public Function CompareTo(other As Firmware) As Integer Implements IComparable(Of Firmware).CompareTo
        ' The string comparison of Key orders firmware by instrument and then by id.
        Return Key.CompareTo(other.Key)
    End Function

#End Region ' Ordinamento

End Class
