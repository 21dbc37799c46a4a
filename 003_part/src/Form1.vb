' Prints a one-page monthly household expense sheet for the year and month picked in two combo
' boxes, reading from a LocalDB database file whose path comes from the registry. Load opens the
' shared connection Cn and fills the combo boxes. The button runs Getmeisai, which pivots expense
' rows into per-day amount strings plus one total row, storing them in DB1/DB2 with counts
' DBcount1/DBcount2. The PrintPage handler then draws two ruled grids and writes those stored rows
' into them. Getmeisai must run before printing, because the handler only reads the arrays and
' counts it left behind.
Imports System.Data.SqlClient
Public Class Form1
    'DBバッファー項目（共通項目）宣言

    Private Structure DBFild
        Dim sdate As String
        Dim sum1() As String
    End Structure

    ''' <summary>
    ''' Rows drawn in the upper grid under the 変動費 header; filled from CD1 = '02' data, one row per
    ''' date followed by a total row.
    ''' </summary>
    Private DB1() As DBFild
    ''' <summary>
    ''' Rows drawn in the lower grid under the 固定費 header; filled from CD1 = '01' data, one row per
    ''' date followed by a total row.
    ''' </summary>
    Private DB2() As DBFild

    ''' <summary>
    ''' Number of valid rows in DB1 and DB2. PrintPage loops to these counts rather than to the
    ''' array lengths.
    ''' </summary>
    Private DBcount1, DBcount2 As Integer

    ''' <summary>
    ''' Number of data rows under each grid's header row. A month has at most 31 dates plus one
    ''' total row, which is 32 rows.
    ''' </summary>
    Private Const DB_LINE = 32  '1ページの１行目、２行目は固定費と変動費の項目


    'コンビボックスのデーター取得
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load


        'SQLオープン
        Try

            ' The database file path is read from the current user's registry key under the value
            ' SQL_FILE.
            Dim rkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("software\jalmetra\家計簿管理システム")
            DB_Cnnect = CType(rkey.GetValue("SQL_FILE"), String)
            rkey.Close()

            ' Attaches that file to the LocalDB instance with Windows authentication, so the path
            ' must point to an existing database file.
            Cn.ConnectionString() = "Data Source=(LocalDB)\MSSQLLocalDB;AttachDbFilename=" & DB_Cnnect & ";Integrated Security=True;Connect Timeout=30 "

            Cn.Open()
        Catch ex As Exception
            MessageBox.Show("次のエラーが発生したため入力できません。" & vbCrLf & ex.Message, "家計簿管理システム")
            Button1.Enabled = False
            ' If the connection fails, the print button stays disabled and the combo boxes are
            ' left empty.
            Exit Sub
        End Try
        '月
        For I4 As Integer = 1 To 12
            ' Months are added as two-digit text such as "03", because Getmeisai builds its date
            ' bounds from this text.
            ComboBox2.Items.Add(I4.ToString("00"))
        Next
        '年
        ComboBox1.Items.Add(Year(Now) + 1)
        ComboBox1.Items.Add(Year(Now))
        ComboBox1.Items.Add(Year(Now) - 1)
        ComboBox1.Items.Add(Year(Now) - 2)
        ComboBox1.Items.Add(Year(Now) - 3)
        ComboBox1.Items.Add(Year(Now) - 4)

        ' Nothing is preselected, so Getmeisai returns without querying until the user picks both
        ' a year and a month.
        ComboBox1.SelectedIndex = -1
        ComboBox2.SelectedIndex = -1
    End Sub

    Private Sub Form1_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Closes and disposes the connection opened in Load.
        Cn.Close()
        Cn.Dispose()
    End Sub


    'プレビュー呼び出し
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click

        Dim result As DialogResult
        Dim i4 As Integer

        'データー取得
        Call Getmeisai()
        ' Both counts are zero when both queries return no rows, so there is nothing to draw.
        If DBcount1 = 0 And DBcount2 = 0 Then
            MessageBox.Show("何も登録されていないので印刷できません。", "月間家計簿印刷")
            Exit Sub
        End If

        'PageSetでページのセット
        Dim ps = PrintDocument1.DefaultPageSettings
        ' Margins are in hundredths of an inch: 8 / 254 * 1000 = 31.49, truncated to 31, which is
        ' about 8 mm.
        i4 = Int(8 / 254 * 1000)
        ps.Landscape = False '用紙を縦に使う設定
        ps.Margins = New Printing.Margins(i4, i4, i4, i4) '余白を8mmに設定


        '印刷プレビュー表示の確認
        result = MessageBox.Show("印刷プレビューを表示しますか？", "月間家計簿印刷",
                                    MessageBoxButtons.YesNoCancel,
                                    MessageBoxIcon.Question)
        '何が選択されたか調べる 
        Select Case result
            ' Yes shows the preview, No sends the page straight to the printer, and Cancel or
            ' closing the box does nothing.
            Case DialogResult.Yes
                '印刷プレビュー表示
                PrintPreviewDialog1.PrintPreviewControl.Zoom = 1
                PrintPreviewDialog1.ShowDialog()
            Case DialogResult.No
                '印刷
                PrintDocument1.Print()
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Draws the whole report on a single page. Rows are spaced dh apart from txtTop: the title is
    ''' at row 0, the year and month at row 2, the upper grid header at row 3 with data rows 4 to
    ''' 35, and the lower grid header at row 37 with data rows 38 to 69.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim itmline As Integer


        Dim Mytxt_title10 As New Font("ＭＳ ゴシック", 10)
        Dim Mytxt_title7 As New Font("ＭＳ ゴシック", 7)

        'マージン情報を取得
        Dim mb As Rectangle = e.MarginBounds
        'ヘッダーの描画
        Dim txtLeft As Integer = mb.Left + 25
        Dim txtTop As Integer = mb.Top
        ' Row pitch is the 7-point font height plus 5 units of spacing. Every vertical position
        ' below is txtTop + dh × row number.
        Dim dh As Single = Mytxt_title7.GetHeight(e.Graphics) + 5


        e.Graphics.DrawString("月間家計簿", Mytxt_title10, Brushes.Black, txtLeft, txtTop)
        e.Graphics.DrawString(ComboBox1.Text & "年" & ComboBox2.Text & "月", Mytxt_title7, Brushes.Black, txtLeft, txtTop + dh * 2)
        ' The 10-point font is used only for the title, so it is disposed right after drawing it.
        Mytxt_title10.Dispose()

        '線の描画
        Dim I5 As Integer
        Dim GyouTOP As Integer

        itmline = 3

        Dim ptX1 As Integer = txtLeft
        ' The date column is 100 units wide and each amount column is 50 wide, so ptX13 = ptX1 +
        ' 100 + 11 × 50 = ptX1 + 650 is the right edge of both grids.
        Dim ptX2 As Integer = ptX1 + 100
        Dim ptX3 As Integer = ptX2 + 50
        Dim ptX4 As Integer = ptX3 + 50
        Dim ptX5 As Integer = ptX4 + 50
        Dim ptX6 As Integer = ptX5 + 50
        Dim ptX7 As Integer = ptX6 + 50
        Dim ptX8 As Integer = ptX7 + 50
        Dim ptX9 As Integer = ptX8 + 50
        Dim ptX10 As Integer = ptX9 + 50
        Dim ptX11 As Integer = ptX10 + 50
        Dim ptX12 As Integer = ptX11 + 50
        Dim ptX13 As Integer = ptX12 + 50
        Dim GyoX1 As Integer = ptX1
        Dim GyoX2 As Integer = ptX13



        GyouTOP = (txtTop + dh * itmline)
        ' Top border of the upper grid at row 3. The loop then draws one line under each of the 33
        ' rows from 3 to 35, so the last line lands at row 36.
        e.Graphics.DrawLine(Pens.Black, GyoX1, GyouTOP, GyoX2, GyouTOP)
        For I5 = 0 To DB_LINE
            GyouTOP = (txtTop + dh * (itmline + I5))
            e.Graphics.DrawLine(Pens.Black, GyoX1, GyouTOP + dh, GyoX2, GyouTOP + dh)
        Next
        Dim Gyou1 As Integer = (txtTop + dh * itmline)
        ' GyouTOP still holds the position of the loop's last row (35), so Gyou2 is the bottom
        ' edge at row 36.
        Dim Gyou2 As Integer = (GyouTOP + dh)
        e.Graphics.DrawLine(Pens.Black, ptX1, Gyou1, ptX1, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX2, Gyou1, ptX2, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX3, Gyou1, ptX3, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX4, Gyou1, ptX4, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX5, Gyou1, ptX5, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX6, Gyou1, ptX6, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX7, Gyou1, ptX7, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX8, Gyou1, ptX8, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX9, Gyou1, ptX9, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX10, Gyou1, ptX10, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX11, Gyou1, ptX11, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX12, Gyou1, ptX12, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX13, Gyou1, ptX13, Gyou2)

        'タイトルの描画
        GyouTOP = (txtTop + dh * itmline + 2)
        With e.Graphics
            .DrawString("支出年月日（変動費）", Mytxt_title7, Brushes.Black, ptX1, GyouTOP)
            .DrawString("食費", Mytxt_title7, Brushes.Black, ptX2, GyouTOP)
            .DrawString("水道光熱費", Mytxt_title7, Brushes.Black, ptX3, GyouTOP)
            .DrawString("交通費", Mytxt_title7, Brushes.Black, ptX4, GyouTOP)
            .DrawString("日用品費", Mytxt_title7, Brushes.Black, ptX5, GyouTOP)
            .DrawString("被服費", Mytxt_title7, Brushes.Black, ptX6, GyouTOP)
            .DrawString("医療費", Mytxt_title7, Brushes.Black, ptX7, GyouTOP)
            .DrawString("交際費", Mytxt_title7, Brushes.Black, ptX8, GyouTOP)
            .DrawString("娯楽費", Mytxt_title7, Brushes.Black, ptX9, GyouTOP)
            .DrawString("理美容費", Mytxt_title7, Brushes.Black, ptX10, GyouTOP)
            .DrawString("特別費", Mytxt_title7, Brushes.Black, ptX11, GyouTOP)
            .DrawString("支出計", Mytxt_title7, Brushes.Black, ptX12, GyouTOP)
        End With


        ' The lower grid starts at row 37, which leaves row 36 to 37 as a gap between the two
        ' grids.
        itmline = 37


        GyouTOP = (txtTop + dh * itmline)
        e.Graphics.DrawLine(Pens.Black, GyoX1, GyouTOP, GyoX2, GyouTOP)
        For I5 = 0 To DB_LINE
            GyouTOP = (txtTop + dh * (itmline + I5))
            e.Graphics.DrawLine(Pens.Black, GyoX1, GyouTOP + dh, GyoX2, GyouTOP + dh)
        Next
        ' Vertical lines start at row 36, the upper grid's bottom edge, rather than at 37, so the
        ' column lines also run through the gap row.
        Gyou1 = (txtTop + dh * 36)
        Gyou2 = (GyouTOP + dh)
        e.Graphics.DrawLine(Pens.Black, ptX1, Gyou1, ptX1, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX2, Gyou1, ptX2, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX3, Gyou1, ptX3, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX4, Gyou1, ptX4, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX5, Gyou1, ptX5, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX6, Gyou1, ptX6, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX7, Gyou1, ptX7, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX8, Gyou1, ptX8, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX9, Gyou1, ptX9, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX10, Gyou1, ptX10, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX11, Gyou1, ptX11, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX12, Gyou1, ptX12, Gyou2)
        e.Graphics.DrawLine(Pens.Black, ptX13, Gyou1, ptX13, Gyou2)

        'タイトルの描画
        GyouTOP = (txtTop + dh * itmline + 2)
        With e.Graphics
            .DrawString("支出年月日（固定費）", Mytxt_title7, Brushes.Black, ptX1, GyouTOP)
            .DrawString("住居費", Mytxt_title7, Brushes.Black, ptX2, GyouTOP)
            .DrawString("通信費", Mytxt_title7, Brushes.Black, ptX3, GyouTOP)
            .DrawString("保険料", Mytxt_title7, Brushes.Black, ptX4, GyouTOP)
            .DrawString("教育費", Mytxt_title7, Brushes.Black, ptX5, GyouTOP)
            .DrawString("自動車費", Mytxt_title7, Brushes.Black, ptX6, GyouTOP)
            .DrawString("小遣い", Mytxt_title7, Brushes.Black, ptX7, GyouTOP)
            .DrawString("借金返済", Mytxt_title7, Brushes.Black, ptX8, GyouTOP)
            .DrawString("ペット費", Mytxt_title7, Brushes.Black, ptX9, GyouTOP)
            .DrawString("特別費", Mytxt_title7, Brushes.Black, ptX10, GyouTOP)
            .DrawString("支出計", Mytxt_title7, Brushes.Black, ptX11, GyouTOP)
        End With

        ' DB1 rows fill the upper grid from row 4, directly under its header, one row per entry.
        ' sum1(10) is the per-date total printed in the 支出計 column.
        itmline = 4
        For I5 = 0 To DBcount1 - 1
            GyouTOP = (txtTop + dh * itmline + 2)
            e.Graphics.DrawString(DB1(I5).sdate, Mytxt_title7, Brushes.Black, ptX1, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(0), Mytxt_title7, Brushes.Black, ptX2, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(1), Mytxt_title7, Brushes.Black, ptX3, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(2), Mytxt_title7, Brushes.Black, ptX4, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(3), Mytxt_title7, Brushes.Black, ptX5, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(4), Mytxt_title7, Brushes.Black, ptX6, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(5), Mytxt_title7, Brushes.Black, ptX7, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(6), Mytxt_title7, Brushes.Black, ptX8, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(7), Mytxt_title7, Brushes.Black, ptX9, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(8), Mytxt_title7, Brushes.Black, ptX10, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(9), Mytxt_title7, Brushes.Black, ptX11, GyouTOP)
            e.Graphics.DrawString(DB1(I5).sum1(10), Mytxt_title7, Brushes.Black, ptX12, GyouTOP)
            itmline = itmline + 1
        Next

        ' DB2 rows fill the lower grid from row 38. Only ten amounts are printed here; index 9 is
        ' the total under 支出計 at ptX11.
        itmline = 38
        For I5 = 0 To DBcount2 - 1
            GyouTOP = (txtTop + dh * itmline + 2)
            e.Graphics.DrawString(DB2(I5).sdate, Mytxt_title7, Brushes.Black, ptX1, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(0), Mytxt_title7, Brushes.Black, ptX2, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(1), Mytxt_title7, Brushes.Black, ptX3, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(2), Mytxt_title7, Brushes.Black, ptX4, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(3), Mytxt_title7, Brushes.Black, ptX5, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(4), Mytxt_title7, Brushes.Black, ptX6, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(5), Mytxt_title7, Brushes.Black, ptX7, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(6), Mytxt_title7, Brushes.Black, ptX8, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(7), Mytxt_title7, Brushes.Black, ptX9, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(8), Mytxt_title7, Brushes.Black, ptX10, GyouTOP)
            e.Graphics.DrawString(DB2(I5).sum1(9), Mytxt_title7, Brushes.Black, ptX11, GyouTOP)
            itmline = itmline + 1
        Next


        '次ページが無いと宣言
        e.HasMorePages = False
        ' Disposed only after every cell has been drawn, because all body text uses this font.
        Mytxt_title7.Dispose()
    End Sub

    ''' <summary>
    ''' Fills DB1/DB2 and the counts for the chosen month using four queries on one command: a daily
    ''' pivot and a month total for CD1 = '02', then the same pair for CD1 = '01'. Each total row is
    ''' appended after that group's daily rows.
    ''' </summary>
    Private Sub Getmeisai()
        Dim DBno1 As Integer

        If ComboBox1.SelectedIndex = -1 Then Exit Sub
        If ComboBox2.SelectedIndex = -1 Then Exit Sub

        'SQLで取得
        DBno1 = 0
        Dim cmd As SqlCommand = Cn.CreateCommand
        ' The bounds are built from the combo text, for example year 2024 and month "03" give
        ' "2024年03月01日" and "2024年03月31日", and the query compares shi_date against them
        ' inclusively.
        cmd.Parameters.AddWithValue("@d1", ComboBox1.Text & "年" & ComboBox2.Text & "月01日")
        cmd.Parameters.AddWithValue("@d2", ComboBox1.Text & "年" & ComboBox2.Text & "月31日")
        ' Pivots one row per shi_date: each itmN sums shi_kin only for one CD2 code and counts 0
        ' for the rest. Because the WHERE clause keeps only CD1 = '02', itm11 adds up every amount
        ' for that date.
        cmd.CommandText = "Select shi_date, sum(CASE	  WHEN CD2 = '21' THEN shi_kin ELSE 0 END) AS itm1,sum(CASE	  WHEN CD2 = '22' THEN shi_kin ELSE 0 END) AS itm2 ,sum(CASE	  WHEN CD2 = '23' THEN shi_kin ELSE 0 END) AS itm3 ,sum(CASE	  WHEN CD2 = '24' THEN shi_kin ELSE 0 END) AS itm4 ,sum(CASE	  WHEN CD2 = '25' THEN shi_kin ELSE 0 END) AS itm5 ,sum(CASE	  WHEN CD2 = '26' THEN shi_kin ELSE 0 END) AS itm6 ,sum(CASE	  WHEN CD2 = '27' THEN shi_kin ELSE 0 END) AS itm7 ,sum(CASE	  WHEN CD2 = '28' THEN shi_kin ELSE 0 END) AS itm8 ,sum(CASE	  WHEN CD2 = '29' THEN shi_kin ELSE 0 END) AS itm9 ,sum(CASE	  WHEN CD2 = '30' THEN shi_kin ELSE 0 END) AS itm10 ,sum(CASE	  WHEN CD1 = '02' THEN shi_kin ELSE 0 END) AS itm11  From m_shisyutu Where CD1 = '02' And   shi_date  >= @d1  And   shi_date  <= @d2  GROUP BY shi_date"
        Dim TBL As SqlDataReader = cmd.ExecuteReader()
        cmd.Dispose()
        DBno1 = 0
        Do While TBL.Read
            ReDim Preserve DB1(DBno1)
            DB1(DBno1).sdate = TBL.Item("shi_date").ToString
            ReDim DB1(DBno1).sum1(11)
            For I4 = 1 To 11

                ' Formats each sum with thousands separators and pads it on the left to 9
                ' characters, for example 12345 becomes "   12,345", which pushes shorter amounts
                ' to the right in their column.
                DB1(DBno1).sum1(I4 - 1) = (CType(TBL.Item("itm" & I4), Integer).ToString("#,##0")).PadLeft(9)
            Next
            DBno1 = DBno1 + 1
        Loop
        ' The count is set after the daily rows. The total-row step keeps incrementing DBno1 from
        ' this value, so the total row comes last.
        DBcount1 = DBno1
        TBL.Close()

        ' Same sums grouped by CD1 instead of by date. Since the filter fixes CD1, this returns
        ' one month-total row, or no row when the month has no data.
        cmd.CommandText = "Select CD1, sum(CASE	  WHEN CD2 = '21' THEN shi_kin ELSE 0 END) AS itm1,sum(CASE	  WHEN CD2 = '22' THEN shi_kin ELSE 0 END) AS itm2 ,sum(CASE	  WHEN CD2 = '23' THEN shi_kin ELSE 0 END) AS itm3 ,sum(CASE	  WHEN CD2 = '24' THEN shi_kin ELSE 0 END) AS itm4 ,sum(CASE	  WHEN CD2 = '25' THEN shi_kin ELSE 0 END) AS itm5 ,sum(CASE	  WHEN CD2 = '26' THEN shi_kin ELSE 0 END) AS itm6 ,sum(CASE	  WHEN CD2 = '27' THEN shi_kin ELSE 0 END) AS itm7 ,sum(CASE	  WHEN CD2 = '28' THEN shi_kin ELSE 0 END) AS itm8 ,sum(CASE	  WHEN CD2 = '29' THEN shi_kin ELSE 0 END) AS itm9 ,sum(CASE	  WHEN CD2 = '30' THEN shi_kin ELSE 0 END) AS itm10 ,sum(CASE	  WHEN CD1 = '02' THEN shi_kin ELSE 0 END) AS itm11  From m_shisyutu Where CD1 = '02' And   shi_date  >= @d1  And   shi_date  <= @d2  GROUP BY CD1"
        TBL = cmd.ExecuteReader()
        cmd.Dispose()
        Do While TBL.Read
            ReDim Preserve DB1(DBno1)
            DB1(DBno1).sdate = "合　　計"
            ReDim DB1(DBno1).sum1(11)
            For I4 = 1 To 11

                DB1(DBno1).sum1(I4 - 1) = (CType(TBL.Item("itm" & I4), Integer).ToString("#,##0")).PadLeft(9)
            Next
            DBno1 = DBno1 + 1
        Loop
        DBcount1 = DBno1
        TBL.Close()


        ' The same pivot for CD1 = '01' with nine CD2 codes (01–09). itm10 is the per-date total,
        ' so each row has ten amounts.
        cmd.CommandText = "Select shi_date, sum(CASE	  WHEN CD2 = '01' THEN shi_kin ELSE 0 END) AS itm1,sum(CASE	  WHEN CD2 = '02' THEN shi_kin ELSE 0 END) AS itm2 ,sum(CASE	  WHEN CD2 = '03' THEN shi_kin ELSE 0 END) AS itm3 ,sum(CASE	  WHEN CD2 = '04' THEN shi_kin ELSE 0 END) AS itm4 ,sum(CASE	  WHEN CD2 = '05' THEN shi_kin ELSE 0 END) AS itm5 ,sum(CASE	  WHEN CD2 = '06' THEN shi_kin ELSE 0 END) AS itm6 ,sum(CASE	  WHEN CD2 = '07' THEN shi_kin ELSE 0 END) AS itm7 ,sum(CASE	  WHEN CD2 = '08' THEN shi_kin ELSE 0 END) AS itm8 ,sum(CASE	  WHEN CD2 = '09' THEN shi_kin ELSE 0 END) AS itm9 ,sum(CASE	  WHEN CD1 = '01' THEN shi_kin ELSE 0 END) AS itm10  From m_shisyutu Where CD1 = '01' And   shi_date  >= @d1  And   shi_date  <= @d2  GROUP BY shi_date"
        TBL = cmd.ExecuteReader()
        cmd.Dispose()
        ' DBno1 is reset so the fixed-cost rows start at DB2(0); DB1 and DBcount1 are already
        ' final.
        DBno1 = 0
        Do While TBL.Read
            ReDim Preserve DB2(DBno1)
            DB2(DBno1).sdate = TBL.Item("shi_date").ToString
            ReDim DB2(DBno1).sum1(10)
            For I4 = 1 To 10

                DB2(DBno1).sum1(I4 - 1) = (CType(TBL.Item("itm" & I4), Integer).ToString("#,##0")).PadLeft(9)
            Next
            DBno1 = DBno1 + 1
        Loop
        DBcount2 = DBno1
        TBL.Close()

        ' Month-total row for the CD1 = '01' group, appended after its daily rows in DB2.
        cmd.CommandText = "Select CD1, sum(CASE	  WHEN CD2 = '01' THEN shi_kin ELSE 0 END) AS itm1,sum(CASE	  WHEN CD2 = '02' THEN shi_kin ELSE 0 END) AS itm2 ,sum(CASE	  WHEN CD2 = '03' THEN shi_kin ELSE 0 END) AS itm3 ,sum(CASE	  WHEN CD2 = '04' THEN shi_kin ELSE 0 END) AS itm4 ,sum(CASE	  WHEN CD2 = '05' THEN shi_kin ELSE 0 END) AS itm5 ,sum(CASE	  WHEN CD2 = '06' THEN shi_kin ELSE 0 END) AS itm6 ,sum(CASE	  WHEN CD2 = '07' THEN shi_kin ELSE 0 END) AS itm7 ,sum(CASE	  WHEN CD2 = '08' THEN shi_kin ELSE 0 END) AS itm8 ,sum(CASE	  WHEN CD2 = '09' THEN shi_kin ELSE 0 END) AS itm9 ,sum(CASE	  WHEN CD1 = '01' THEN shi_kin ELSE 0 END) AS itm10  From m_shisyutu Where CD1 = '01' And   shi_date  >= @d1  And   shi_date  <= @d2  GROUP BY CD1"
        TBL = cmd.ExecuteReader()
        cmd.Dispose()
        Do While TBL.Read
            ReDim Preserve DB2(DBno1)
            DB2(DBno1).sdate = "合　　計"
            ReDim DB2(DBno1).sum1(11)
            For I4 = 1 To 10

                DB2(DBno1).sum1(I4 - 1) = (CType(TBL.Item("itm" & I4), Integer).ToString("#,##0")).PadLeft(9)
            Next
            DBno1 = DBno1 + 1
        Loop
        DBcount2 = DBno1
        TBL.Close()

        ' Re-enables the button once all four result sets have been read.
        Button1.Enabled = True
    End Sub
End Class
