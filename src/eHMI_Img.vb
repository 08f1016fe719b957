' Enumerates HMI images together with an on/off mode and a four-way image type. eHMI_Img numbers
' images implicitly from Srv_Backup 0 through ImgKey 38, then fixes Cmd_____Next at 265 and
' Sts_____Next at 709.
Imports System.Drawing.Imaging

''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
Public Enum eHMI_ImgMode
    ON_ = 0
    OFF = 1
End Enum


Public Enum eHMI_ImgType
    eNat
    eStX
    eCmd
    eSts
End Enum

Public Enum eHMI_Img As UInt64

#Region " Enumand:  eHMI_Img "

    Srv_Backup = 0
    Srv_Collapse
    Srv_Connect
    Srv_Disconnect
    Srv_Error
    Srv_EventViewer
    Srv_Expand
    Srv_Find
    Srv_Fw_Up
    Srv_Information
    Srv_KO
    Srv_OK
    Srv_Prec
    Srv_Question
    Srv_Restore
    Srv_Setup
    Srv_Succ
    Srv_UsbKey
    Srv_User
    Srv_Viewer
    Srv_Warning
    Srv_Blank

    ''' <summary>
    ''' VMLink_Search continues the implicit count at 22, after Srv_Blank 21; inserting a member
    ''' before ImgKey shifts every later value.
    ''' </summary>
    VMLink_Search
    VMLink_SignalOn
    VMLink_SignalOff
    VMLink_Apply
    VMLink_Setup
    VMLink_SearchStop

    GRD_V
    GRD_X
    GRD_R
    IMG_CON
    IMG_DISC
    IMG_CONFIG
    IMG_SIGNAL1
    IMG_SIGNAL2
    ImgUpdate
    ImgCancel
    ImgKey

    Cmd_____Next = 265
    Sts_____Next = 709

#End Region

End Enum
''-------------------------------------------------------------------------------------------------
''-------------------------------------------------------------------------------------------------
''-----------------------------------------------------------------------------------------------
