' Drives Form1 as the user does, against the hamlog database that src/hamlog.sql makes.
' Tests run in name order: Job8 presses 終了, whose Application.Exit leaves no form working after it.
<TestCaseOrderer("HamLog.Tests.ByName", "HamLog.Tests")>
Public Class Form1Tests
    ''' <summary>
    ''' Imported overwrites this file before every import, so each test starts from lines it chose.
    ''' </summary>
    Private Const LogPath As String = "C:/Users/hamuser/AppData/Local/WSJT-X/ALL.TXT"
    ''' <summary>
    ''' Of these ten lines, the first names no N0CALL; Job2 expects it unstored, so the other nine
    ''' become ids 1 to 9 in order.
    ''' </summary>
    Private Shared ReadOnly Log As String() = {
        "230501_115900    14.074 Rx FT8    -15  0.2 1200 CQ JA1ABC PM95",
        "230501_115930     7.074 Tx FT8      0  0.0 1000 CQ N0CALL PM85",
        "230501_120000     7.074 Rx FT8     -7  0.1 1000 N0CALL K1XYZ -07",
        "230501_120015     7.074 Rx FT8     -6  0.1 1000 N0CALL K1XYZ RR73",
        "230501_120030     7.074 Tx FT8      0  0.0 1000 K1XYZ N0CALL 73",
        "230501_120100    14.074 Tx FT8      0  0.0 1500 JA1ABC N0CALL",
        "230501_120115    14.074 Rx FT8    -12  0.2 1200 N0CALL JA1ABC -12",
        "230501_120130    14.074 Tx FT8      0  0.0 1500 JA1ABC N0CALL R-08",
        "230501_120145    14.074 Tx FT8      0  0.0 1500 JA1ABC N0CALL 73",
        "230501_120200    14.074 Rx FT8     -3  0.2 1200 N0CALL JA1ABC -03"}

    ' Presses the button and closes each message box that it shows; returns how many it showed.
    Private Shared Function Press(form As Form1, button As Button) As Integer
        Dim boxes As Integer = 0
        ' A Windows Forms timer ticks on the UI thread, so it fires only while a modal box pumps
        ' messages during PerformClick; a click that shows no box returns 0.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ' ToList copies the forms first, because closing one
                                       ' changes OpenForms while it is enumerated.
                                       For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot form).ToList()
                                           box.Close()
                                           boxes += 1
                                       Next
                                   End Sub
            timer.Start()
            button.PerformClick()
        End Using
        Return boxes
    End Function

    ' A shown Form1 after Log読込 of the given lines.
    Private Shared Function Imported(lines As String()) As Form1
        ' No-op if the folder exists; on a fresh machine WriteAllLines would fail without it.
        Directory.CreateDirectory(Path.GetDirectoryName(LogPath))
        File.WriteAllLines(LogPath, lines)
        Dim form As New Form1
        form.Show()
        Assert.Equal(1, Press(form, form.Button4))
        Return form
    End Function

    Private Shared Function Column(form As Form1, index As Integer) As String()
        Return form.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(index).Value)).ToArray()
    End Function

    Private Shared Function Headers(form As Form1) As String
        Return String.Join(" ", form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
    End Function

    Private Shared Function Rows(sql As String) As String()
        ' Uses Module1's connection, so a Form1 must already be shown; DBNull fields join as empty
        ' text, giving "-07|" for a missing act2.
        Return sql_result_return(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    Private Shared Function Connection() As MySql.Data.MySqlClient.MySqlConnection
        ' conn is Private in the module, so it is read by reflection; GetValue takes Nothing
        ' because module fields are Shared.
        Return GetType(Module1).GetField("conn", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub Job1_Start_OpensTheConnection()
        Using form As New Form1
            form.Show()
            Assert.True(MySqlOpen)
            Assert.Equal(ConnectionState.Open, Connection().State)
        End Using
    End Sub

    <Fact>
    Public Sub Job2_LogImport_StoresTheOwnLinesAndReplacesTheLastImport()
        Using form = Imported(Log)
            ' A second import of the same file must still give ids 1 to 9, showing the table is
            ' replaced rather than appended to.
            Assert.Equal(1, Press(form, form.Button4))
            Dim utc As New DateTime(2023, 5, 1, 12, 0, 0, DateTimeKind.Utc)
            Dim stored = Rows("SELECT * FROM `hamlog` ORDER BY `id`")
            ' stored(1) is id 2, the third log line; its UTC timestamp is expected as local time
            ' in the current culture's format, so the test follows the machine's zone and culture.
            Assert.Equal("2|" & utc.ToLocalTime().ToString() & "|7.074|Rx|FT8|-7|0.1|1000|N0CALL|K1XYZ|-07||K1XYZ", stored(1))
            Assert.Equal({"1|N0CALL", "2|K1XYZ", "3|K1XYZ", "4|K1XYZ", "5|JA1ABC", "6|JA1ABC", "7|JA1ABC", "8|JA1ABC", "9|JA1ABC"},
                         Rows("SELECT `id`, `call_sign` FROM `hamlog` ORDER BY `id`"))
        End Using
    End Sub

    <Fact>
    Public Sub Job2_LogImport_Errors_NonNumericFieldStopsLongerLineKeepsElevenFieldsShorterLineLeavesAct2Empty()
        Using form = Imported({"230501_115930     7.074 Tx FT8      0  0.0 1000 CQ DX N0CALL PM85",
                               "230501_115945     7.074 Rx FT8     -6  0.1 1000 N0CALL K1XYZ R 2A EMA",
                               "230501_120000     7.074 Rx FT8     -7  0.1 1000 N0CALL K1XYZ -07"})
            ' The 11-field line keeps N0CALL and PM85 as act1 and act2; the 12-field line keeps R
            ' and 2A and drops EMA; the 10-field line leaves act2 empty.
            Assert.Equal({"N0CALL|PM85", "R|2A", "-07|"}, Rows("SELECT `act1`, `act2` FROM `hamlog` ORDER BY `id`"))
            File.WriteAllLines(LogPath, {Log(2), Log(3).Replace("-6 ", "x6 ")})
            ' The exception passes straight out of PerformClick, and Press's Using still disposes
            ' the timer.
            Assert.Throws(Of FormatException)(Sub() Press(form, form.Button4))
            ' Only the good line read before the bad one remains, restarting at id 1, so the table
            ' is emptied before rows are inserted.
            Assert.Equal({"1|K1XYZ"}, Rows("SELECT `id`, `call_sign` FROM `hamlog`"))
        End Using
    End Sub

    <Fact>
    Public Sub Job3_All_ListsEveryRowByIdUnderTheHeaders()
        Using form = Imported(Log)
            Press(form, form.Button1)
            Assert.Equal("No 日付 周波数 TxRx Ft8 db dt Freq Call De Act1 Act2 CallSign", Headers(form))
            Assert.Equal({"1", "2", "3", "4", "5", "6", "7", "8", "9"}, Column(form, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Job4_73_ListsExact73ByPartner()
        Using form = Imported(Log)
            Press(form, form.Button1)
            Press(form, form.Button2)
            ' Only lines ending in exactly 73 count: ids 4 and 8, not id 3's RR73; JA1ABC sorts
            ' before K1XYZ.
            Assert.Equal({"8", "4"}, Column(form, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Job5_Search_FindsCallsEndingInTheTypedText()
        Using form = Imported(Log)
            ' Lower case still finds K1XYZ, so the match is expected to ignore case; empty text
            ' lists all nine rows.
            form.TextBox1.Text = "1xyz"
            Press(form, form.Button3)
            Assert.Equal({"2", "3", "4"}, Column(form, 0))
            form.TextBox1.Text = ""
            Press(form, form.Button3)
            Assert.Equal(9, Column(form, 0).Length)
        End Using
    End Sub

    <Fact>
    Public Sub Job6_CallCellClick_ListsThatPartner()
        Using form = Imported(Log)
            Press(form, form.Button1)
            ' OnCellContentClick is Protected, so it is invoked by reflection to raise
            ' CellContentClick as a real click would.
            Dim click = Sub(col As Integer, row As Integer) GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.DataGridView1, {New DataGridViewCellEventArgs(col, row)})
            ' Column 10 is Act1; clicking outside the Call column leaves all nine rows.
            click(10, 6)
            Assert.Equal(9, Column(form, 0).Length)
            ' Row 5 is id 6, whose Call is N0CALL but whose CallSign is JA1ABC; ids 5 to 9 are
            ' every JA1ABC row.
            click(8, 5)
            Assert.Equal({"5", "6", "7", "8", "9"}, Column(form, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Job7_Card_OneRowPerPartnerWithTheReportsBeforeIts73()
        Using form = Imported(Log)
            Press(form, form.Button1)
            Assert.Equal(1, Press(form, form.Button5))
            Assert.Equal("No CallSign 日付 周波数 RxDB TxDB FT8 備考", Headers(form))
            Assert.Equal({"JA1ABC", "K1XYZ"}, Column(form, 1))
            ' JA1ABC: received -12 and sent R-08, so -8; the -03 after its 73 is ignored. K1XYZ:
            ' received -07, sent no report before 73, so TxDb is 0.
            Assert.Equal({"JA1ABC|-12|-8", "K1XYZ|-7|0"}, Rows("SELECT `CallSign`, `RxDb`, `TxDb` FROM `hamlog2` ORDER BY `id`"))
        End Using
    End Sub

    <Fact>
    Public Sub Job8_Close_ClosesTheConnectionAndTheForm()
        Dim form As New Form1
        form.Show()
        Press(form, form.ButtonClose)
        Assert.False(MySqlOpen)
        Assert.Equal(ConnectionState.Closed, Connection().State)
        Assert.True(form.IsDisposed)
    End Sub
End Class

Public Class ByName
    Implements Xunit.Sdk.ITestCaseOrderer

    Public Function OrderTestCases(Of T As Xunit.Abstractions.ITestCase)(testCases As IEnumerable(Of T)) As IEnumerable(Of T) Implements Xunit.Sdk.ITestCaseOrderer.OrderTestCases
        ' Sorting by name keeps Job1 to Job8 in order, and Errors runs before Stores in Job2; a
        ' Job10 would sort between Job1 and Job2.
        Return testCases.OrderBy(Function(c) c.TestMethod.Method.Name)
    End Function
End Class
