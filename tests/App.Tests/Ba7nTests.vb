Imports System.Windows.Forms

''' <summary>clsBa7nIf on the BA-7N stand-in (stubs/Ba7nUsb), and frmError.</summary>
Public Class Ba7nTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own interface object,
    ''' opened by the constructor.
    ''' </summary>
    Private ReadOnly ba As New clsBa7nIf

    Public Sub New()
        ProgramFolder.Prepare()
        clsGlobal.GlobalInit() : clsGlobal.g_ErrMng.ReadErrorCsv() ' what AppInit does, without its mutex
        ' IfOpen returns 0 on success, so every test starts with the interface open.
        Assert.Equal(0, ba.IfOpen())
    End Sub

    <Fact>
    Public Sub FuncSetting_IsReportedByGetStatus()
        Dim s As New clsBa7nIf.T_SETTING : s.Init()
        ' &H64 and &H201 read back as 100 and 513 in the decimal string expected below.
        s.m_Func3 = 3 : s.m_Func4 = &H64 : s.m_PaperSetting = &H201
        s.m_TotalCount = 12345 : s.m_MaleCount = 10000 : s.m_FemaleCount = 2345
        Assert.Equal(0, ba.FuncSetting(s))

        Dim st As New clsBa7nIf.T_STATUS : st.Init()
        Assert.Equal(0, ba.GetStatus(st))
        Assert.Equal("3,100,513,12345,10000,2345",
                     String.Join(",", st.m_Func3, st.m_Func4, st.m_PaperSetting, st.m_TotalCount, st.m_MaleCount, st.m_FemaleCount))
    End Sub

    <Fact>
    Public Sub ServiceInfoSetting_SerialNo_RoundTripsThroughServiceInfoReq()
        Dim info As New clsBa7nIf.T_SERVICEINFO : info.Init()
        ba.SerialNoToByteArry("1020300", info.m_SerialNo)
        Assert.Equal(0, ba.ServiceInfoSetting(info))

        Dim back As New clsBa7nIf.T_SERVICEINFO : back.Init()
        Assert.Equal(0, ba.ServiceInfoReq(back))
        Assert.Equal("1020300", ba.SerialNoToString(back.m_SerialNo))
    End Sub

    <Fact>
    Public Sub IfOpen_Failing_ReturnsItsCode_WithErrorDefText()
        ' The variable is set only around this one IfOpen call and cleared in Finally, so a failed
        ' assertion cannot leave later tests' constructors failing to open.
        Environment.SetEnvironmentVariable("BA7N_STUB_OPEN_FAIL", "0x11002")
        Try
            Assert.Equal(clsBa7nIf.IFERR_ERR_EP2_OPEN, ba.IfOpen())
        Finally
            Environment.SetEnvironmentVariable("BA7N_STUB_OPEN_FAIL", Nothing)
        End Try
        Dim msg As String = Nothing, desc As String = Nothing
        ' The message text comes from the error CSV the constructor read.
        Assert.True(clsGlobal.g_ErrMng.GetErrorMsg(clsBa7nIf.IFERR_ERR_EP2_OPEN, msg, desc))
        Assert.Equal("USB I/Fオープンエラー(EP2)", msg)
    End Sub

    <Fact>
    Public Sub GetStatus2_DeviceError_ShowsFrmError_WhoseLinkOffTurnsCooperationOff()
        AppGlobal.OpeLog = New OperationLog ' as Login's load sets it
        AppGlobal.Terminal.BA7NCooperation = True : AppGlobal.Terminal.RefreshSetting()
        Dim shown As String = Nothing, expected As String = Nothing
        clsGlobal.g_ErrMng.GetErrorMsg(&H3001, expected, Nothing)
        ' A timer in the dialogs' message loop reads frmError, presses 連係解除, then answers はい.
        Dim t As New Timer With {.Interval = 100}, ticks As Integer = 0
        AddHandler t.Tick,
            Sub()
                ' The MessageDialog is looked for first, so while both forms are visible the tick
                ' answers the question instead of reading frmError again.
                Dim q = Application.OpenForms.OfType(Of MessageDialog).FirstOrDefault(Function(f) f.Visible)
                Dim e = Application.OpenForms.OfType(Of frmError).FirstOrDefault(Function(f) f.Visible)
                ticks += 1
                If ticks > 50 Then ' never hang: close what is left after 5 s
                    q?.Close() : e?.Close()
                ElseIf q IsNot Nothing Then
                    shown &= " asked"
                    DirectCast(q.Controls.Find("ButtonOK", True)(0), Button).PerformClick()
                ElseIf e IsNot Nothing AndAlso shown Is Nothing Then
                    shown = e.Controls("lblCode").Text & " " & e.Controls("lblMsg").Text
                    ' BeginInvoke queues the click so it runs after this Tick handler returns, not
                    ' inside it.
                    e.BeginInvoke(New Action(AddressOf DirectCast(e.Controls("Button1"), Button).PerformClick))
                End If
            End Sub
        Environment.SetEnvironmentVariable("BA7N_STUB_DEVICE_ERROR", "0x3001")
        t.Start()
        Try
            Dim st As New clsBa7nIf.T_STATUS : st.Init()
            ' The dialogs run inside GetStatus2, which still returns 0 once the device error has
            ' been shown and answered.
            Assert.Equal(0, ba.GetStatus2(st))
        Finally
            t.Stop()
            Environment.SetEnvironmentVariable("BA7N_STUB_DEVICE_ERROR", Nothing)
        End Try
        ' Each answered question appends one " asked", so this checks frmError's code and message
        ' and that exactly one question was asked.
        Assert.Equal("3001 " & expected & " asked", shown)
        ' Cooperation was switched on above, so it can only be off here if the confirmed link-off
        ' turned it off.
        Assert.False(AppGlobal.Terminal.BA7NCooperation)
    End Sub
End Class
