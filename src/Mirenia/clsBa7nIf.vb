' Wraps a native USB library so the rest of the program can read status from the connected device
' and send action, setting, mode, service-information and application-information frames, or read
' service information back. Each request method sets the command code and payload length in a
' packed two-byte header. It then calls one overload of the shared native request entry point,
' using the byte sizes from the LEN_ constants, and turns a nonzero device result byte into the
' returned status. Every public device method first checks clsGlobal.g_StandAlone; when it is set,
' no native call is made and fixed or default data comes back with status 0. Most failures are
' shown to the user through Ba7nIfErrDlg before the status is returned. The class keeps no
' connection state of its own; opening and closing are left to BA7N_Open and BA7N_Close.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Namespace Mirenia
Public Class clsBa7nIf

    ''' <summary>
    ''' Command codes that each request method stores in T_HEAD.m_Cmd before sending.
    ''' </summary>
    Public Const CMD_STATUS As Byte = &HC1
    Public Const CMD_ACTION As Byte = &HC5
    Public Const CMD_SETTING As Byte = &HC6
    Public Const CMD_SERVICEREQUEST As Byte = &HC7
    Public Const CMD_MODE As Byte = &HC8
    Public Const CMD_SERVICEINFO As Byte = &HC9
    Public Const CMD_APPINFO As Byte = &HCC

    ''' <summary>
    ''' Total frame sizes in bytes, header included, each equal to the packed size of the matching
    ''' structure below; for example T_ACTION is 2 header bytes plus 1 action byte, giving 3, and
    ''' the request methods set the header's m_Len to these sizes minus 2.
    ''' </summary>
    Public Const LEN_STATUS As Byte = &H40
    Public Const LEN_ACTION As Byte = &H3
    Public Const LEN_SETTING As Byte = &H40
    Public Const LEN_SERVICEREQUEST As Byte = &H2
    Public Const LEN_MODE As Byte = &H3
    Public Const LEN_SERVICEINFO As Byte = &HC0
    Public Const LEN_APPINFO As Byte = &HC
    Public Const LEN_RESPONSE As Byte = &H3
    Public Const LEN_RESPONSE2 As Byte = &H1

    ''' <summary>
    ''' Device result byte meaning success; any other value in T_RESPONSE.m_Result is returned as
    ''' the method's status.
    ''' </summary>
    Public Const RESULT_OK As Byte = &H0

    ''' <summary>
    ''' Interface error codes; ModeSetting compares the returned status with IFERR_ERR_BUSYTIMEOUT,
    ''' and all these values lie above 255, so they cannot collide with a device result byte copied
    ''' into the status.
    ''' </summary>
    Public Const IFERR_ERR_EP1_OPEN As Int32 = &H11001       ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_EP2_OPEN As Int32 = &H11002       ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_EP3_OPEN As Int32 = &H11003       ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_EP1_SEND As Int32 = &H12001       ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_BUSYTIMEOUT As Int32 = &H13001 ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_EP2_RECV As Int32 = &H14001       ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_EP3_RECV As Int32 = &H14002       ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_RSP_UNMATCH As Int32 = &H15001    ' 関数内で設定されるエラーコード
    Public Const IFERR_ERR_RSP_SIZE As Int32 = &H15002    ' 関数内で設定されるエラーコード

    Public m_LastError As Integer = 0


#Region "I/Fライブラリ関数定義"

    ''' <summary>
    ''' Two-byte header at the start of every frame: the command code, then, for requests, the
    ''' number of bytes that follow the header.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_HEAD
        Public m_Cmd As Byte
        Public m_Len As Byte
    End Structure

    ''' <summary>
    ''' Packed to 6 bytes (a 2-byte code, then a 4-byte count) with no padding because of Pack:=1,
    ''' so ten of these take 60 bytes of T_SERVICEINFO.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_ERRORHISTORY
        Public m_ErrCode As UShort
        Public m_ErrCount As UInt32
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_MEMORYSWITCH
        Public m_Upper As Byte
        Public m_Lower As Byte
    End Structure

    ''' <summary>
    ''' 64-byte status frame filled by BA7N_ReadStatus; the hex suffix of each reserved field equals
    ''' its byte offset (m_Reserved_06 starts after 2+1+1+2 bytes), which lets the layout be checked
    ''' against LEN_STATUS.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_STATUS
        Public m_Head As T_HEAD
        Public m_Status1 As Byte
        Public m_Status2 As Byte
        Public m_ErrCode As UShort
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)>
        Public m_Reserved_06() As Byte
        Public m_TotalCount As UInt32
        Public m_MaleCount As UInt32
        Public m_FemaleCount As UInt32

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Public m_Reserved_16() As Byte
        Public m_Func1 As Byte
        Public m_Func2 As Byte
        Public m_Func3 As Byte
        Public m_Func4 As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Public m_Reserved_1C() As Byte
        Public m_PaperSetting As UInt16
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)>
        Public m_Reserved_20() As Byte

        ''' <summary>
        ''' Sizes every fixed array to its SizeConst so the managed arrays match the marshalled
        ''' layout; ReDim takes the upper bound, so (3) gives 4 elements.
        ''' </summary>
        Public Sub Init()
            ReDim m_Reserved_06(3)
            ReDim m_Reserved_16(1)
            ReDim m_Reserved_1C(1)
            ReDim m_Reserved_20(31)
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_ACTION
        Public m_Head As T_HEAD
        Public m_Action As Byte
    End Structure

    ''' <summary>
    ''' 64-byte function-setting frame of 2 header bytes and 62 payload bytes; reserved suffixes
    ''' again give byte offsets, and m_TotalCount starts at 2+4+2+2+8 = 0x12.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_SETTING
        Public m_Head As T_HEAD
        Public m_Func1 As Byte
        Public m_Func2 As Byte
        Public m_Func3 As Byte
        Public m_Func4 As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Public m_Reserved_06() As Byte
        Public m_PaperSetting As UInt16
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
        Public m_Reserved_0A() As Byte
        Public m_TotalCount As UInt32
        Public m_MaleCount As UInt32
        Public m_FemaleCount As UInt32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=34)>
        Public m_Reserved_1E() As Byte

        ''' <summary>
        ''' Allocates the three reserved arrays so a setting frame built in managed code has its
        ''' declared 64-byte shape when passed to FuncSetting.
        ''' </summary>
        Public Sub Init()
            ReDim m_Reserved_06(1)
            ReDim m_Reserved_0A(7)
            ReDim m_Reserved_1E(33)
        End Sub
    End Structure

    ''' <summary>
    ''' Header-only, 2-byte request sent with m_Len 0 that asks the device to return a
    ''' T_SERVICEINFO.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_SERVICEREQ
        Public m_Head As T_HEAD
    End Structure

    ''' <summary>
    ''' 192-byte service-information frame, used both as the reply to T_SERVICEREQ and as the
    ''' payload written by ServiceInfoSetting; m_Error starts at 0xB2 = 178, and its 60 bytes plus
    ''' 14 reserved bytes end at 192 = LEN_SERVICEINFO.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_SERVICEINFO
        Public m_Head As T_HEAD
        Public m_PPS As Byte
        Public m_Contrast As Byte
        Public m_MntTimming As UInt32
        Public m_Setting As Byte
        Public m_GuidanceSetting As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)>
        Public m_SnsThreshold() As UInt16
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)>
        Public m_SerialNo() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Public m_Reserved_1E() As Byte
        Public m_TotalDeliver As UInt32
        Public m_MntDeliver As UInt32
        Public m_TotalCount As UInt32
        Public m_MaleCount As UInt32
        Public m_FemaleCount As UInt32
        Public m_DuploCount As UInt32
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)>
        Public m_Reserved_38() As Byte
        Public m_LengthErrCnt As UInt16
        Public m_ThickErrCnt As UInt16
        Public m_JamErrCnt As UInt16
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)>
        Public m_Reserved_4A() As Byte
        Public m_MainVersion As UInt16
        Public m_PanelVersion As UInt16
        Public m_VoiceVersion As UInt16
        Public m_DipSw As Byte
        Public m_Reserved_61 As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)>
        Public m_MemrySw() As T_MEMORYSWITCH    ' UInt16配列
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)>
        Public m_Error() As T_ERRORHISTORY    ' Byte配列
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=14)>
        Public m_Reserved_B2() As Byte

        ''' <summary>
        ''' Allocates all eight arrays, including the ten-element structure arrays m_MemrySw and
        ''' m_Error, to their declared counts.
        ''' </summary>
        Public Sub Init()
            ReDim m_SnsThreshold(4)
            ReDim m_SerialNo(9)
            ReDim m_Reserved_1E(1)
            ReDim m_Reserved_38(11)
            ReDim m_Reserved_4A(15)
            ReDim m_MemrySw(9)
            ReDim m_Error(9)
            ReDim m_Reserved_B2(13)
        End Sub
    End Structure

    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_MODE
        Public m_Head As T_HEAD
        Public m_Mode As Byte
    End Structure

    ''' <summary>
    ''' 12-byte frame of a header, a 2-byte version and 8 reserved bytes; it has no Init method, so
    ''' a caller building one must size m_Reserved_04 to 8 elements itself.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_APPINFO
        Public m_Head As T_HEAD
        Public m_AppVersion As UInt16
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
        Public m_Reserved_04() As Byte
    End Structure

    ''' <summary>
    ''' 3-byte reply to each write request; m_Result equal to RESULT_OK means the device accepted
    ''' it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Public Structure T_RESPONSE
        Public m_Head As T_HEAD
        Public m_Result As Byte
    End Structure

    ''' <summary>
    ''' Native entry points; the wrappers below treat a return of 0 as success and any other value
    ''' as an interface error code for Ba7nIfErrDlg.
    ''' </summary>
    Declare Function BA7N_Open Lib "DLL_Ba7nUsb" Alias "BA7N_Open" () As Integer
    Declare Function BA7N_Close Lib "DLL_Ba7nUsb" Alias "BA7N_Close" () As Integer
    Declare Function BA7N_BusyChk Lib "DLL_Ba7nUsb" Alias "BA7N_BusyChk" (ByVal dwTimeout As UInt32) As Integer
    Declare Function BA7N_ReadStatus Lib "DLL_Ba7nUsb" Alias "BA7N_ReadStatus" (ByRef Status As T_STATUS) As Integer
    ''' <summary>
    ''' Overloads of the one native BA7N_Request entry point that differ only in the structure types
    ''' passed by reference; CmdLen and RspLen are passed as the byte sizes of Cmd and Rsp.
    ''' </summary>
    Declare Function BA7N_Request Lib "DLL_Ba7nUsb" Alias "BA7N_Request" (ByRef Cmd As T_ACTION, ByVal CmdLen As UInt32, ByRef Rsp As T_RESPONSE, ByVal RspLen As UInt32) As Integer
    Declare Function BA7N_Request Lib "DLL_Ba7nUsb" Alias "BA7N_Request" (ByRef Cmd As T_SETTING, ByVal CmdLen As UInt32, ByRef Rsp As T_RESPONSE, ByVal RspLen As UInt32) As Integer
    Declare Function BA7N_Request Lib "DLL_Ba7nUsb" Alias "BA7N_Request" (ByRef Cmd As T_SERVICEREQ, ByVal CmdLen As UInt32, ByRef Rsp As T_SERVICEINFO, ByVal RspLen As UInt32) As Integer
    Declare Function BA7N_Request Lib "DLL_Ba7nUsb" Alias "BA7N_Request" (ByRef Cmd As T_MODE, ByVal CmdLen As UInt32, ByRef Rsp As T_RESPONSE, ByVal RspLen As UInt32) As Integer
    Declare Function BA7N_Request Lib "DLL_Ba7nUsb" Alias "BA7N_Request" (ByRef Cmd As T_SERVICEINFO, ByVal CmdLen As UInt32, ByRef Rsp As T_RESPONSE, ByVal RspLen As UInt32) As Integer
    Declare Function BA7N_Request Lib "DLL_Ba7nUsb" Alias "BA7N_Request" (ByRef Cmd As T_APPINFO, ByVal CmdLen As UInt32, ByRef Rsp As T_RESPONSE, ByVal RspLen As UInt32) As Integer
    ''' <summary>
    ''' Fills the caller's byte buffer with the message text for an interface error code.
    ''' </summary>
    Declare Sub BA7N_DllErrMsg Lib "DLL_Ba7nUsb" Alias "BA7N_DllErrMsg" (ByVal lErr As UInt32, ByVal myMsg As Byte()) ' 第2引数に返値

#End Region
    ''' <summary>
    ''' BA-7N I/F オープン処理
    ''' </summary>
    ''' <returns>STATUS</returns>
    Public Function IfOpen() As Integer
        Dim sts As Integer

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N I/F オープン処理")
        ' In stand-alone mode no device is opened and success is reported.
        If clsGlobal.g_StandAlone = True Then
            sts = 0
        Else
            sts = BA7N_Open()
        End If
        If sts <> 0 Then
        End If

        Return sts

    End Function

    ''' <summary>
    ''' BA-7N I/F クローズ処理
    ''' </summary>
    ''' <returns>STATUS</returns>
    Public Function IfClose() As Integer
        Dim sts As Integer

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N I/F クローズ処理")
        If clsGlobal.g_StandAlone = True Then
            sts = 0
        Else
            sts = BA7N_Close()
        End If
        ' A nonzero close status is shown to the user before it is returned.
        If sts <> 0 Then
            Ba7nIfErrDlg(sts)
        End If

        Return sts

    End Function

    ''' <summary>
    ''' BA-7N ステータス取得
    ''' </summary>
    ''' <param name="sts"> ステータス情報</param>
    ''' <returns>STATUS</returns>
    Public Function GetStatus(ByRef sts As T_STATUS) As Integer
        Dim status As Integer

        If clsGlobal.g_StandAlone = True Then
            ' Stand-alone mode builds a status frame locally; Init must run first so the reserved
            ' arrays exist, and the counts agree (10000 + 2345 = 12345).
            sts.Init()
            sts.m_Status1 = &HE
            sts.m_Status2 = &H0
            sts.m_ErrCode = &H0
            sts.m_TotalCount = 12345
            sts.m_MaleCount = 10000
            sts.m_FemaleCount = 2345
            sts.m_Func1 = &H0
            sts.m_Func2 = &H0
            sts.m_Func3 = &H3
            sts.m_Func4 = &H64
            sts.m_PaperSetting = &H200
            status = 0
        Else
            ' Reads the 64-byte status frame directly into sts through the ByRef marshalled
            ' structure.
            status = BA7N_ReadStatus(sts)
        End If
        ' Only interface failures are reported here; a device error carried in sts.m_ErrCode is
        ' left to the caller.
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N ステータス取得(エラー無視)
    ''' </summary>
    ''' <param name="sts">ステータス情報</param>
    ''' <returns>STATUS</returns>
    Public Function GetStatus2(ByRef sts As T_STATUS) As Integer
        Dim status As Integer

        If clsGlobal.g_StandAlone = True Then
            sts.Init()
            ' Same simulated frame as GetStatus, except that m_Status1 is &HC instead of &HE.
            sts.m_Status1 = &HC
            sts.m_Status2 = &H0
            sts.m_ErrCode = &H0
            sts.m_TotalCount = 12345
            sts.m_MaleCount = 10000
            sts.m_FemaleCount = 2345
            sts.m_Func1 = &H0
            sts.m_Func2 = &H0
            sts.m_Func3 = &H3
            sts.m_Func4 = &H64
            sts.m_PaperSetting = &H200
            status = 0
        Else
            status = BA7N_ReadStatus(sts)
        End If
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        Else
            ' After a successful read, a nonzero device error code in the frame is also shown
            ' through frmError with that code, so the caller gets a dialog for both interface and
            ' device errors.
            If sts.m_ErrCode <> 0 Then
                Dim frmObj As New frmError
                frmObj.m_Code = sts.m_ErrCode
                frmObj.ShowDialog()
                frmObj.Dispose()
            End If
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N 動作命令書き込み
    ''' </summary>
    ''' <param name="act">動作命令書き込み</param>
    ''' <returns>STATUS</returns>
    Public Function Action(act As T_ACTION) As Integer
        Dim status As Integer

        ' Left at its default, so in stand-alone mode m_Result stays 0, equal to RESULT_OK, and
        ' the result check below passes.
        Dim resp As T_RESPONSE = New T_RESPONSE

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N 動作命令書き込み")
        If clsGlobal.g_StandAlone = True Then
            status = 0
        Else
            ' act is a structure passed by value, so setting the header changes only this copy,
            ' not the caller's variable.
            act.m_Head.m_Cmd = CMD_ACTION
            ' Payload length is LEN_ACTION minus the 2 header bytes: 3 - 2 = 1.
            act.m_Head.m_Len = 1

            status = BA7N_Request(act, LEN_ACTION, resp, LEN_RESPONSE)
        End If
        ' A zero interface status can still come with a device rejection, so a nonzero result byte
        ' (1 to 255) becomes the returned status and takes the same error-dialog path.
        If status = 0 Then
            If resp.m_Result <> RESULT_OK Then
                status = resp.m_Result
            End If
        End If
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N 機能設定書き込み
    ''' </summary>
    ''' <param name="func">機能設定内容</param>
    ''' <returns>STATUS</returns>
    Public Function FuncSetting(func As T_SETTING) As Integer
        Dim status As Integer

        Dim resp As T_RESPONSE = New T_RESPONSE

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N 機能設定書き込み")
        If clsGlobal.g_StandAlone = True Then
            status = 0
        Else
            func.m_Head.m_Cmd = CMD_SETTING
            ' 62 payload bytes: the 64-byte frame minus its header.
            func.m_Head.m_Len = LEN_SETTING - 2

            ' The reserved arrays are marshalled as part of the 64 bytes, so func must arrive with
            ' them sized, for example through T_SETTING.Init.
            status = BA7N_Request(func, LEN_SETTING, resp, LEN_RESPONSE)
        End If
        If status = 0 Then
            If resp.m_Result <> RESULT_OK Then
                status = resp.m_Result
            End If
        End If
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N サービス情報要求
    ''' </summary>
    ''' <param name="info">サービス情報</param>
    ''' <returns>STATUS</returns>
    Public Function ServiceInfoReq(ByRef info As T_SERVICEINFO) As Integer
        Dim status As Integer

        Dim req As T_SERVICEREQ = New T_SERVICEREQ

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N サービス情報要求")
        If clsGlobal.g_StandAlone = True Then
            ' Stand-alone mode only allocates the arrays; every other field keeps whatever the
            ' caller passed in.
            info.Init()
            status = 0
        Else
            req.m_Head.m_Cmd = CMD_SERVICEREQUEST
            ' Zero payload bytes: the request is just the 2-byte header.
            req.m_Head.m_Len = 0

            ' The reply goes directly into info and has no result byte, so only the interface
            ' status is checked.
            status = BA7N_Request(req, LEN_SERVICEREQUEST, info, LEN_SERVICEINFO)
        End If
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N モード設定
    ''' </summary>
    ''' <param name="mode">モード設定内容</param>
    ''' <returns>STATUS</returns>
    Public Function ModeSetting(mode As T_MODE) As Integer
        Dim status As Integer

        Dim resp As T_RESPONSE = New T_RESPONSE

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N モード書き込み")
        If clsGlobal.g_StandAlone = True Then
            status = 0
        Else
            mode.m_Head.m_Cmd = CMD_MODE
            mode.m_Head.m_Len = 1

            status = BA7N_Request(mode, LEN_MODE, resp, LEN_RESPONSE)
        End If
        If status = 0 Then
            If resp.m_Result <> RESULT_OK Then
                status = resp.m_Result
            End If
        End If
        ' A busy timeout is returned without a dialog; every other failure is shown.
        If (status <> 0) And (status <> IFERR_ERR_BUSYTIMEOUT) Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N サービス情報書き込み
    ''' </summary>
    ''' <param name="info">サービス情報内容</param>
    ''' <returns>STATUS</returns>
    Public Function ServiceInfoSetting(info As T_SERVICEINFO) As Integer
        Dim status As Integer

        Dim resp As T_RESPONSE = New T_RESPONSE

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N サービス情報書き込み")
        If clsGlobal.g_StandAlone = True Then
            status = 0
        Else
            info.m_Head.m_Cmd = CMD_SERVICEINFO
            ' 190 payload bytes after the header; every array in info must be sized, as it is in a
            ' frame read with ServiceInfoReq.
            info.m_Head.m_Len = LEN_SERVICEINFO - 2

            status = BA7N_Request(info, LEN_SERVICEINFO, resp, LEN_RESPONSE)
        End If
        If status = 0 Then
            If resp.m_Result <> RESULT_OK Then
                status = resp.m_Result
            End If
        End If
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' BA-7N アプリ情報書き込み
    ''' </summary>
    ''' <param name="app"></param>
    ''' <returns>STATUS</returns>
    Public Function AppInfoSetting(app As T_APPINFO) As Integer
        Dim status As Integer

        Dim resp As T_RESPONSE = New T_RESPONSE

        clsOpeLog.PutLog(clsOpeLog.LOGTYP.INF, "BA-7N アプリ情報書き込み")
        If clsGlobal.g_StandAlone = True Then
            status = 0
        Else
            app.m_Head.m_Cmd = CMD_APPINFO
            ' 10 payload bytes: the 2-byte version plus 8 reserved bytes.
            app.m_Head.m_Len = LEN_APPINFO - 2

            status = BA7N_Request(app, LEN_APPINFO, resp, LEN_RESPONSE)
        End If
        If status = 0 Then
            If resp.m_Result <> RESULT_OK Then
                status = resp.m_Result
            End If
        End If
        If status <> 0 Then
            Ba7nIfErrDlg(status)
        End If

        Return status

    End Function

    ''' <summary>
    ''' バイト配列の機器識別番号を文字列に変換する
    ''' </summary>
    ''' <param name="byArry"></param>
    ''' <returns></returns>
    Public Function SerialNoToString(byArry() As Byte) As String
        Dim str As String = ""
        Dim tmp As String = ""

        ' Walks from the last element to the first, so the byte at index 0 becomes the last
        ' character; a zero byte counts as the digit 0.
        For i As Integer = byArry.Length - 1 To 0 Step -1
            If byArry(i) = 0 Then
                tmp = "0"
            Else
                tmp = Convert.ToChar(byArry(i))
            End If

            ' Skips 0 characters, whether they come from 0x00 or 0x30 bytes, until the first other
            ' character; bytes 33 32 31 00 30 30 30 30 30 30 give 123, and 00 31 00 30 30 30 30 30
            ' 30 30 give 10, because the zero at index 0 comes after text has started.
            If str.Length > 0 Or tmp <> "0" Then
                str = str & tmp
            End If
        Next

        Return str

    End Function

    ''' <summary>
    ''' 書込み情報のシリアル番号をバイト配列に設定する
    ''' </summary>
    ''' <param name="strSerial">書込み情報リーダの機器識別番号。10桁で設定</param>
    ''' <param name="byArrySerial">バイト配列の機器識別番号。10バイトの配列で設定</param>
    Public Sub SerialNoToByteArry(strSerial As String, ByRef byArrySerial() As Byte)
        Dim tmp As String = ""

        'すべてデフォルト値"0"を設定
        For i As Integer = 0 To byArrySerial.Length - 1
            ' Every byte starts as 0x30, the character 0, which SerialNoToString drops as leading
            ' padding.
            byArrySerial(i) = &H30
        Next

        '10桁未満の場合は10バイト配列中に"0"埋め込み後、10バイト配列の右側から順に値を代入する
        If strSerial.Length > 0 Then
            ' Stores the string reversed, so its last character goes to index 0, and a 0 digit is
            ' stored as 0x00 rather than 0x30; a string longer than the array runs past its end
            ' and throws, and a character above code 255 makes Convert.ToByte throw.
            For i As Integer = 0 To strSerial.Length - 1
                tmp = strSerial.Substring(strSerial.Length - i - 1, 1)
                ' strSerialの右側から1文字抽出しバイト配列の左側に代入。抽出位置を左に1づつずらして代入を繰り返す
                If tmp = "0" Then
                    byArrySerial(i) = &H0
                Else
                    byArrySerial(i) = Convert.ToByte(CChar(tmp))
                End If
            Next
            ' 10バイト配列を右側から前に見て行って"0"以外が始まるインデックス＋1にNULL文字をセット
            For i As Integer = byArrySerial.Length - 1 To 0 Step -1
                If byArrySerial(i) <> &H30 Then
                    If i < byArrySerial.Length - 1 Then
                        byArrySerial(i + 1) = &H0
                    End If
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' BA-7N DLLエラーメッセージ取得
    ''' </summary>
    ''' <param name="lErr">BA-7N I/F エラーコード</param>
    Public Sub Ba7nIfErrDlg(lErr As Integer)
        ' 1024-byte buffer for the native message text, which is then decoded as code page 932 and
        ' cut at the first NUL.
        Dim msg_data(1023) As Byte
        Dim errmsg As String

        BA7N_DllErrMsg(lErr, msg_data)
        errmsg = clsCommon.ByteArryToStrNullTrim(msg_data)
        ' The modal dialog receives the numeric code in m_Code, and the form is disposed once it
        ' closes.
        Dim frmObj As New frmError
        frmObj.m_Code = lErr
        frmObj.ShowDialog()
        frmObj.Dispose()

    End Sub

End Class
End Namespace
