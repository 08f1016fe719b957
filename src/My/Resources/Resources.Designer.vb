Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CymeLio.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Balance() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Balance", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Balance_Service_Vm25() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Balance_Service_Vm25", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Blank() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Blank", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property BootInf_MN_01() As String
            Get
                Return ResourceManager.GetString("BootInf_MN_01", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BootInf_MN_15() As String
            Get
                Return ResourceManager.GetString("BootInf_MN_15", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cmd_xx_VMLinkApply() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cmd_xx_VMLinkApply", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cmd_xx_VMLinkSearch() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cmd_xx_VMLinkSearch", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cmd_xx_VMLinkSearchStop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cmd_xx_VMLinkSearchStop", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cmd_xx_VMLinkSetup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cmd_xx_VMLinkSetup", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cmd_xx_VMLinkSignalOff() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cmd_xx_VMLinkSignalOff", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cmd_xx_VMLinkSignalOn() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cmd_xx_VMLinkSignalOn", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Collapse() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Collapse", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Expand() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Expand", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Logo_e_Balance() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Logo_e_Balance", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sAbortionInProgress() As String
            Get
                Return ResourceManager.GetString("sAbortionInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sActionAbortedUser() As String
            Get
                Return ResourceManager.GetString("sActionAbortedUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sActionCancelled() As String
            Get
                Return ResourceManager.GetString("sActionCancelled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sAG() As String
            Get
                Return ResourceManager.GetString("sAG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sAnswered() As String
            Get
                Return ResourceManager.GetString("sAnswered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sAskAddExtensionToBckFiles() As String
            Get
                Return ResourceManager.GetString("sAskAddExtensionToBckFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sAskExit() As String
            Get
                Return ResourceManager.GetString("sAskExit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sAvailableFirmwaresInPackage() As String
            Get
                Return ResourceManager.GetString("sAvailableFirmwaresInPackage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sAwaitingFwSelfValidation() As String
            Get
                Return ResourceManager.GetString("sAwaitingFwSelfValidation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBA() As String
            Get
                Return ResourceManager.GetString("sBA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupFileDialogFilterVM15() As String
            Get
                Return ResourceManager.GetString("sBackupFileDialogFilterVM15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupFileDialogFilterVM25() As String
            Get
                Return ResourceManager.GetString("sBackupFileDialogFilterVM25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupFileDialogFilterVMALL() As String
            Get
                Return ResourceManager.GetString("sBackupFileDialogFilterVMALL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupFileKo() As String
            Get
                Return ResourceManager.GetString("sBackupFileKo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupInProg() As String
            Get
                Return ResourceManager.GetString("sBackupInProg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupKO() As String
            Get
                Return ResourceManager.GetString("sBackupKO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupNotExe() As String
            Get
                Return ResourceManager.GetString("sBackupNotExe", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupOk() As String
            Get
                Return ResourceManager.GetString("sBackupOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBackupSavedOk() As String
            Get
                Return ResourceManager.GetString("sBackupSavedOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBck_RstAbortedAsk() As String
            Get
                Return ResourceManager.GetString("sBck_RstAbortedAsk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBN() As String
            Get
                Return ResourceManager.GetString("sBN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sBootloaderVersion() As String
            Get
                Return ResourceManager.GetString("sBootloaderVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sColumnDevice() As String
            Get
                Return ResourceManager.GetString("sColumnDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sColumnEE() As String
            Get
                Return ResourceManager.GetString("sColumnEE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sColumnId() As String
            Get
                Return ResourceManager.GetString("sColumnId", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sColumnStatus() As String
            Get
                Return ResourceManager.GetString("sColumnStatus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sColumnVersion() As String
            Get
                Return ResourceManager.GetString("sColumnVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sConnected() As String
            Get
                Return ResourceManager.GetString("sConnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sCurrentVersionColumnDescription() As String
            Get
                Return ResourceManager.GetString("sCurrentVersionColumnDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDescriptionColumnDescription() As String
            Get
                Return ResourceManager.GetString("sDescriptionColumnDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDescriptionSelectionSystem() As String
            Get
                Return ResourceManager.GetString("sDescriptionSelectionSystem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDevice_MN() As String
            Get
                Return ResourceManager.GetString("sDevice_MN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDevice_PA15() As String
            Get
                Return ResourceManager.GetString("sDevice_PA15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDevice_PA25() As String
            Get
                Return ResourceManager.GetString("sDevice_PA25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDevice_VL() As String
            Get
                Return ResourceManager.GetString("sDevice_VL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDeviceColumnDescription() As String
            Get
                Return ResourceManager.GetString("sDeviceColumnDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDeviceNotFound() As String
            Get
                Return ResourceManager.GetString("sDeviceNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sDisconnected() As String
            Get
                Return ResourceManager.GetString("sDisconnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sEEPromReset() As String
            Get
                Return ResourceManager.GetString("sEEPromReset", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sError() As String
            Get
                Return ResourceManager.GetString("sError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorExtract() As String
            Get
                Return ResourceManager.GetString("sErrorExtract", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorFileVersion() As String
            Get
                Return ResourceManager.GetString("sErrorFileVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorIdNotMatch() As String
            Get
                Return ResourceManager.GetString("sErrorIdNotMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorInstruments() As String
            Get
                Return ResourceManager.GetString("sErrorInstruments", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorLocatingAppropriateWizard() As String
            Get
                Return ResourceManager.GetString("sErrorLocatingAppropriateWizard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorMakeDirectory() As String
            Get
                Return ResourceManager.GetString("sErrorMakeDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorOccurred() As String
            Get
                Return ResourceManager.GetString("sErrorOccurred", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorOpenPackage() As String
            Get
                Return ResourceManager.GetString("sErrorOpenPackage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorScadaConnection() As String
            Get
                Return ResourceManager.GetString("sErrorScadaConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorScadaPortBusy() As String
            Get
                Return ResourceManager.GetString("sErrorScadaPortBusy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorScadaPortChanged() As String
            Get
                Return ResourceManager.GetString("sErrorScadaPortChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorStartUploadSession() As String
            Get
                Return ResourceManager.GetString("sErrorStartUploadSession", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorUnknownEepromId() As String
            Get
                Return ResourceManager.GetString("sErrorUnknownEepromId", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorUnknownEepromSize() As String
            Get
                Return ResourceManager.GetString("sErrorUnknownEepromSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorUnknownEepromVer() As String
            Get
                Return ResourceManager.GetString("sErrorUnknownEepromVer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorUpdPackageValidation() As String
            Get
                Return ResourceManager.GetString("sErrorUpdPackageValidation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorValidation() As String
            Get
                Return ResourceManager.GetString("sErrorValidation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorWebPermission() As String
            Get
                Return ResourceManager.GetString("sErrorWebPermission", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorWrongVersionDstSrc() As String
            Get
                Return ResourceManager.GetString("sErrorWrongVersionDstSrc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sErrorWrongVersionUserLevel() As String
            Get
                Return ResourceManager.GetString("sErrorWrongVersionUserLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sEstimTimeColumnDescription() As String
            Get
                Return ResourceManager.GetString("sEstimTimeColumnDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFileMergeOk() As String
            Get
                Return ResourceManager.GetString("sFileMergeOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFinalizingUpdateProcess() As String
            Get
                Return ResourceManager.GetString("sFinalizingUpdateProcess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFirmwareUpdate() As String
            Get
                Return ResourceManager.GetString("sFirmwareUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFirmwareUpdateCompleted() As String
            Get
                Return ResourceManager.GetString("sFirmwareUpdateCompleted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFirmwareUpdateFinalizing() As String
            Get
                Return ResourceManager.GetString("sFirmwareUpdateFinalizing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFixingDevice() As String
            Get
                Return ResourceManager.GetString("sFixingDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFPGAError() As String
            Get
                Return ResourceManager.GetString("sFPGAError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFpgaVersionTooltip() As String
            Get
                Return ResourceManager.GetString("sFpgaVersionTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwAlreadyUpToDate() As String
            Get
                Return ResourceManager.GetString("sFwAlreadyUpToDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwFixedError() As String
            Get
                Return ResourceManager.GetString("sFwFixedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFWID() As String
            Get
                Return ResourceManager.GetString("sFWID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwNotFixed() As String
            Get
                Return ResourceManager.GetString("sFwNotFixed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwNotValid() As String
            Get
                Return ResourceManager.GetString("sFwNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFWType() As String
            Get
                Return ResourceManager.GetString("sFWType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdateAborted() As String
            Get
                Return ResourceManager.GetString("sFwUpdateAborted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdateError() As String
            Get
                Return ResourceManager.GetString("sFwUpdateError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdPackageFilterByUser() As String
            Get
                Return ResourceManager.GetString("sFwUpdPackageFilterByUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdPackageFilterByUserSupervisor() As String
            Get
                Return ResourceManager.GetString("sFwUpdPackageFilterByUserSupervisor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdPackageFilterVM15() As String
            Get
                Return ResourceManager.GetString("sFwUpdPackageFilterVM15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdPackageFilterVM25() As String
            Get
                Return ResourceManager.GetString("sFwUpdPackageFilterVM25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwUpdRemoteHostDisconnected() As String
            Get
                Return ResourceManager.GetString("sFwUpdRemoteHostDisconnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sFwVersionTooltip() As String
            Get
                Return ResourceManager.GetString("sFwVersionTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sGlobalErrorOpenRS485() As String
            Get
                Return ResourceManager.GetString("sGlobalErrorOpenRS485", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sGlobalErrorRS485BusyLocalScada() As String
            Get
                Return ResourceManager.GetString("sGlobalErrorRS485BusyLocalScada", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sGlobalErrorRS485BusyRemoteScada() As String
            Get
                Return ResourceManager.GetString("sGlobalErrorRS485BusyRemoteScada", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sGlobalErrorUnspecified() As String
            Get
                Return ResourceManager.GetString("sGlobalErrorUnspecified", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sHideDetails() As String
            Get
                Return ResourceManager.GetString("sHideDetails", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sHMI() As String
            Get
                Return ResourceManager.GetString("sHMI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sHMI15() As String
            Get
                Return ResourceManager.GetString("sHMI15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sHMIidError() As String
            Get
                Return ResourceManager.GetString("sHMIidError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sInstanceNumber() As String
            Get
                Return ResourceManager.GetString("sInstanceNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sInstrument() As String
            Get
                Return ResourceManager.GetString("sInstrument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sInvalidBaudRateForFWUpdate() As String
            Get
                Return ResourceManager.GetString("sInvalidBaudRateForFWUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sInvalidFW() As String
            Get
                Return ResourceManager.GetString("sInvalidFW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sInvalidHash() As String
            Get
                Return ResourceManager.GetString("sInvalidHash", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sIpAddressTooltip() As String
            Get
                Return ResourceManager.GetString("sIpAddressTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sIpAddressTooltipUpdater() As String
            Get
                Return ResourceManager.GetString("sIpAddressTooltipUpdater", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sKillScadaTimeout() As String
            Get
                Return ResourceManager.GetString("sKillScadaTimeout", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sLG() As String
            Get
                Return ResourceManager.GetString("sLG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sLoadBckFileDialogFilterVM15() As String
            Get
                Return ResourceManager.GetString("sLoadBckFileDialogFilterVM15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sLoadBckFileDialogFilterVM25() As String
            Get
                Return ResourceManager.GetString("sLoadBckFileDialogFilterVM25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sLogExportedOk() As String
            Get
                Return ResourceManager.GetString("sLogExportedOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMacAddressTooltip() As String
            Get
                Return ResourceManager.GetString("sMacAddressTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMacAddressTooltipUpdater() As String
            Get
                Return ResourceManager.GetString("sMacAddressTooltipUpdater", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMakeRestoreBeforeDowngrading() As String
            Get
                Return ResourceManager.GetString("sMakeRestoreBeforeDowngrading", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuBackupMode() As String
            Get
                Return ResourceManager.GetString("sMenuBackupMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuEraseEEprom() As String
            Get
                Return ResourceManager.GetString("sMenuEraseEEprom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuFixFirmware() As String
            Get
                Return ResourceManager.GetString("sMenuFixFirmware", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuForceCloseScada() As String
            Get
                Return ResourceManager.GetString("sMenuForceCloseScada", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuRebootDevice() As String
            Get
                Return ResourceManager.GetString("sMenuRebootDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuRebootInvalidate() As String
            Get
                Return ResourceManager.GetString("sMenuRebootInvalidate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuReloadVersion() As String
            Get
                Return ResourceManager.GetString("sMenuReloadVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuScanDevices() As String
            Get
                Return ResourceManager.GetString("sMenuScanDevices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMenuToBootloader() As String
            Get
                Return ResourceManager.GetString("sMenuToBootloader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMergeError() As String
            Get
                Return ResourceManager.GetString("sMergeError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sML() As String
            Get
                Return ResourceManager.GetString("sML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMN() As String
            Get
                Return ResourceManager.GetString("sMN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sMultinetFwUpdateInstructions() As String
            Get
                Return ResourceManager.GetString("sMultinetFwUpdateInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNetworkCommunicationError() As String
            Get
                Return ResourceManager.GetString("sNetworkCommunicationError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNewVersionColumnDescription() As String
            Get
                Return ResourceManager.GetString("sNewVersionColumnDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNG() As String
            Get
                Return ResourceManager.GetString("sNG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoAnswer() As String
            Get
                Return ResourceManager.GetString("sNoAnswer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoBackupBeforeUpdate() As String
            Get
                Return ResourceManager.GetString("sNoBackupBeforeUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoBootIniFound() As String
            Get
                Return ResourceManager.GetString("sNoBootIniFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoFwBootLoaderOnly() As String
            Get
                Return ResourceManager.GetString("sNoFwBootLoaderOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoFwSelectedInPack() As String
            Get
                Return ResourceManager.GetString("sNoFwSelectedInPack", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoNewFwavailableInPackage() As String
            Get
                Return ResourceManager.GetString("sNoNewFwavailableInPackage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNotSelected() As String
            Get
                Return ResourceManager.GetString("sNotSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNotSelectedUpdater() As String
            Get
                Return ResourceManager.GetString("sNotSelectedUpdater", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sNoVerify() As String
            Get
                Return ResourceManager.GetString("sNoVerify", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sOCX() As String
            Get
                Return ResourceManager.GetString("sOCX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sOCX15() As String
            Get
                Return ResourceManager.GetString("sOCX15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sOperationdenied() As String
            Get
                Return ResourceManager.GetString("sOperationdenied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sOutputPipeError() As String
            Get
                Return ResourceManager.GetString("sOutputPipeError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPAN() As String
            Get
                Return ResourceManager.GetString("sPAN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPAN15() As String
            Get
                Return ResourceManager.GetString("sPAN15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPanelFwUpdateInstructions() As String
            Get
                Return ResourceManager.GetString("sPanelFwUpdateInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPanelRebooting() As String
            Get
                Return ResourceManager.GetString("sPanelRebooting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPanelReconnectError() As String
            Get
                Return ResourceManager.GetString("sPanelReconnectError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPasswordTypeCode() As String
            Get
                Return ResourceManager.GetString("sPasswordTypeCode", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Splash_screen_VM_SERVICE__640_x_480() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Splash_screen_VM_SERVICE__640_x_480", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sPowerDownRack() As String
            Get
                Return ResourceManager.GetString("sPowerDownRack", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sPressOkEnterUserMode() As String
            Get
                Return ResourceManager.GetString("sPressOkEnterUserMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sReadingInProgress() As String
            Get
                Return ResourceManager.GetString("sReadingInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sReadOk() As String
            Get
                Return ResourceManager.GetString("sReadOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRebootingDevice() As String
            Get
                Return ResourceManager.GetString("sRebootingDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRequisite() As String
            Get
                Return ResourceManager.GetString("sRequisite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRequisiteNotMet() As String
            Get
                Return ResourceManager.GetString("sRequisiteNotMet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreDifferentBoardAnnotationSuffix() As String
            Get
                Return ResourceManager.GetString("sRestoreDifferentBoardAnnotationSuffix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreDifferentBoardNumRequest() As String
            Get
                Return ResourceManager.GetString("sRestoreDifferentBoardNumRequest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreDifferentFileVersion() As String
            Get
                Return ResourceManager.GetString("sRestoreDifferentFileVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreFail() As String
            Get
                Return ResourceManager.GetString("sRestoreFail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreFileNotSelected() As String
            Get
                Return ResourceManager.GetString("sRestoreFileNotSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreInProgress() As String
            Get
                Return ResourceManager.GetString("sRestoreInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreNoCompatibleDevices() As String
            Get
                Return ResourceManager.GetString("sRestoreNoCompatibleDevices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreNotExe() As String
            Get
                Return ResourceManager.GetString("sRestoreNotExe", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreNotOk() As String
            Get
                Return ResourceManager.GetString("sRestoreNotOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreOk() As String
            Get
                Return ResourceManager.GetString("sRestoreOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreSelectedDeviceNotInBackupFile() As String
            Get
                Return ResourceManager.GetString("sRestoreSelectedDeviceNotInBackupFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sRestoreSomeNotCompatibleDevices() As String
            Get
                Return ResourceManager.GetString("sRestoreSomeNotCompatibleDevices", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Backup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Backup", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Blank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Blank", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Collapse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Collapse", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Connect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Connect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Disconnect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Disconnect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Error() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Error", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_EventViewer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_EventViewer", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Expand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Expand", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Find() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Find", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Fw_Up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Fw_Up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Information() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Information", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_KO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_KO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_KO2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_KO2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_OK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_OK", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Prec() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Prec", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Question() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Question", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Restore() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Restore", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Setup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Setup", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Succ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Succ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_UsbKey() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_UsbKey", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_User() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_User", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Viewer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Viewer", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Srv_Warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Srv_Warning", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sSaveLogDlgFilter() As String
            Get
                Return ResourceManager.GetString("sSaveLogDlgFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sScadaConnectionLocal() As String
            Get
                Return ResourceManager.GetString("sScadaConnectionLocal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sScadaConnectionRemote() As String
            Get
                Return ResourceManager.GetString("sScadaConnectionRemote", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sScadaPositionTooltip() As String
            Get
                Return ResourceManager.GetString("sScadaPositionTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sScadaStartingUp() As String
            Get
                Return ResourceManager.GetString("sScadaStartingUp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sSearchingInProgress() As String
            Get
                Return ResourceManager.GetString("sSearchingInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sSelectLogOutputTextFileDlgTitle() As String
            Get
                Return ResourceManager.GetString("sSelectLogOutputTextFileDlgTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sSelectSerialPortBaudRate() As String
            Get
                Return ResourceManager.GetString("sSelectSerialPortBaudRate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sSelectUpdatePackage() As String
            Get
                Return ResourceManager.GetString("sSelectUpdatePackage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sSelectValidSerialPort() As String
            Get
                Return ResourceManager.GetString("sSelectValidSerialPort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sServiceContinue() As String
            Get
                Return ResourceManager.GetString("sServiceContinue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sServiceModeBusy() As String
            Get
                Return ResourceManager.GetString("sServiceModeBusy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sShowDetails() As String
            Get
                Return ResourceManager.GetString("sShowDetails", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sSoftwareVersionTooltip() As String
            Get
                Return ResourceManager.GetString("sSoftwareVersionTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTA() As String
            Get
                Return ResourceManager.GetString("sTA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTD() As String
            Get
                Return ResourceManager.GetString("sTD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipAbort() As String
            Get
                Return ResourceManager.GetString("sTooltipAbort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipBackup() As String
            Get
                Return ResourceManager.GetString("sTooltipBackup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipCancel() As String
            Get
                Return ResourceManager.GetString("sTooltipCancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipConnect() As String
            Get
                Return ResourceManager.GetString("sTooltipConnect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipDisconnect() As String
            Get
                Return ResourceManager.GetString("sTooltipDisconnect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipEEPROMSize() As String
            Get
                Return ResourceManager.GetString("sTooltipEEPROMSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipExportLog() As String
            Get
                Return ResourceManager.GetString("sTooltipExportLog", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipFWUpgrade() As String
            Get
                Return ResourceManager.GetString("sTooltipFWUpgrade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipInfo() As String
            Get
                Return ResourceManager.GetString("sTooltipInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipLogin() As String
            Get
                Return ResourceManager.GetString("sTooltipLogin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipNext() As String
            Get
                Return ResourceManager.GetString("sTooltipNext", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipPrevious() As String
            Get
                Return ResourceManager.GetString("sTooltipPrevious", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipRestore() As String
            Get
                Return ResourceManager.GetString("sTooltipRestore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipSave() As String
            Get
                Return ResourceManager.GetString("sTooltipSave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipScan() As String
            Get
                Return ResourceManager.GetString("sTooltipScan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipSetup() As String
            Get
                Return ResourceManager.GetString("sTooltipSetup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipSetupVMLink() As String
            Get
                Return ResourceManager.GetString("sTooltipSetupVMLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sTooltipViewer() As String
            Get
                Return ResourceManager.GetString("sTooltipViewer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUnableToOpenSerialPort() As String
            Get
                Return ResourceManager.GetString("sUnableToOpenSerialPort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUnableToReconnectToHost() As String
            Get
                Return ResourceManager.GetString("sUnableToReconnectToHost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUnableToRegisterLogSource() As String
            Get
                Return ResourceManager.GetString("sUnableToRegisterLogSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUnexpectedError() As String
            Get
                Return ResourceManager.GetString("sUnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUnexpectedErrorUpdater() As String
            Get
                Return ResourceManager.GetString("sUnexpectedErrorUpdater", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUnxpectedErrorFwUpdate() As String
            Get
                Return ResourceManager.GetString("sUnxpectedErrorFwUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateAborted() As String
            Get
                Return ResourceManager.GetString("sUpdateAborted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateAbortedAsk() As String
            Get
                Return ResourceManager.GetString("sUpdateAbortedAsk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateAbortedInternalError() As String
            Get
                Return ResourceManager.GetString("sUpdateAbortedInternalError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateCompleted() As String
            Get
                Return ResourceManager.GetString("sUpdateCompleted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateCompletedFailed() As String
            Get
                Return ResourceManager.GetString("sUpdateCompletedFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateCompletedSuccessfully() As String
            Get
                Return ResourceManager.GetString("sUpdateCompletedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateErrorInfo() As String
            Get
                Return ResourceManager.GetString("sUpdateErrorInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateErrorVersion() As String
            Get
                Return ResourceManager.GetString("sUpdateErrorVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateFailed() As String
            Get
                Return ResourceManager.GetString("sUpdateFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUpdateNoOperation() As String
            Get
                Return ResourceManager.GetString("sUpdateNoOperation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUploadByteClient() As String
            Get
                Return ResourceManager.GetString("sUploadByteClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUploadBytesDevice() As String
            Get
                Return ResourceManager.GetString("sUploadBytesDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbFileBsPkg() As String
            Get
                Return ResourceManager.GetString("sUsbFileBsPkg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyBuildingError() As String
            Get
                Return ResourceManager.GetString("sUsbKeyBuildingError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyEjectCompleted() As String
            Get
                Return ResourceManager.GetString("sUsbKeyEjectCompleted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyFileFoundError() As String
            Get
                Return ResourceManager.GetString("sUsbKeyFileFoundError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyFwWriteError() As String
            Get
                Return ResourceManager.GetString("sUsbKeyFwWriteError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyGetSectionDataTimeout() As String
            Get
                Return ResourceManager.GetString("sUsbKeyGetSectionDataTimeout", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUSBKeyMaking() As String
            Get
                Return ResourceManager.GetString("sUSBKeyMaking", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyNoLabel() As String
            Get
                Return ResourceManager.GetString("sUsbKeyNoLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyNotFound() As String
            Get
                Return ResourceManager.GetString("sUsbKeyNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUSBKeyRemoved() As String
            Get
                Return ResourceManager.GetString("sUSBKeyRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeySafelyRemovable() As String
            Get
                Return ResourceManager.GetString("sUsbKeySafelyRemovable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeySlowCreationMsg() As String
            Get
                Return ResourceManager.GetString("sUsbKeySlowCreationMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyTreeOk() As String
            Get
                Return ResourceManager.GetString("sUsbKeyTreeOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbKeyWrittenOk() As String
            Get
                Return ResourceManager.GetString("sUsbKeyWrittenOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sUsbResultFormatString() As String
            Get
                Return ResourceManager.GetString("sUsbResultFormatString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sV100SelectedForUpdate() As String
            Get
                Return ResourceManager.GetString("sV100SelectedForUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sValidFw() As String
            Get
                Return ResourceManager.GetString("sValidFw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVBCK() As String
            Get
                Return ResourceManager.GetString("sVBCK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVBOOT() As String
            Get
                Return ResourceManager.GetString("sVBOOT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVerifyErrorMsg() As String
            Get
                Return ResourceManager.GetString("sVerifyErrorMsg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVerifyInProgress() As String
            Get
                Return ResourceManager.GetString("sVerifyInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVersionForced() As String
            Get
                Return ResourceManager.GetString("sVersionForced", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVersionOnInstrumentUpdated() As String
            Get
                Return ResourceManager.GetString("sVersionOnInstrumentUpdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVersionUnknown() As String
            Get
                Return ResourceManager.GetString("sVersionUnknown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVersionUpdate() As String
            Get
                Return ResourceManager.GetString("sVersionUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVersionUpdated() As String
            Get
                Return ResourceManager.GetString("sVersionUpdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVFPGA() As String
            Get
                Return ResourceManager.GetString("sVFPGA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVFW() As String
            Get
                Return ResourceManager.GetString("sVFW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sViewerNoMatchingSizes() As String
            Get
                Return ResourceManager.GetString("sViewerNoMatchingSizes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sViewerUnparsableBackup() As String
            Get
                Return ResourceManager.GetString("sViewerUnparsableBackup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVMLink() As String
            Get
                Return ResourceManager.GetString("sVMLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVMLinkFwUpdateInstructions() As String
            Get
                Return ResourceManager.GetString("sVMLinkFwUpdateInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVSCADA() As String
            Get
                Return ResourceManager.GetString("sVSCADA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sVSERVICE() As String
            Get
                Return ResourceManager.GetString("sVSERVICE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sWaitingUpdateEnd() As String
            Get
                Return ResourceManager.GetString("sWaitingUpdateEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sWaitPanelRestarted() As String
            Get
                Return ResourceManager.GetString("sWaitPanelRestarted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sWarningProceedRestoringOlderVersion() As String
            Get
                Return ResourceManager.GetString("sWarningProceedRestoringOlderVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sWarningSelectFullRestore() As String
            Get
                Return ResourceManager.GetString("sWarningSelectFullRestore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sWizardOperationCompleted() As String
            Get
                Return ResourceManager.GetString("sWizardOperationCompleted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_01", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_03", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_04", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_05", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_06", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_07", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_08", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_09", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VM25Bck_12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VM25Bck_12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
