Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ScadaSvc
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------

    <System.Serializable(),
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.3752.0"),
     System.Xml.Serialization.XmlType([Namespace]:="http://www.renviza.it/VM25/scada2011")>
    Public Enum AbortCause
        ''' <summary>
        ''' XmlSerializer writes these members by name in the scada2011 namespace. Renaming a member
        ''' breaks the match with the service, while the numeric values never leave this process.
        ''' </summary>
        fwupdAbortCauseNone = 0
        ''' <summary>
        ''' Values run 0 to 13 with no gaps, so casting an integer in that range names a member. A
        ''' cast outside it still gives an AbortCause, but ToString prints a bare number and
        ''' XmlSerializer refuses to write it.
        ''' </summary>
        fwupdAbortCauseSetPkg = 1
        fwupdAbortCauseStart = 2
        fwupdAbortCauseTimeoutStart = 3
        fwupdAbortCauseDataBlockIncoherent = 4
        fwupdAbortCauseDataBlockError = 5
        fwupdAbortCauseDataBlockMaxResend = 6
        fwupdAbortCauseTimeoutDataBlock = 7
        fwupdAbortCauseEnd = 8
        fwupdAbortCauseTimeoutEnd = 9
        fwupdAbortCauseRewindError = 10
        fwupdAbortCauseGetChunk = 11
        fwupdAbortCauseTimeoutQuery = 12
        ''' <summary>
        ''' If the service sends a name that is not among these members, XmlSerializer throws while
        ''' reading the reply, so this list must cover every cause the service can return.
        ''' </summary>
        fwupdAbortCauseOther = 13
    End Enum

    ''' <summary>
    ''' Types marked GeneratedCode are rewritten when the web reference is updated, so edits here
    ''' are lost. Each Completed handler runs when the matching asynchronous service call ends. It
    ''' is raised on the synchronization context captured at the call, so a call started on the UI
    ''' thread completes on it. Check e.Error and e.Cancelled before using any result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub EofCompletedEventHandler(ByVal sender As Object, ByVal e As EofCompletedEventArgs)

    ''' <summary>
    ''' Each delegate here pairs one service operation with its own args type named after that
    ''' operation, so a handler written for one kind of call has the signature for that call only.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub EraseEEPromCompletedEventHandler(ByVal sender As Object, ByVal e As EraseEEPromCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub FixFirmwareCompletedEventHandler(ByVal sender As Object, ByVal e As FixFirmwareCompletedEventArgs)

    ''' <summary>
    ''' GetAttributeLong and GetAttributeString are separate operations with separate delegates and
    ''' args types, so reading a long attribute and a string attribute needs two handlers of
    ''' different signatures.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetAttributeLongCompletedEventHandler(ByVal sender As Object, ByVal e As GetAttributeLongCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetAttributeStringCompletedEventHandler(ByVal sender As Object, ByVal e As GetAttributeStringCompletedEventArgs)

    ''' <summary>
    ''' GetClientFlag has a partner, SetClientFlag, further down. The read and the write each have
    ''' their own delegate and args type, so their handlers are not interchangeable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetClientFlagCompletedEventHandler(ByVal sender As Object, ByVal e As GetClientFlagCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetClientMessagesCompletedEventHandler(ByVal sender As Object, ByVal e As GetClientMessagesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetCurrentByteCompletedEventHandler(ByVal sender As Object, ByVal e As GetCurrentByteCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetCurrentSectionCompletedEventHandler(ByVal sender As Object, ByVal e As GetCurrentSectionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetHashCompletedEventHandler(ByVal sender As Object, ByVal e As GetHashCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetInstrumentCompletedEventHandler(ByVal sender As Object, ByVal e As GetInstrumentCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetSectionBytesCountCompletedEventHandler(ByVal sender As Object, ByVal e As GetSectionBytesCountCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetSectionDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetSectionDataCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetSectionInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetSectionInfoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetTotalBytesCompletedEventHandler(ByVal sender As Object, ByVal e As GetTotalBytesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetUpdateAbortionCauseCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdateAbortionCauseCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetUpdateAbortionLastErrorCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdateAbortionLastErrorCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetUpdateLastAddressCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdateLastAddressCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetUpdatePrevAddressCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdatePrevAddressCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetUpdateProgressFractionCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdateProgressFractionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetUpdateStateCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdateStateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub GetVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetVersionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub IsErasingSectorCompletedEventHandler(ByVal sender As Object, ByVal e As IsErasingSectorCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub IsPreValidatedCompletedEventHandler(ByVal sender As Object, ByVal e As IsPreValidatedCompletedEventArgs)

    ''' <summary>
    ''' The doubled Completed comes from joining the operation name IsUpdateCompleted with the
    ''' Completed suffix every delegate here carries. Handlers declared against this name must
    ''' change with it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub IsUpdateCompletedCompletedEventHandler(ByVal sender As Object, ByVal e As IsUpdateCompletedCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub IsUpdateIdleCompletedEventHandler(ByVal sender As Object, ByVal e As IsUpdateIdleCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub IsUpdateInProgressCompletedEventHandler(ByVal sender As Object, ByVal e As IsUpdateInProgressCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub IsValidatedCompletedEventHandler(ByVal sender As Object, ByVal e As IsValidatedCompletedEventArgs)

    ''' <summary>
    ''' PreValidate and Validate each sit beside a query named IsPreValidated or IsValidated, and
    ''' all four have distinct delegates. A handler for the action cannot be attached to the query's
    ''' event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub PreValidateCompletedEventHandler(ByVal sender As Object, ByVal e As PreValidateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub QueryFirmwareValidCompletedEventHandler(ByVal sender As Object, ByVal e As QueryFirmwareValidCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub RebootDeviceCompletedEventHandler(ByVal sender As Object, ByVal e As RebootDeviceCompletedEventArgs)

    ''' <summary>
    ''' XmlType puts RebootMode in the same XML namespace as the other enums here. A request is
    ''' written with that namespace, so it must match the one the service schema uses for this type.
    ''' </summary>
    <System.Serializable(),
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.3752.0"),
     System.Xml.Serialization.XmlType([Namespace]:="http://www.renviza.it/VM25/scada2011")>
    Public Enum RebootMode
        ''' <summary>
        ''' normal = 0 is the value of an unset field. Only the member name travels in the XML.
        ''' </summary>
        normal = 0
        ''' <summary>
        ''' VB does not check a cast to RebootMode. Only 0, 1 and 2 name a member, and any other
        ''' integer cast in fails when XmlSerializer writes the request.
        ''' </summary>
        invalidateFirmware = 1
        bootloader = 2
    End Enum

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub SectionsCountCompletedEventHandler(ByVal sender As Object, ByVal e As SectionsCountCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub SetClientFlagCompletedEventHandler(ByVal sender As Object, ByVal e As SetClientFlagCompletedEventArgs)

    ''' <summary>
    ''' UpdateAbort and UpdateAbortReset use plain AsyncCompletedEventArgs because these calls
    ''' return nothing. Only Error, Cancelled and UserState are available to the handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub UpdateAbortCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    ''' <summary>
    ''' This has the same signature as UpdateAbortCompletedEventHandler, but the two are distinct
    ''' delegate types. One method can serve both only by being attached to each event on its own.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub UpdateAbortResetCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub UpdateSetFixCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateSetFixCompletedEventArgs)

    ''' <summary>
    ''' UpdateStart and UpdateStop have their own args types instead of plain
    ''' AsyncCompletedEventArgs, unlike UpdateAbort and UpdateAbortReset above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub UpdateStartCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateStartCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub UpdateStopCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateStopCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub UploadFileCompletedEventHandler(ByVal sender As Object, ByVal e As UploadFileCompletedEventArgs)

    ''' <summary>
    ''' Same namespace attribute as AbortCause and RebootMode. Without TypeName the XML type name is
    ''' the VB name, UploadState.
    ''' </summary>
    <System.Serializable(),
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.3752.0"),
     System.Xml.Serialization.XmlType([Namespace]:="http://www.renviza.it/VM25/scada2011")>
    Public Enum UploadState
        ''' <summary>
        ''' Finished (6) and Aborted (7) sit between waiting states, since WaitingForFixReply and
        ''' WaitingForRebootReply come after them. A range test such as state &gt;= Finished
        ''' therefore does not pick out ended uploads.
        ''' </summary>
        Idle = 0
        ''' <summary>
        ''' Idle is 0, so an UploadState field that was never assigned reads as Idle.
        ''' </summary>
        Started = 1
        WaitingForStartAck = 2
        ''' <summary>
        ''' WaitingForStartAck through WaitingForQueryReply hold 2 to 5 with no gaps. The test state
        ''' &gt;= WaitingForStartAck AndAlso state &lt;= WaitingForQueryReply covers them, but it
        ''' misses WaitingForFixReply and WaitingForRebootReply at 8 and 9.
        ''' </summary>
        WaitingForBlockAck = 3
        WaitingForEndAck = 4
        WaitingForQueryReply = 5
        Finished = 6
        Aborted = 7
        WaitingForFixReply = 8
        ''' <summary>
        ''' WaitingForRebootReply is the highest value, 9. A test such as state &gt; Aborted picks
        ''' out only 8 and 9, the two waiting states placed after the ended ones.
        ''' </summary>
        WaitingForRebootReply = 9
    End Enum

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.8.3752.0")>
    Public Delegate Sub ValidateCompletedEventHandler(ByVal sender As Object, ByVal e As ValidateCompletedEventArgs)

    ''' <summary>
    ''' TypeName is given on this enum alone because fw-update-errorcodes contains hyphens, which a
    ''' VB identifier cannot hold.
    ''' </summary>
    <System.Serializable(),
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.8.3752.0"),
     System.Xml.Serialization.XmlType(TypeName:="fw-update-errorcodes", [Namespace]:="http://www.renviza.it/VM25/scada2011")>
    Public Enum fwupdateerrorcodes
        ''' <summary>
        ''' The XML type name fw-update-errorcodes differs from the VB name. The TypeName argument
        ''' must keep matching the service schema.
        ''' </summary>
        fwupdErrorCodeInactive = 0
        ''' <summary>
        ''' Inactive is 0, so a default fwupdateerrorcodes value reads as Inactive rather than as
        ''' any error code.
        ''' </summary>
        fwupdErrorCodeReady = 1
        fwupdErrorCodeBusy = 2
        ''' <summary>
        ''' This enum and AbortCause both span 0 to 13, and no code here maps one onto the other.
        ''' Casting between them by number gives unrelated names: 3 is fwupdErrorCodeCRCError here
        ''' and fwupdAbortCauseTimeoutStart in AbortCause.
        ''' </summary>
        fwupdErrorCodeCRCError = 3
        fwupdErrorCodeRestartPage = 4
        fwupdErrorCodeInvalidArg = 5
        fwupdErrorCodeInvalidSeq = 6
        fwupdErrorCodeInProgress = 7
        fwupdErrorCodeSplitBlock = 8
        fwupdErrorCodeInvalidAddress = 9
        fwupdErrorCodeAbort = 10
        fwupdErrorCodeFinalize = 11
        fwupdErrorCodeFlashOperations = 12
        ''' <summary>
        ''' GenericCritical is the last value, 13. As with AbortCause, a code name from the service
        ''' that is missing from this list makes XmlSerializer throw while reading the reply.
        ''' </summary>
        fwupdErrorCodeGenericCritical = 13
    End Enum

''-----------------------------------------------------------------------------------------------

End Namespace
