' Imports a space-separated text log into the MySQL table hamlog, then shows query results in
' DataGridView1. TextFileRead keeps the lines containing N0CALL and splits each into eleven fields
' held in the form's public p fields. SaveSql then reads those same fields to build one INSERT, so
' each call must come right after its line's fields are set. GetSql picks one of four SELECTs,
' binds the result to the grid and lets SetGridView label it. Button5 rebuilds hamlog2 with one
' summary row per call sign that reached 73, built by SaveCardLog.
Imports System.IO
Imports MySql.Data.MySqlClient

Public Class Form1
    ''' <summary>
    ''' The p fields hold the log line or hamlog row being processed right now. TextFileRead and
    ''' SaveCardLog overwrite them for each row, and SaveSql and the hamlog2 insert read them, so
    ''' their values only mean something between those steps.
    ''' </summary>
    Public pLogDate As String
    Public pBand As Single
    Public pTxRx As String
    Public pFt8 As String
    Public pDb As Single
    Public pDt As Single
    Public pFreq As Integer
    Public pCall As String
    Public pFrom As String
    Public pAct1 As String
    Public pAct2 As String
    Public pCallSign As String
    ''' <summary>
    ''' Set by a Call or De cell click and read only by GetSql mode 4.
    ''' </summary>
    Public pSearch As String
    ''' <summary>
    ''' Reset to 0 for each call sign in SaveCardLog. A value still 0 afterwards means no matching
    ''' report row was found before the 73 row.
    ''' </summary>
    Public pRxDb As Single
    Public pTxDb As Single
    Public pID As Integer

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'MySQLへ接続 ----------------------------------
        If MySqlOpen = False Then
            sql_st()
            MySqlOpen = True
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Cursor.Current = Cursors.WaitCursor
        ' Emptying hamlog first means re-importing the whole file does not duplicate rows, and ids
        ' restart at 1 to match TextFileRead's counter.
        Dim sql As String = "TRUNCATE `hamlog`"
        sql_result_no(sql)
        TextFileRead()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        If MySqlOpen = True Then
            sql_cl()
            MySqlOpen = False
        End If
        Me.Close()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string, so the quoted SQL literal is '' rather than the
    ''' concatenation failing. Other strings pass through MySqlHelper.EscapeString, which escapes
    ''' quote characters.
    ''' </summary>
    Private Function SqlEscape(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return MySqlHelper.EscapeString(s)
    End Function

    Public Sub TextFileRead()
        Dim buff As String = ""
        Dim csv_line As New ArrayList()
        Dim csv_cell(10) As String
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim id As Integer = 0
        Dim sdata() As String

        Dim log_path As String = "C:\Users\hamuser\AppData\Local\WSJT-X\ALL.TXT"

        ' The whole file is read as Shift_JIS and filtered in memory before any parsing. Only
        ' lines containing N0CALL are kept.
        Using sr As New StreamReader(log_path, System.Text.Encoding.GetEncoding("Shift_JIS"))
            buff = sr.ReadLine()
            Do While Not buff Is Nothing
                If buff.Contains("N0CALL") Then
                    Call csv_line.Add(buff)
                End If
                buff = sr.ReadLine()

            Loop
        End Using
        '----------------------------------------------------
        ' Col1      Col2    Col3    Col4    Col5    Col6    Col7   Col8   Col9    Col10    Col11
        'YYMMDD_hhmmss  Band    Rx/Tx   ft8     DB     dt     Freq   JCall   CallFrom   1act    2act

        i = 0
        j = 0
        id = 0

        For i = 0 To csv_line.Count - 1
            If csv_line(i).Contains("N0CALL") Then
                j = 0
                ' ReDim gives a fresh array for each line, so a line with fewer than eleven fields
                ' leaves Nothing in the trailing cells instead of the previous line's values.
                ReDim csv_cell(10)
                ' Splitting on one space gives empty strings wherever spaces repeat. The Length
                ' check skips them, so "a  b" yields the pieces a, "", b but fills only cells 0
                ' and 1.
                sdata = csv_line(i).ToString.Split(" ")
                For k As Integer = 0 To sdata.Count - 1
                    If sdata(k).Length > 0 And j < csv_cell.Length Then
                        ' csv_cell holds 11 fields; fields after the 11th are not stored.
                        csv_cell(j) = sdata(k)
                        j = j + 1
                    End If
                Next


                pLogDate = csv_cell(0)
                ' Parse throws on a missing or non-numeric field. That stops the import at that
                ' line, and rows already inserted stay in hamlog.
                pBand = Single.Parse(csv_cell(1))
                pTxRx = csv_cell(2)
                pFt8 = csv_cell(3)
                pDb = Single.Parse(csv_cell(4))
                pDt = Single.Parse(csv_cell(5))
                pFreq = Integer.Parse(csv_cell(6))
                pCall = csv_cell(7)
                pFrom = csv_cell(8)
                pAct1 = csv_cell(9)
                pAct2 = csv_cell(10)
                ' id counts the saved lines from 1 and becomes the row number passed to SaveSql.
                id = id + 1
                '-------保存-----
                SaveSql(id)
                '--------------
            End If
        Next
        ' Shown once, after every kept line has been inserted.
        MsgBox("DB保存完了")

    End Sub

    ''' <summary>
    ''' Indexes columns 0 to 12, which matches the thirteen hamlog columns named in SaveSql's
    ''' INSERT. The grid must already be bound to such a table.
    ''' </summary>
    Public Sub SetGridView(ByRef RowsCount As Integer)
        '-------------------------------------------------------------
        ' グリッドビューの形式はここで設定する
        ' RowsCount 表示データ数
        '-------------------------------------------------------------
        Dim font As New Font("HG丸ｺﾞｼｯｸM-PRO", 12)


        '-----------------------------
        ' row header 設定
        ' grid font 設定
        Me.DataGridView1.AllowUserToResizeColumns = True
        Me.DataGridView1.AutoSizeColumnsMode = _
            DataGridViewAutoSizeColumnsMode.DisplayedCells

        Me.DataGridView1.Font = font                'グリッドの　font設定

        Me.DataGridView1.Columns(0).HeaderText = "No"
        Me.DataGridView1.Columns(1).HeaderText = "日付"
        Me.DataGridView1.Columns(2).HeaderText = "周波数"
        Me.DataGridView1.Columns(3).HeaderText = "TxRx"
        Me.DataGridView1.Columns(4).HeaderText = "Ft8"
        Me.DataGridView1.Columns(5).HeaderText = "db"
        Me.DataGridView1.Columns(6).HeaderText = "dt"
        Me.DataGridView1.Columns(7).HeaderText = "Freq"
        Me.DataGridView1.Columns(8).HeaderText = "Call"
        Me.DataGridView1.Columns(9).HeaderText = "De"
        Me.DataGridView1.Columns(10).HeaderText = "Act1"
        Me.DataGridView1.Columns(11).HeaderText = "Act2"
        Me.DataGridView1.Columns(12).HeaderText = "CallSign"

        'ヘッダーの View Style 設定
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.ColumnHeadersDefaultCellStyle.BackColor = Color.Beige

        ' Highlights the De and Act1 headers.
        Me.DataGridView1.Columns(9).HeaderCell.Style.BackColor = Color.LightPink
        Me.DataGridView1.Columns(10).HeaderCell.Style.BackColor = Color.LightPink

        Me.DataGridView1.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        Me.DataGridView1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single

        Me.DataGridView1.TopLeftHeaderCell.Value = "操作"

        Me.DataGridView1.AlternatingRowsDefaultCellStyle.BackColor = Color.Honeydew
        Me.DataGridView1.RowHeadersVisible = True

    End Sub

    Public Sub SaveSql(ByRef id As Integer)
        '-----------------------------------------------
        ' ログ1行を hamlog テーブルに保存する
        '-----------------------------------------------
        Dim buff As String
        Dim parse As String()
        Dim sql As String
        Dim CallSign As String


        ' Rebuilds YYMMDD_hhmmss as YY-MM-DD hh:mm:ss for DateTime.Parse. The date part is
        ' parse(0) and the time part is parse(1), so the value must contain an underscore.
        parse = Microsoft.VisualBasic.Split(pLogDate, "_")
        buff = Mid(parse(0), 1, 2) & "-" & Mid(parse(0), 3, 2) & "-" & Mid(parse(0), 5, 2) & " "
        buff = buff & Mid(parse(1), 1, 2) & ":" & Mid(parse(1), 3, 2) & ":" & Mid(parse(1), 5, 2)
        Dim utc As DateTime = DateTime.Parse(buff)
        ' The parsed time is treated as UTC and shifted to the machine's local zone before
        ' storing.
        Dim jst As DateTime = TimeZoneInfo.ConvertTimeFromUtc(utc, TimeZoneInfo.Local)
        ' When the call field holds N0CALL or CQ, the other station is the sender in pFrom.
        ' Otherwise it is the addressee in pCall. call_sign stores whichever was chosen.
        If InStr(pCall, "N0CALL") > 0 Or InStr(pCall, "CQ") > 0 Then
            CallSign = pFrom
        Else
            CallSign = pCall
        End If

        sql = "INSERT INTO `hamlog` (`id`, `LogDate`, `band`, `TxRx`, `ft8`, `db`, `dt`, `freq`, `call`, `from`, `act1`, `act2`, `call_sign`) "
        ' Numbers are written as quoted strings with ToString. Text fields go through SqlEscape.
        sql = sql & "VALUES (id, '" & jst.ToString & "', '" & pBand.ToString & "', '" & SqlEscape(pTxRx) & "', '" & SqlEscape(pFt8) & "', '" & pDb.ToString & "', '" & pDt.ToString
        sql = sql & "', '" & pFreq.ToString & "', '" & SqlEscape(pCall) & "', '" & SqlEscape(pFrom) & "', '" & SqlEscape(pAct1) & "', '" & SqlEscape(pAct2) & "', '" & SqlEscape(CallSign) & "');"

        sql_result_no(sql)

    End Sub

    ''' <summary>
    ''' Mode 1 lists all rows by id. Mode 2 lists rows whose act1 is 73, by call_sign. Mode 3
    ''' searches for TextBox1's text, and mode 4 searches for pSearch. Any other mode leaves sql
    ''' empty.
    ''' </summary>
    Public Sub GetSql(ByRef mode As Integer)
        Dim sql As String = ""
        Dim dt As DataTable
        Dim CallTmp As String

        CallTmp = TextBox1.Text.ToUpper()
        If mode = 1 Then
            sql = "SELECT * FROM `hamlog` WHERE 1 Order by `id`"

        ElseIf mode = 2 Then
            sql = "SELECT * FROM `hamlog` WHERE `act1` like '73' Order by `call_sign`"
        ElseIf mode = 3 Then
            ' With only a leading %, LIKE matches calls ending in the text: ABC matches XABC but
            ' not ABCX. An empty box matches every row.
            sql = "SELECT * FROM `hamlog` WHERE `call` like '%" & SqlEscape(CallTmp) & "' OR `from` like '%" & SqlEscape(CallTmp) & "'  Order by `id`"
        ElseIf mode = 4 Then
            sql = "SELECT * FROM `hamlog` WHERE `call` like '%" & SqlEscape(pSearch) & "' OR `from` like '%" & SqlEscape(pSearch) & "'  Order by `id`"
        End If

        dt = sql_result_return(sql)
        ' Auto-sizing is turned off before binding. SetGridView turns DisplayedCells back on once
        ' the new columns exist.
        DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        DataGridView1.DataSource = dt
        SetGridView(dt.Rows.Count)
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        GetSql(1)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        GetSql(2)

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        GetSql(3)
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        Dim colIndex As Integer = e.ColumnIndex
        Dim rowIndex As Integer = e.RowIndex
        Dim iCall As String
        Dim iFrom As String

        ' Columns 8 and 9 are Call and De. Clicking either one searches on the same row's
        ' stations.
        If colIndex >= 8 And colIndex <= 9 Then

            iCall = DataGridView1.Rows(rowIndex).Cells(8).Value
            iFrom = DataGridView1.Rows(rowIndex).Cells(9).Value
            ' Searches the Call value unless it contains N0CALL, in which case it uses the De
            ' value. The results then replace the grid through GetSql mode 4.
            If InStr(iCall, "N0CALL") = 0 Then
                pSearch = iCall
            Else
                pSearch = iFrom
            End If
            GetSql(4)
        End If
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim sql As String
        Dim i As Integer
        ' 73交信したCard作成

        sql = "TRUNCATE `hamlog2`"
        ' hamlog2 is rebuilt from scratch on every click, so earlier summaries never accumulate.
        sql_result_no(sql)
        sql = ""
        ' Without wildcards, LIKE '73' acts as an equality test, and DISTINCT gives each
        ' qualifying call sign once.
        sql = "SELECT DISTINCT `call_sign` FROM `hamlog` WHERE `act1` like '73' Order by `call_sign`"
        Dim dt As DataTable = sql_result_return(sql)
        ' With zero rows the bound is -1, which declares an empty array, and the loop body never
        ' runs.
        Dim CallSign(dt.Rows.Count - 1) As String
        For i = 0 To dt.Rows.Count - 1

            CallSign(i) = dt.Rows(i).Item(0)
            SaveCardLog(CallSign(i))
        Next
        sql = "SELECT * FROM `hamlog2` WHERE 1  Order by `CallSign`"
        dt = sql_result_return(sql)
        DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        DataGridView1.DataSource = dt
        SetGridView2(dt.Rows.Count)

    End Sub

    ''' <summary>
    ''' Labels the eight hamlog2 columns in the order of SaveCardLog's INSERT.
    ''' </summary>
    Public Sub SetGridView2(ByRef RowsCount As Integer)
        '-------------------------------------------------------------
        ' グリッドビューの形式はここで設定する
        ' RowsCount 表示データ数
        '-------------------------------------------------------------
        Dim font As New Font("HG丸ｺﾞｼｯｸM-PRO", 12)


        '-----------------------------
        ' row header 設定
        ' grid font 設定
        Me.DataGridView1.AllowUserToResizeColumns = True
        Me.DataGridView1.AutoSizeColumnsMode = _
            DataGridViewAutoSizeColumnsMode.DisplayedCells

        Me.DataGridView1.Font = font                'グリッドの　font設定

        Me.DataGridView1.Columns(0).HeaderText = "No"
        Me.DataGridView1.Columns(1).HeaderText = "CallSign"
        Me.DataGridView1.Columns(2).HeaderText = "日付"
        Me.DataGridView1.Columns(3).HeaderText = "周波数"
        Me.DataGridView1.Columns(4).HeaderText = "RxDB"
        Me.DataGridView1.Columns(5).HeaderText = "TxDB"
        Me.DataGridView1.Columns(6).HeaderText = "FT8"
        Me.DataGridView1.Columns(7).HeaderText = "備考"


        'ヘッダーの View Style 設定
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.ColumnHeadersDefaultCellStyle.BackColor = Color.Beige

        Me.DataGridView1.Columns(1).HeaderCell.Style.BackColor = Color.LightPink


        Me.DataGridView1.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        Me.DataGridView1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single

        Me.DataGridView1.TopLeftHeaderCell.Value = "操作"

        Me.DataGridView1.AlternatingRowsDefaultCellStyle.BackColor = Color.Honeydew
        Me.DataGridView1.RowHeadersVisible = True
    End Sub

    ''' <summary>
    ''' Walks the call sign's rows in id order and stops at the first act1 containing 73. The p
    ''' fields left by that row are what get inserted, along with the last Rx and Tx reports seen
    ''' before it. For example, Rx act1 -05 gives an RxDb of -5, and Tx act1 R-10 drops its first
    ''' character, giving a TxDb of -10.
    ''' </summary>
    Public Sub SaveCardLog(ByRef cs As String)
        '-----------------------------------------
        Dim sql As String = ""
        Dim cslog As DataTable
        Dim i As Integer


        sql = "SELECT * FROM `hamlog` WHERE `call_sign` LIKE '" & SqlEscape(cs) & "' Order by `id`"
        cslog = sql_result_return(sql)
        pRxDb = 0
        pTxDb = 0

        For i = 0 To cslog.Rows.Count - 1
            pID = cslog.Rows(i).Item(0)
            pLogDate = cslog.Rows(i).Item(1)
            pBand = Single.Parse(cslog.Rows(i).Item(2))
            pTxRx = cslog.Rows(i).Item(3)
            pFt8 = cslog.Rows(i).Item(4)
            pCall = cslog.Rows(i).Item(8)
            pFrom = cslog.Rows(i).Item(9)
            pAct1 = cslog.Rows(i).Item(10)
            pCallSign = cslog.Rows(i).Item(12)
            If pTxRx = "Rx" And InStr(pAct1, "73") = 0 And IsNumeric(pAct1) Then
                pRxDb = Single.Parse(pAct1)
            ElseIf pTxRx = "Tx" And InStr(pAct1, "73") = 0 And IsNumeric(Mid(pAct1, 2)) Then
                pTxDb = Single.Parse(Mid(pAct1, 2))
            End If
            If InStr(pAct1, "73") > 0 Then
                Exit For
            End If

        Next
        ' Alerts when either report stayed 0, which can happen from a missing report or a genuine
        ' 0 dB value. One box appears per call sign.
        If pRxDb = 0 Or pTxDb = 0 Then
            MsgBox("pRxDb = " & pRxDb & "pTxDb = " & pTxDb)
        End If

        sql = "INSERT INTO `hamlog2` (`id`, `CallSign`, `LogDate`, `Band`, `RxDb`, `TxDb`, `FT8`, `Note`) VALUES ("
        ' Note is always written empty.
        sql = sql & "NULL,'" & SqlEscape(pCallSign) & "','" & SqlEscape(pLogDate) & "', '" & pBand & "', '" & pRxDb & "','" & pTxDb & "','" & SqlEscape(pFt8) & "','');"
        sql_result_no(sql)


    End Sub

    ''' <summary>
    ''' Repaints only row-header cells (column -1, real rows). It draws the default header first,
    ''' then the 1-based row number right-aligned inside a 2-pixel inset. Handled stops the grid
    ''' from painting over it.
    ''' </summary>
    Private Sub DataGridView1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            'セル内の描画範囲を計算する (2ピクセル分内側に入れる)
            Dim paintArea As Rectangle = e.CellBounds
            paintArea.Inflate(-2, -2)
            'ヘッダーの行番号を描画する
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(),
                e.CellStyle.Font, paintArea, e.CellStyle.ForeColor,
                TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            '描画が完了したことを知らせる
            e.Handled = True
        End If
    End Sub
End Class
