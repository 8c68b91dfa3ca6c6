Imports System.Windows.Forms
Imports Xunit.Abstractions
Imports Xunit.Sdk

''' <summary>
''' The five link-data imports through their screens' 取込 button on the SQL Server stand-in, in the
''' order the data depends on (選挙 → 投票区 → 投票所 → 名簿 → 投票): good rows land in the target
''' tables, a bad value is logged with its column in the run log, and a missing required value stops
''' the import before registration.
''' </summary>
<TestCaseOrderer("App.Tests.ImportTests+ByName", "App.Tests")>
Public Class ImportTests
    Implements IClassFixture(Of ImportTests.Server)

    ''' <summary>One stand-in for the class, so each feed finds the rows the earlier feeds imported.</summary>
    Public NotInheritable Class Server
        Implements IDisposable
        ''' <summary>
        ''' xUnit creates this fixture once for the class and disposes it after the last test, so
        ''' the database outlives each test instance.
        ''' </summary>
        Friend ReadOnly Sql As New StandIn()
        Public Sub Dispose() Implements IDisposable.Dispose
            Sql.Dispose()
        End Sub
    End Class

    Public NotInheritable Class ByName
        Implements ITestCaseOrderer
        ''' <summary>
        ''' Ordering by method name runs Import1 to Import5 in numeric order, which the data needs:
        ''' a later feed looks up rows an earlier one imported.
        ''' </summary>
        Public Function OrderTestCases(Of T As ITestCase)(cases As IEnumerable(Of T)) As IEnumerable(Of T) Implements ITestCaseOrderer.OrderTestCases
            Return cases.OrderBy(Function(c) c.TestMethod.Method.Name)
        End Function
    End Class

    Private ReadOnly logDir As String

    Public Sub New(server As Server)
        ProgramFolder.Prepare()
        StandIn.PointConfig(server.Sql.ConnectionString) ' another class's stand-in may have run since
        StandIn.ResetAppGlobal()
        AppGlobal.DB.CreatConnection(0)
        logDir = Path.Combine(server.Sql.Folder, "log") ' not made here: the import creates it
        AppGlobal.System.ErrorLogDirPath = logDir : AppGlobal.System.RefreshSetting()
    End Sub

    ''' <summary>Writes csv (line 1 is the header the import skips), presses 取込 on the screen, answers
    ''' every dialog with OK and returns the last one's text.</summary>
    Private Function Import(screen As F3ImportBase, csv As String) As String
        ' Clearing the log folder first leaves RunLog exactly one run log to find; Single would
        ' throw on none or several.
        If Directory.Exists(logDir) Then Directory.Delete(logDir, True)
        Dim csvPath As String = Path.Combine(Path.GetDirectoryName(logDir), "feed.csv")
        ' The first line is a header the import skips; lines are joined with vbLf and written as
        ' UTF-8 without a byte order mark.
        File.WriteAllText(csvPath, "見出し" & vbLf & csv, New UTF8Encoding(False))
        Dim said As String = Nothing, ticks As Integer = 0
        Dim t As New Timer With {.Interval = 100}
        ' The timer records the text of each visible dialog and presses OK. Once the last text is
        ' not the confirmation question, the import has finished and the screen is closed; 600
        ' ticks of 100 ms stop it after 60 s regardless.
        AddHandler t.Tick, Sub()
                               ticks += 1
                               Dim q = Application.OpenForms.OfType(Of MessageDialog).FirstOrDefault(Function(f) f.Visible)
                               If q IsNot Nothing Then
                                   said = q.MessageText
                                   DirectCast(q.Controls.Find("ButtonOK", True)(0), Button).PerformClick()
                               ElseIf (said IsNot Nothing AndAlso Not said.EndsWith("実行してよろしいですか？")) OrElse ticks > 600 Then
                                   screen.Close()
                               End If
                           End Sub
        AddHandler screen.Shown, Sub()
                                     screen.Controls.Find("txtデータファイル", True)(0).Text = csvPath
                                     ' The click is queued with BeginInvoke so it runs once the
                                     ' Shown handler has returned, inside the dialog's own message
                                     ' loop.
                                     screen.BeginInvoke(New Action(AddressOf DirectCast(screen.Controls.Find("cmdImport", True)(0), Button).PerformClick))
                                 End Sub
        t.Start()
        ' ShowDialog blocks until the timer closes the screen.
        screen.ShowDialog()
        t.Stop()
        ' Nothing when no dialog appeared before the screen closed.
        Return said
    End Function

    Private Function RunLog() As String
        Return File.ReadAllText(Directory.GetFiles(logDir, "取込2*.log").Single())
    End Function

    Private Shared Function Rows(sql As String) As String
        ' Dates are written as yyyy/MM/dd so the expected strings do not depend on culture; a
        ' DBNull becomes an empty string, which is why the expectations contain runs of commas.
        ' Columns are joined by "," and rows by ";".
        Return String.Join(";", AppGlobal.DB.GetDataTable(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy/MM/dd"), v.ToString)))))
    End Function

    ''' <summary>The run log names the bad value's column, and flags that many columns in all.</summary>
    Private Sub AssertLogged(column As Integer, name As String, value As String, message As String, Optional columns As Integer = 1)
        Dim log As String = RunLog()
        ' Each flagged value is one tab-separated log entry: the column number after 列:, the
        ' column name, the value in データ「」 and the message in エラー内容「」.
        Assert.Contains(vbTab & "列:" & column & vbTab & name & vbTab & "データ「" & value & "」" & vbTab & "エラー内容「" & message & "」", log)
        ' Splitting on the tab before 列: gives one piece more than there are entries, so two
        ' flagged columns give 3 pieces and a count of 2.
        Assert.Equal(columns, Split(log, vbTab & "列:").Length - 1)
    End Sub

    ''' <summary>A CSV with a missing required value: the screen says so and the target rows stay as they were.</summary>
    Private Sub AssertStops(screen As F3ImportBase, csv As String, query As String)
        Dim before As String = Rows(query)
        Assert.Equal("必須項目が未設定または不正のデータが1件あります。", Import(screen, csv))
        ' Comparing the same query before and after shows the stopped import changed none of the
        ' target rows.
        Assert.Equal(before, Rows(query))
    End Sub

    <Fact>
    Public Sub Import1_選挙()
        Const q As String = "SELECT ID, 執行日, 選挙正式名称, 登録基準日 FROM 選挙情報 ORDER BY ID"
        Assert.Equal("データ取り込み完了", Import(New F3Import選挙,
            "131016,E2025001,1,千代田区長選挙,401,2025/06/29,2025/07/06,2025/06/28,2025/06/28,,2025/06/30,2025/06/30,2025/07/05,2025/07/02,,2025/06/30,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,E2025002,1,千代田区議会議員選挙,402,2025/06/29,2025/07/06,2025/06/28,2025/06/28,,2025/06/30,2025/06/30,2025/07/05,2025/07/02,,2025/06/30,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,E2025003,1,補欠選挙,401,2025/06/29,2025/07/06,2025/02/30,,,,,,,,,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,E2025004,1,再選挙,401,2025/06/31,2025/07/06,2025/06/28,,,,,,,,,,0,OP01,2025/06/01,09:00:00"))
        ' Rows with a bad date are still imported: row 3's invalid 2025/02/30 is stored as
        ' 1800/01/02, and row 4, whose bad value is in an unqueried column, keeps its other
        ' values.
        Assert.Equal("1,2025/07/06,千代田区長選挙,2025/06/28;2,2025/07/06,千代田区議会議員選挙,2025/06/28;3,2025/07/06,補欠選挙,1800/01/02;4,2025/07/06,再選挙,2025/06/28", Rows(q))
        AssertLogged(8, "名簿登録基準日", "2025/02/30", "指定された日付形式と異なる日付データです。", 2)
        AssertLogged(6, "公示告示日", "2025/06/31", "指定された日付形式と異なる日付データです。", 2)
        ' The second field, the election code, is empty here.
        AssertStops(New F3Import選挙, "131016,,1,補欠選挙,401,,2025/07/06,,,,,,,,,,,0,OP01,2025/06/01,09:00:00", q)
    End Sub

    <Fact>
    Public Sub Import2_投票区()
        Const q As String = "SELECT 投票区コード, 投票区名, 開票区コード FROM 投票区情報 ORDER BY 投票区コード"
        Assert.Equal("データ取り込み完了", Import(New F3Import投票区,
            "131016,01,1,,1,第一投票区,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,02,1,,1,第二投票区,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,03,1,,1,第三投票区（旧千代田小学校区）,0,OP01,2025/06/01,09:00:00"))
        ' The over-long name of row 3 is logged below, but the row is still stored with the whole
        ' name.
        Assert.Equal("01,第一投票区,01;02,第二投票区,01;03,第三投票区（旧千代田小学校区）,01", Rows(q))
        AssertLogged(6, "投票区名", "第三投票区（旧千代田小学校区）", "桁数が多すぎます。")
        AssertStops(New F3Import投票区, "131016,,1,,1,第四投票区,0,OP01,2025/06/01,09:00:00", q)
    End Sub

    <Fact>
    Public Sub Import3_投票所()
        ' 投票所 fields update the 投票区情報 rows Import2 created; 開設時間帯 joins the two time fields with
        ' ～, as in 07:00～20:00.
        Const q As String = "SELECT 投票区コード, 投票所名, 開設時間帯, 電話番号, 指定投票区 FROM 投票区情報 ORDER BY 投票区コード"
        Assert.Equal("データ取り込み完了", Import(New F3Import投票所,
            "131016,01,001,1,,千代田小学校,0,0,131016,0001001,東京都,千代田区,千代田,1-1,,0312345678,,,07:00,20:00,0,0,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,02,002,1,,丸の内区民会館,0,0,131016,0002001,東京都,千代田区,丸の内一丁目,2-3,,0312345679,,,07:00,20:00,1,0,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,03,003,1,,旧千代田小学校,0,0,131016,0003001,東京都,千代田区," & New String("町"c, 200) & ",3-1,,0312345670,,,07:00,18:00,0,0,,0,OP01,2025/06/01,09:00:00"))
        Assert.Equal("01,千代田小学校,07:00～20:00,0312345678,0;02,丸の内区民会館,07:00～20:00,0312345679,1;03,旧千代田小学校,07:00～18:00,0312345670,0", Rows(q))
        AssertLogged(13, "投票所住所_町字", New String("町"c, 200), "桁数が多すぎます。", 2)
        ' The 投票区 code, the second field, is empty here.
        AssertStops(New F3Import投票所, "131016,,009,1,,名無し,0,0,131016,0001001,東京都,千代田区,千代田,1-1,,0312345678,,,07:00,20:00,0,0,,0,OP01,2025/06/01,09:00:00", q)
    End Sub

    <Fact>
    Public Sub Import4_名簿()
        Const q As String = "SELECT 個人番号, 名簿区分, 執行日, 投票区コード, 簿冊番号, 頁番号, 行番号, 漢字氏名, 登録日 FROM 選挙人台帳 ORDER BY 行番号"
        Assert.Equal("データ取り込み完了", Import(New F3Import名簿,
            "131016,1,01,1,1,1,2025/07/06,1,,E2025001,100000000000001,000010010000101,01,,千代田 太郎,千代田,太郎,チヨダ タロウ,チヨダ,タロウ,1,男,,1980/04/01,,,131016,0001001,東京都,千代田区,千代田,1-1,,,,1000001,2020/04/01,,,,,,,,,,,,,,,,,,,,,,,,,,,,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,1,01,1,1,2,2025/07/06,1,,E2025001,100000000000002,000010010000102,01,,千代田 花子,千代田,花子,チヨダ ハナコ,チヨダ,ハナコ,2,女,,1985/10/15,,,131016,0001001,東京都,千代田区,千代田,1-2,,千代田ハイツ101,,1000001,2020/04/01,2024/10/01,,,2024/10/01,11,,,,,,,,,,,,,,,,,,,,,,,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,1,01,1,1,3,2025/07/06,1,,E2025001,100000000000003,000010010000103,01,,千代田 一郎,千代田,一郎,チヨダ イチロウ,チヨダ,イチロウ,1,男,,1990/01/01,,,131016,0001001,東京都,千代田区,千代田,1-3,,,,1000001,2020/04/31,,,,,,,,,,,,,,,,,,,,,,,,,,,,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,1,09,1,1,4,2025/07/06,1,,E2025001,100000000000004,000010010000104,01,,千代田 四郎,千代田,四郎,チヨダ シロウ,チヨダ,シロウ,1,男,,1990/01/01,,,131016,0001001,東京都,千代田区,千代田,1-4,,,,1000001,2020/04/01,,,,,,,,,,,,,,,,,,,,,,,,,,,,,0,OP01,2025/06/01,09:00:00"))
        ' 登録日 comes back as a yyyyMMdd number, and row 3's invalid 2020/04/31 as -2; row 4 is
        ' stored with its unregistered 投票区コード 09.
        Assert.Equal("100000000000001,0,2025/07/06,01,1,1,1,千代田 太郎,20200401;100000000000002,0,2025/07/06,01,1,1,2,千代田 花子,20200401;100000000000003,0,2025/07/06,01,1,1,3,千代田 一郎,-2;100000000000004,0,2025/07/06,09,1,1,4,千代田 四郎,20200401", Rows(q))
        AssertLogged(37, "登録日", "2020/04/31", "指定された日付形式と異なる日付データです。", 2)
        AssertLogged(3, "投票区コード", "09", "マスタに未登録のデータです。", 2)
        ' The 個人番号 field, the eleventh, is empty here.
        AssertStops(New F3Import名簿, "131016,1,01,1,1,4,2025/07/06,1,,E2025001,,000010010000104,01,,千代田 次郎,千代田,次郎,チヨダ ジロウ,チヨダ,ジロウ,1,男,,1990/01/01,,,131016,0001001,東京都,千代田区,千代田,1-4,,,,1000001,2020/04/01,,,,,,,,,,,,,,,,,,,,,,,,,,,,,0,OP01,2025/06/01,09:00:00", q)
    End Sub

    <Fact>
    Public Sub Import5_投票()
        Const q As String = "SELECT 個人番号, 執行日, 選挙ID, 投票状態, 投票日, 投票場所, 不在請求日, 不在交付日 FROM 投票情報 ORDER BY 個人番号"
        Assert.Equal("データ取り込み完了", Import(New F3Import投票,
            "131016,1,01,1,1,1,2025/07/06,E2025001,1,,,05,001,,,,,,2025/07/01,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,1,01,1,1,2,2025/07/06,E2025001,1,,,01,001,2025/06/30,1,2025/07/01,0,,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,1,01,1,1,3,2025/07/06,E2025001,1,,,01,001,2025/06/30,1,2025/07/32,0,,,0,OP01,2025/06/01,09:00:00" & vbLf &
            "131016,1,09,1,1,4,2025/07/06,E2025001,1,,,99,001,,,,,,2025/07/01,0,OP01,2025/06/01,09:00:00"))
        ' Row 3's invalid 交付日 is stored as 1800/01/02; row 4, with the unregistered 投票状態 99, keeps
        ' only its 個人番号, 執行日 and 選挙ID.
        Assert.Equal("100000000000001,2025/07/06,1,5,2025/07/01,001,,;100000000000002,2025/07/06,1,1,,,2025/06/30,2025/07/01;100000000000003,2025/07/06,1,1,,,2025/06/30,1800/01/02;100000000000004,2025/07/06,1,,,,,", Rows(q))
        AssertLogged(16, "不在者投票_交付日", "2025/07/32", "指定された日付形式と異なる日付データです。", 2)
        AssertLogged(12, "投票状態", "99", "マスタに未登録のデータです。", 2)
        ' The sixth field is empty here; the four rows above leave it filled.
        AssertStops(New F3Import投票, "131016,1,01,1,1,,2025/07/06,E2025001,1,,,05,001,,,,,,2025/07/01,0,OP01,2025/06/01,09:00:00", q)
    End Sub
End Class
