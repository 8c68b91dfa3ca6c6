Imports System.Windows.Forms

''' <summary>AcceptCalendar opened by a double-click in a ControlBasisTextboxDate.</summary>
Public Class CalendarTests

    ''' <summary>Reaches the text box's own double-click handler.</summary>
    Private Class DateBox
        Inherits ControlBasisTextboxDate
        Public Sub DoubleClickIt()
            OnDoubleClick(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub DoubleClick_ChosenDate_IsWrittenInJapaneseFormat()
        ProgramFolder.Prepare()
        Using sql As New StandIn(), host As New FormBasis, t As New Timer With {.Interval = 100}
            StandIn.ResetAppGlobal()
            ' The era table, as Login loads it.
            AppGlobal.DB.CreatConnection(0)
            AppGlobal.Format.GetFormatData(AppGlobal.DB)
            Dim box As New DateBox
            host.Controls.Add(box)
            host.Show()
            Application.DoEvents()
            ' The calendar is modal: a timer in its message loop picks a date and presses Set.
            AddHandler t.Tick, Sub()
                                   Dim cal = Application.OpenForms.OfType(Of AcceptCalendar).FirstOrDefault(Function(f) f.Visible)
                                   If cal Is Nothing Then Return
                                   t.Stop()
                                   DirectCast(cal.Controls.Find("Calender", True)(0), MonthCalendar).SetDate(New Date(2020, 5, 6))
                                   DirectCast(cal.Controls.Find("BtnSet", True)(0), Button).PerformClick()
                               End Sub
            t.Start()
            box.DoubleClickIt()
            Assert.Equal("令和2年5月6日", box.Text)
            StandIn.ResetAppGlobal()
        End Using
    End Sub
End Class
