' Builds and prints a yearly household-ledger sheet for a year picked in a combo box, covering
' April of that year through March of the next. On load the form reads a database file path from
' the current user's registry, opens the shared connection Cn to it and fills the year list;
' closing the form closes that connection. The button handler first calls Getmeisai, which runs a
' chain of aggregate queries on the same connection and fills DB1 with one labelled row of
' formatted monthly amounts per printed line, setting DBcount1 to the row count. It then offers
' preview or direct printing; either way PrintPage draws the grid and the rows, keeping a static
' index so that long sheets continue across pages.
Imports System.Data.SqlClient

Public Class Form1

    ''' <summary>
    ''' One printed row: sData is the label in the first column, sum1 holds the amounts as text
    ''' padded on the left to 12 characters (index 0 is April through 11 for March, 12 the year
    ''' total), and breakpoint 1 makes PrintPage draw a thick rule beneath the row.
    ''' </summary>
    Private Structure DBFild
        Public sData As String
        Public sum1() As String
        Public breakpoint As Integer
    End Structure

    ''' <summary>
    ''' Rows in print order; each Getmeisai call rebuilds the array from index 0, so a longer array
    ''' left from an earlier call is cut back by ReDim Preserve.
    ''' </summary>
    Private DB1() As DBFild

    ''' <summary>
    ''' Count of valid rows in DB1; PrintPage prints indexes up to DBcount1 - 1 and the button
    ''' handler uses it to decide whether there is anything to print.
    ''' </summary>
    Private DBcount1 As Integer
    ''' <summary>
    ''' Detail rows per page; the grid is drawn for a heading row plus this many rows, and PrintPage
    ''' breaks the page after this many rows unless the last row has just been printed.
    ''' </summary>
    Private Const DB_LINE = 48

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim pRegKey As Microsoft.Win32.RegistryKey
            ' OpenSubKey returns Nothing when the key is absent, so the GetValue call below then
            ' throws and the Catch block handles it like a failed connection.
            pRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("software\jalmetra\家計簿管理システム")
            DB_Cnnect = CType(pRegKey.GetValue("SQL_FILE"), String)
            pRegKey.Close()
            ' LocalDB attaches the database file whose path came from the registry value, using
            ' Windows authentication.
            Cn.ConnectionString = "Data Source=(LocalDB)\MSSQLLocalDB;AttachDbFilename=" & DB_Cnnect & ";Integrated Security=True;Connect Timeout=30 "
            Cn.Open()
        Catch ex As Exception
            ' On any failure the print button is disabled and the year list is never filled, so no
            ' query can run against an unopened connection.
            MessageBox.Show("次のエラーが発生したため入力できません。" & vbCrLf & ex.Message, "家計簿管理システム")
            Button1.Enabled = False
            Exit Sub
        End Try


        ' Six choices, from next year down to four years back; nothing is preselected, so
        ' Getmeisai does nothing until the user picks a year.
        ComboBox1.Items.Add(Year(Now) + 1)
        ComboBox1.Items.Add(Year(Now))
        ComboBox1.Items.Add(Year(Now) - 1)
        ComboBox1.Items.Add(Year(Now) - 2)
        ComboBox1.Items.Add(Year(Now) - 3)
        ComboBox1.Items.Add(Year(Now) - 4)
        ComboBox1.SelectedIndex = -1

    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Releases the connection opened in Form1_Load.
        Cn.Close()
        Cn.Dispose()
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        ' Getmeisai must run first so that DB1 and DBcount1 reflect the currently selected year
        ' before any page is drawn.
        Call Getmeisai()

        ' Even with no entries, the income total, expense total, income-minus-expense and
        ' grand-total rows are still added, so a count of 4 or less means nothing was registered;
        ' with no year selected Getmeisai leaves DBcount1 as it was, which is 0 on the first
        ' click.
        If DBcount1 <= 4 Then
            MessageBox.Show("何も登録されていないので印刷できません。", "年間家計簿印刷")
            Exit Sub
        End If

        ' PrintDocumentの設定を変えるときは、DefaultPageSetingsのプロパティを設定
        Dim ps As Printing.PageSettings = PrintDocument1.DefaultPageSettings

        Dim myReply As DialogResult
        Dim K1 As Integer

        ' Printer units are hundredths of an inch, so 800 / 25.4 = 31.49 truncates to 31, about 8
        ' mm for each margin.
        K1 = Int(800 / 25.4) '8mm

        ' The grid is 1110 units wide from the left margin, which needs the longer landscape edge.
        ps.Landscape = True                      '横のときはTRUEにする　
        ps.Margins = New Printing.Margins(K1, K1, K1, K1)

        ' Yes shows the preview dialog, No prints straight to the default printer, Cancel does
        ' nothing; both the preview and Print raise PrintPage once per page.
        myReply = MessageBox.Show("印刷プレビューを表示しますか？", "年間家計簿印刷", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

        Select Case myReply
            Case DialogResult.Yes
                ' ダイアログのWindow Stateの設定と、PreviewControlのズーム設定を行った上
                ' 表示するとデバイスコンテキスト（DC)が起動する（待ち時間がある）
                ' 待ち時間をなくすために、先に表示サイズを小さくしておく
                PrintPreviewDialog1.PrintPreviewControl.Zoom = 1.0
                PrintPreviewDialog1.ShowDialog()
            Case DialogResult.No
                PrintDocument1.Print()
            Case DialogResult.Cancel
                ' Cancelは無視
        End Select

    End Sub

    ''' <summary>
    ''' Draws one page: title and year, a ruled grid with month headings, then up to DB_LINE rows
    ''' from DB1 starting at startIndex, setting HasMorePages when rows remain.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        ' Static, so the value survives between PrintPage calls; it holds the index of the next
        ' DB1 row to print and is reset to 0 after the last page so the next preview or print
        ' starts from the top.
        Static startIndex As Integer = 0
        Dim x As Integer
        Dim y As Integer
        Dim sinc As Single                      'ヘッダーの幅
        Dim bline As Integer                    '印刷行位置
        ' Counts rows drawn on this page only; compared with DB_LINE to decide on a page break.
        Dim printCount As Integer
        Dim fnt As Font
        Dim fnt2 As Font
        Dim thickPen As System.Drawing.Pen
        Dim X1 As Integer
        Dim X2 As Integer
        Dim X3 As Integer
        Dim X4 As Integer
        Dim X5 As Integer
        Dim X6 As Integer
        Dim X7 As Integer
        Dim X8 As Integer
        Dim X9 As Integer
        Dim X10 As Integer
        Dim X11 As Integer
        Dim X12 As Integer
        Dim X13 As Integer
        Dim X14 As Integer
        Dim X15 As Integer
        Dim lineY As Integer
        Dim i1 As Integer


        printCount = 0

        '-----------------------------------------------------------------------------
        ' Font の設定
        fnt = New Font("ＭＳ ゴシック", 10)
        ' fnt is used only for the title and disposed right after; fnt2 and thickPen are disposed
        ' on both the page-break return and the final exit.
        fnt2 = New Font("ＭＳ ゴシック", 7)
        thickPen = New Pen(Color.Black, 3)

        ' 開始位置
        x = e.MarginBounds.Left
        y = e.MarginBounds.Top

        ' ヘッダー部分の印刷
        ' 帳票タイトルの設定
        sinc = fnt2.GetHeight(e.Graphics) + 5

        ' sinc, the small font's height plus 5, is the pitch of every row; the title sits at y and
        ' the year line one pitch below it.
        e.Graphics.DrawString("年間家計簿", fnt, Brushes.Black, x, y)
        ' Prints the selected year text, the same value Getmeisai used for its queries.
        e.Graphics.DrawString(ComboBox1.Text & "年度", fnt2, Brushes.Black, x, y + sinc)
        fnt.Dispose()

        ' 明細部の印刷
        bline = 2

        ' Column edges: the label column is 200 units wide and each of the 13 amount columns is
        ' 70, so X15 = x + 200 + 13 * 70 = x + 1110.
        X1 = x
        X2 = X1 + 200
        X3 = X2 + 70
        X4 = X3 + 70
        X5 = X4 + 70
        X6 = X5 + 70
        X7 = X6 + 70
        X8 = X7 + 70
        X9 = X8 + 70
        X10 = X9 + 70
        X11 = X10 + 70
        X12 = X11 + 70
        X13 = X12 + 70
        X14 = X13 + 70
        X15 = X14 + 70

        ' Top rule of the grid at y + 2 * sinc, above the heading row.
        lineY = y + sinc * bline
        e.Graphics.DrawLine(Pens.Black, X1, lineY, X15, lineY)
        ' i1 is still 0 here, so this rule falls at y + 3 * sinc, under the heading row.
        lineY = y + sinc * (bline + i1)
        e.Graphics.DrawLine(Pens.Black, X1, lineY + sinc, X15, lineY + sinc)

        ' The loop only computes lineY; it ends at y + (2 + 48) * sinc.
        For i1 = 0 To DB_LINE
            lineY = y + sinc * (bline + i1)
        Next

        ' Bottom rule at y + 51 * sinc, closing the heading row plus 48 row slots, whether or not
        ' this page fills them.
        e.Graphics.DrawLine(Pens.Black, X1, lineY + sinc, X15, lineY + sinc)

        Dim yy As Integer
        Dim ye As Integer

        ' Every vertical line runs from the top rule to the bottom rule, so the full grid is drawn
        ' on each page.
        yy = y + sinc * bline
        ye = lineY + sinc

        e.Graphics.DrawLine(Pens.Black, X1, yy, X1, ye)
        e.Graphics.DrawLine(Pens.Black, X2, yy, X2, ye)
        e.Graphics.DrawLine(Pens.Black, X3, yy, X3, ye)
        e.Graphics.DrawLine(Pens.Black, X4, yy, X4, ye)
        e.Graphics.DrawLine(Pens.Black, X5, yy, X5, ye)
        e.Graphics.DrawLine(Pens.Black, X6, yy, X6, ye)
        e.Graphics.DrawLine(Pens.Black, X7, yy, X7, ye)
        e.Graphics.DrawLine(Pens.Black, X8, yy, X8, ye)
        e.Graphics.DrawLine(Pens.Black, X9, yy, X9, ye)
        e.Graphics.DrawLine(Pens.Black, X10, yy, X10, ye)
        e.Graphics.DrawLine(Pens.Black, X11, yy, X11, ye)
        e.Graphics.DrawLine(Pens.Black, X12, yy, X12, ye)
        e.Graphics.DrawLine(Pens.Black, X13, yy, X13, ye)
        e.Graphics.DrawLine(Pens.Black, X14, yy, X14, ye)
        e.Graphics.DrawLine(Pens.Black, X15, yy, X15, ye)

        lineY = y + sinc * bline

        e.Graphics.DrawString("", fnt2, Brushes.Black, X1, lineY)
        ' Headings run April through March, matching sum1(0) to sum1(11), with the year total
        ' under X14.
        e.Graphics.DrawString("４月", fnt2, Brushes.Black, X2, lineY)
        e.Graphics.DrawString("５月", fnt2, Brushes.Black, X3, lineY)
        e.Graphics.DrawString("６月", fnt2, Brushes.Black, X4, lineY)
        e.Graphics.DrawString("７月", fnt2, Brushes.Black, X5, lineY)
        e.Graphics.DrawString("８月", fnt2, Brushes.Black, X6, lineY)
        e.Graphics.DrawString("９月", fnt2, Brushes.Black, X7, lineY)
        e.Graphics.DrawString("１０月", fnt2, Brushes.Black, X8, lineY)
        e.Graphics.DrawString("１１月", fnt2, Brushes.Black, X9, lineY)
        e.Graphics.DrawString("１２月", fnt2, Brushes.Black, X10, lineY)
        e.Graphics.DrawString("１月", fnt2, Brushes.Black, X11, lineY)
        e.Graphics.DrawString("２月", fnt2, Brushes.Black, X12, lineY)
        e.Graphics.DrawString("３月", fnt2, Brushes.Black, X13, lineY)
        e.Graphics.DrawString("合　計", fnt2, Brushes.Black, X14, lineY)
        ' Data rows start in row slot 3, just under the headings.
        bline = 3

        ' Continues from the row where the previous page stopped.
        For i1 = startIndex To DBcount1 - 1
            ' The extra 3 units lower the text below the rule above it; the separator at lineY +
            ' sinc - 3 cancels that offset and lands on y + sinc * (bline + 1), the top of the
            ' next slot.
            lineY = y + sinc * bline + 3

            e.Graphics.DrawString(DB1(i1).sData, fnt2, Brushes.Black, X1, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(0), fnt2, Brushes.Black, X2, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(1), fnt2, Brushes.Black, X3, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(2), fnt2, Brushes.Black, X4, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(3), fnt2, Brushes.Black, X5, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(4), fnt2, Brushes.Black, X6, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(5), fnt2, Brushes.Black, X7, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(6), fnt2, Brushes.Black, X8, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(7), fnt2, Brushes.Black, X9, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(8), fnt2, Brushes.Black, X10, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(9), fnt2, Brushes.Black, X11, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(10), fnt2, Brushes.Black, X12, lineY)
            e.Graphics.DrawString(DB1(i1).sum1(11), fnt2, Brushes.Black, X13, lineY)
            ' sum1(12) is never assigned for rows built from the m_tucho queries, since those fill
            ' only twelve months.
            e.Graphics.DrawString(DB1(i1).sum1(12), fnt2, Brushes.Black, X14, lineY)
            e.Graphics.DrawLine(Pens.Black, X1, lineY + sinc - 3, X15, lineY + sinc - 3)
            If DB1(i1).breakpoint = 1 Then
                ' Rows flagged with breakpoint 1 get the 3-unit pen drawn over the thin rule,
                ' marking the end of a section.
                e.Graphics.DrawLine(thickPen, X1, lineY + sinc - 3, X15, lineY + sinc - 3)
            End If

            bline = bline + 1
            ' Advanced per row so that after a page break the next PrintPage call resumes at the
            ' following row.
            startIndex = startIndex + 1
            printCount += 1

            '改行してもよい状態になれば、改行して指定行数まで印刷
            If i1 <> DBcount1 - 1 AndAlso printCount = DB_LINE Then

                ' 改ページする場合
                e.HasMorePages = True
                fnt2.Dispose()
                thickPen.Dispose()

                Return
            End If
        Next

        e.HasMorePages = False
        ' Reset so the next print or preview starts from row 0.
        startIndex = 0
        fnt2.Dispose()
        thickPen.Dispose()

    End Sub

    ''' <summary>
    ''' Fills DB1 in print order: one row per income name, income total, one row per expense
    ''' category paid from the account, the account-expense total, the cash expense row, the total
    ''' of all expenses, income minus expenses, one row per savings-book name and finally the grand
    ''' total of the savings books.
    ''' </summary>
    Private Sub Getmeisai()

        Dim hei As Integer = 0
        Dim shokei1 As Integer = 0
        Dim shokei2 As Integer = 0
        Dim dyear As String
        Dim nyear As String
        Dim SqlCom As SqlCommand
        Dim sqrdr As SqlDataReader

        ' Without a selection DB1 and DBcount1 keep their previous contents.
        If ComboBox1.SelectedIndex = -1 Then
            Exit Sub
        End If

        dyear = ComboBox1.Text
        ' For a selected year N, nyear is N + 1; the combo box holds only numbers, so CInt
        ' succeeds.
        nyear = CStr(CInt(ComboBox1.Text) + 1)

        SqlCom = Cn.CreateCommand()
        ' Both parameters are added once and shared by every query below; only CommandText changes
        ' between queries.
        SqlCom.Parameters.Add("@dyear", SqlDbType.NVarChar).Value = dyear
        SqlCom.Parameters.Add("@nyear", SqlDbType.NVarChar).Value = nyear
        ' Groups income by name; each month bound is text made of the year followed by a fixed
        ' month-day suffix, itm1 to itm9 use dyear for April to December, itm10 to itm12 use nyear
        ' for January to March, and itm13 spans the whole period.
        SqlCom.CommandText = "Select syu_name, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年04月01日' AND syu_date  <= @dyear + N'年04月31日' THEN syu_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年05月01日' AND syu_date  <= @dyear + N'年05月31日' THEN syu_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年06月01日' AND syu_date  <= @dyear + N'年06月31日' THEN syu_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年07月01日' AND syu_date  <= @dyear + N'年07月31日' THEN syu_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年08月01日' AND syu_date  <= @dyear + N'年08月31日' THEN syu_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年09月01日' AND syu_date  <= @dyear + N'年09月31日' THEN syu_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年10月01日' AND syu_date  <= @dyear + N'年10月31日' THEN syu_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年11月01日' AND syu_date  <= @dyear + N'年11月31日' THEN syu_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年12月01日' AND syu_date  <= @dyear + N'年12月31日' THEN syu_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN syu_date >= @nyear + N'年01月01日' AND syu_date  <= @nyear + N'年01月31日' THEN syu_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN syu_date >= @nyear + N'年02月01日' AND syu_date  <= @nyear + N'年02月31日' THEN syu_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN syu_date >= @nyear + N'年03月01日' AND syu_date  <= @nyear + N'年03月31日' THEN syu_kin ELSE 0 END) AS itm12, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年04月01日' AND syu_date  <= @nyear + N'年03月31日' THEN syu_kin ELSE 0 END) AS itm13 " &
            "From m_syunyu " &
            "WHERE syu_date >= @dyear + N'年04月01日' AND syu_date  <= @nyear + N'年03月31日' " &
            " Group By syu_name"
        ' Each reader is closed before the next ExecuteReader, since the connection string does
        ' not enable multiple active result sets.
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        hei = 0
        Do While sqrdr.Read()
            ' The array grows by one element per row read.
            ReDim Preserve DB1(hei)
            DB1(hei).sData = sqrdr("syu_name").ToString
            ' Bound 13 creates 14 slots; only 0 to 12 are filled.
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 13
                ' A sum of 1234567 becomes "1,234,567" and is padded with three leading spaces to
                ' 12 characters so the amounts line up in each column.
                DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
            Next
            DB1(hei).breakpoint = 0
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Same sums with no GROUP BY, so exactly one row comes back even when nothing matches; the
        ' sums are then NULL.
        SqlCom.CommandText = "Select  SUM(CASE WHEN syu_date >= @dyear + N'年04月01日' AND syu_date  <= @dyear + N'年04月31日' THEN syu_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年05月01日' AND syu_date  <= @dyear + N'年05月31日' THEN syu_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年06月01日' AND syu_date  <= @dyear + N'年06月31日' THEN syu_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年07月01日' AND syu_date  <= @dyear + N'年07月31日' THEN syu_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年08月01日' AND syu_date  <= @dyear + N'年08月31日' THEN syu_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年09月01日' AND syu_date  <= @dyear + N'年09月31日' THEN syu_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年10月01日' AND syu_date  <= @dyear + N'年10月31日' THEN syu_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年11月01日' AND syu_date  <= @dyear + N'年11月31日' THEN syu_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年12月01日' AND syu_date  <= @dyear + N'年12月31日' THEN syu_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN syu_date >= @nyear + N'年01月01日' AND syu_date  <= @nyear + N'年01月31日' THEN syu_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN syu_date >= @nyear + N'年02月01日' AND syu_date  <= @nyear + N'年02月31日' THEN syu_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN syu_date >= @nyear + N'年03月01日' AND syu_date  <= @nyear + N'年03月31日' THEN syu_kin ELSE 0 END) AS itm12, " &
            "SUM(CASE WHEN syu_date >= @dyear + N'年04月01日' AND syu_date  <= @nyear + N'年03月31日' THEN syu_kin ELSE 0 END) AS itm13 " &
            "From m_syunyu " &
            "WHERE syu_date >= @dyear + N'年04月01日' AND syu_date  <= @nyear + N'年03月31日' "
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = "合　　計"
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 13
                ' A NULL sum arrives as DBNull, whose ToString is "", so that slot is skipped and
                ' left as Nothing.
                If sqrdr("itm" & nn).ToString <> "" Then
                    DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
                End If
            Next
            DB1(hei).breakpoint = 1
            ' Remembers the income total row for the income-minus-expense row.
            shokei2 = hei
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Expenses from the account, grouped by CD1, CD2 and CD3 and joined to m_kamoku3 for the
        ' CD3_name label; the inner join drops groups that have no matching m_kamoku3 row.
        SqlCom.CommandText = "Select m_kamoku3.CD1,m_kamoku3.CD2,m_kamoku3.CD3,CD3_name,  itm1, itm2, itm3, itm4, itm5, itm6, itm7, itm8, itm9, itm10, itm11, itm12, itm13 " &
            "From m_kamoku3 " &
            "Join ( Select CD1, CD2, CD3, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @dyear + N'年04月31日' THEN shi_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年05月01日' AND shi_date  <= @dyear + N'年05月31日' THEN shi_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年06月01日' AND shi_date  <= @dyear + N'年06月31日' THEN shi_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年07月01日' AND shi_date  <= @dyear + N'年07月31日' THEN shi_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年08月01日' AND shi_date  <= @dyear + N'年08月31日' THEN shi_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年09月01日' AND shi_date  <= @dyear + N'年09月31日' THEN shi_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年10月01日' AND shi_date  <= @dyear + N'年10月31日' THEN shi_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年11月01日' AND shi_date  <= @dyear + N'年11月31日' THEN shi_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年12月01日' AND shi_date  <= @dyear + N'年12月31日' THEN shi_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年01月01日' AND shi_date  <= @nyear + N'年01月31日' THEN shi_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年02月01日' AND shi_date  <= @nyear + N'年02月31日' THEN shi_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年03月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm12, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm13 " &
            "From m_shisyutu " &
            "Where shi_kouza = N'口座' AND shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' " &
            " Group By CD1, CD2, CD3 " &
            ") AS TB1 On m_kamoku3.CD1 = TB1.CD1 " &
            "And m_kamoku3.CD2 = TB1.CD2 " &
            "And m_kamoku3.CD3 = TB1.CD3"
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = sqrdr("CD3_name").ToString
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 13
                DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
            Next
            DB1(hei).breakpoint = 0
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Total of the account expenses; grouping by shi_kouza means no row at all is returned
        ' when nothing matches.
        SqlCom.CommandText = "Select  SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @dyear + N'年04月31日' THEN shi_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年05月01日' AND shi_date  <= @dyear + N'年05月31日' THEN shi_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年06月01日' AND shi_date  <= @dyear + N'年06月31日' THEN shi_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年07月01日' AND shi_date  <= @dyear + N'年07月31日' THEN shi_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年08月01日' AND shi_date  <= @dyear + N'年08月31日' THEN shi_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年09月01日' AND shi_date  <= @dyear + N'年09月31日' THEN shi_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年10月01日' AND shi_date  <= @dyear + N'年10月31日' THEN shi_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年11月01日' AND shi_date  <= @dyear + N'年11月31日' THEN shi_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年12月01日' AND shi_date  <= @dyear + N'年12月31日' THEN shi_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年01月01日' AND shi_date  <= @nyear + N'年01月31日' THEN shi_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年02月01日' AND shi_date  <= @nyear + N'年02月31日' THEN shi_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年03月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm12, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm13 " &
            "From m_shisyutu " &
            "Where shi_kouza = N'口座' AND shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' " &
            " Group By shi_kouza"
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = "合　　計"
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 13
                If sqrdr("itm" & nn).ToString <> "" Then
                    DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
                End If
            Next
            DB1(hei).breakpoint = 1
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Cash expenses as one labelled row; like the previous query it returns zero or one row.
        SqlCom.CommandText = "Select  SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @dyear + N'年04月31日' THEN shi_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年05月01日' AND shi_date  <= @dyear + N'年05月31日' THEN shi_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年06月01日' AND shi_date  <= @dyear + N'年06月31日' THEN shi_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年07月01日' AND shi_date  <= @dyear + N'年07月31日' THEN shi_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年08月01日' AND shi_date  <= @dyear + N'年08月31日' THEN shi_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年09月01日' AND shi_date  <= @dyear + N'年09月31日' THEN shi_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年10月01日' AND shi_date  <= @dyear + N'年10月31日' THEN shi_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年11月01日' AND shi_date  <= @dyear + N'年11月31日' THEN shi_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年12月01日' AND shi_date  <= @dyear + N'年12月31日' THEN shi_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年01月01日' AND shi_date  <= @nyear + N'年01月31日' THEN shi_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年02月01日' AND shi_date  <= @nyear + N'年02月31日' THEN shi_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年03月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm12, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm13 " &
            "From m_shisyutu " &
            "Where shi_kouza = N'現金' AND shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' " &
            " Group By shi_kouza"
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = "現金支出"
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 13
                DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
            Next
            DB1(hei).breakpoint = 1
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Total of all expenses regardless of shi_kouza; without GROUP BY it always returns one
        ' row.
        SqlCom.CommandText = "Select  SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @dyear + N'年04月31日' THEN shi_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年05月01日' AND shi_date  <= @dyear + N'年05月31日' THEN shi_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年06月01日' AND shi_date  <= @dyear + N'年06月31日' THEN shi_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年07月01日' AND shi_date  <= @dyear + N'年07月31日' THEN shi_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年08月01日' AND shi_date  <= @dyear + N'年08月31日' THEN shi_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年09月01日' AND shi_date  <= @dyear + N'年09月31日' THEN shi_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年10月01日' AND shi_date  <= @dyear + N'年10月31日' THEN shi_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年11月01日' AND shi_date  <= @dyear + N'年11月31日' THEN shi_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年12月01日' AND shi_date  <= @dyear + N'年12月31日' THEN shi_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年01月01日' AND shi_date  <= @nyear + N'年01月31日' THEN shi_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年02月01日' AND shi_date  <= @nyear + N'年02月31日' THEN shi_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN shi_date >= @nyear + N'年03月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm12, " &
            "SUM(CASE WHEN shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' THEN shi_kin ELSE 0 END) AS itm13 " &
            "From m_shisyutu " &
            "WHERE shi_date >= @dyear + N'年04月01日' AND shi_date  <= @nyear + N'年03月31日' "
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = "支出計"
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 13
                If sqrdr("itm" & nn).ToString <> "" Then
                    DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
                End If
            Next
            ' Remembers the total-expense row for the income-minus-expense row.
            shokei1 = hei
            DB1(hei).breakpoint = 1
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Computed in code, not by a query: each month's text from the income total row shokei2
        ' and the expense total row shokei1 is converted back with CInt and subtracted, so income
        ' 300,000 and expenses 250,000 give 50,000.
        ReDim Preserve DB1(hei)
        DB1(hei).sData = "収　　支"
        ReDim DB1(hei).sum1(13)
        For nn = 1 To 13
            DB1(hei).sum1(nn - 1) = (CInt(DB1(shokei2).sum1(nn - 1)) - CInt(DB1(shokei1).sum1(nn - 1))).ToString("#,##0").PadLeft(12)
        Next
        DB1(hei).breakpoint = 1
        hei = hei + 1
        DBcount1 = hei


        ' Savings-book rows grouped by tu_name with only twelve monthly sums and no year-total
        ' column.
        SqlCom.CommandText = "Select tu_name, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年04月01日' AND tu_date  <= @dyear + N'年04月31日' THEN tu_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年05月01日' AND tu_date  <= @dyear + N'年05月31日' THEN tu_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年06月01日' AND tu_date  <= @dyear + N'年06月31日' THEN tu_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年07月01日' AND tu_date  <= @dyear + N'年07月31日' THEN tu_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年08月01日' AND tu_date  <= @dyear + N'年08月31日' THEN tu_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年09月01日' AND tu_date  <= @dyear + N'年09月31日' THEN tu_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年10月01日' AND tu_date  <= @dyear + N'年10月31日' THEN tu_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年11月01日' AND tu_date  <= @dyear + N'年11月31日' THEN tu_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年12月01日' AND tu_date  <= @dyear + N'年12月31日' THEN tu_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN tu_date >= @nyear + N'年01月01日' AND tu_date  <= @nyear + N'年01月31日' THEN tu_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN tu_date >= @nyear + N'年02月01日' AND tu_date  <= @nyear + N'年02月31日' THEN tu_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN tu_date >= @nyear + N'年03月01日' AND tu_date  <= @nyear + N'年03月31日' THEN tu_kin ELSE 0 END) AS itm12 " &
            "From m_tucho " &
            "WHERE tu_date >= @dyear + N'年04月01日' AND tu_date  <= @nyear + N'年03月31日' " &
            " Group By tu_name"
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = sqrdr("tu_name").ToString
            ReDim DB1(hei).sum1(13)
            ' Only twelve columns are read, matching the query's itm1 to itm12.
            For nn = 1 To 12
                DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
            Next
            DB1(hei).breakpoint = 0
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()


        ' Grand total of the savings books; without GROUP BY it always returns one row.
        SqlCom.CommandText = "Select  SUM(CASE WHEN tu_date >= @dyear + N'年04月01日' AND tu_date  <= @dyear + N'年04月31日' THEN tu_kin ELSE 0 END) AS itm1, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年05月01日' AND tu_date  <= @dyear + N'年05月31日' THEN tu_kin ELSE 0 END) AS itm2, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年06月01日' AND tu_date  <= @dyear + N'年06月31日' THEN tu_kin ELSE 0 END) AS itm3, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年07月01日' AND tu_date  <= @dyear + N'年07月31日' THEN tu_kin ELSE 0 END) AS itm4, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年08月01日' AND tu_date  <= @dyear + N'年08月31日' THEN tu_kin ELSE 0 END) AS itm5, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年09月01日' AND tu_date  <= @dyear + N'年09月31日' THEN tu_kin ELSE 0 END) AS itm6, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年10月01日' AND tu_date  <= @dyear + N'年10月31日' THEN tu_kin ELSE 0 END) AS itm7, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年11月01日' AND tu_date  <= @dyear + N'年11月31日' THEN tu_kin ELSE 0 END) AS itm8, " &
            "SUM(CASE WHEN tu_date >= @dyear + N'年12月01日' AND tu_date  <= @dyear + N'年12月31日' THEN tu_kin ELSE 0 END) AS itm9, " &
            "SUM(CASE WHEN tu_date >= @nyear + N'年01月01日' AND tu_date  <= @nyear + N'年01月31日' THEN tu_kin ELSE 0 END) AS itm10, " &
            "SUM(CASE WHEN tu_date >= @nyear + N'年02月01日' AND tu_date  <= @nyear + N'年02月31日' THEN tu_kin ELSE 0 END) AS itm11, " &
            "SUM(CASE WHEN tu_date >= @nyear + N'年03月01日' AND tu_date  <= @nyear + N'年03月31日' THEN tu_kin ELSE 0 END) AS itm12 " &
            "From m_tucho " &
            "WHERE tu_date >= @dyear + N'年04月01日' AND tu_date  <= @nyear + N'年03月31日' "
        sqrdr = SqlCom.ExecuteReader()
        SqlCom.Dispose()
        Do While sqrdr.Read()
            ReDim Preserve DB1(hei)
            DB1(hei).sData = "総　　計"
            ReDim DB1(hei).sum1(13)
            For nn = 1 To 12
                If sqrdr("itm" & nn).ToString <> "" Then
                    DB1(hei).sum1(nn - 1) = CInt(sqrdr("itm" & nn)).ToString("#,##0").PadLeft(12)
                End If
            Next
            DB1(hei).breakpoint = 1
            hei = hei + 1
        Loop
        DBcount1 = hei
        sqrdr.Close()

        ' Re-enables printing once the data is built.
        Button1.Enabled = True


    End Sub

End Class
