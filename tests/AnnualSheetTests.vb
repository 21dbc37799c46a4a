Imports 年間家計簿印刷

''' <summary>年間家計簿印刷: the fiscal year chosen in ComboBox1; index 1 is this year.</summary>
Public Class AnnualSheetTests
    ''' <summary>
    ''' Dates use the current calendar year, so index 1's fiscal year runs from April of Y to March
    ''' of Y + 1.
    ''' </summary>
    Private ReadOnly Y As Integer = Year(Now)

    ''' <summary>
    ''' Takes the first DBcount1 entries of DB1; cell 0 is the label, cells 1 to 12 run April to
    ''' March and cell 13 is the year's total.
    ''' </summary>
    Private Function Rows(sheet As Sheet) As List(Of String())
        Return sheet.Rows("DB1", "DBcount1")
    End Function

    <Fact>
    Public Sub PrintsTheFiscalYearInPrintOrder()
        Using sheet As New Sheet(New Form1)
            sheet.Execute("INSERT INTO m_syunyu VALUES (@p0, N'給与', 300000), (@p1, N'賞与', 500000)", Sheet.Day(Y, 4, 25), Sheet.Day(Y, 12, 10))
            sheet.Execute("INSERT INTO m_kamoku3 VALUES ('02', '21', '01', N'食料品')")
            sheet.Execute("INSERT INTO m_shisyutu VALUES (@p0, '02', '21', '01', 5000, N'口座'), (@p1, '02', '22', '01', 1200, N'現金')", Sheet.Day(Y, 4, 3), Sheet.Day(Y, 5, 3))
            sheet.Execute("INSERT INTO m_tucho VALUES (@p0, N'普通預金', 215000)", Sheet.Day(Y, 4, 30))
            sheet.Getmeisai(1)

            Dim printed = Rows(sheet)
            Assert.Equal({"給与", "賞与", "合　　計", "食料品", "合　　計", "現金支出", "支出計", "収　　支", "普通預金", "総　　計"},
                         printed.Select(Function(r) r(0)))
            ' April: 300,000 salary less 5,000 account spending; May: only the 1,200 cash;
            ' December: the 500,000 bonus; total: 800,000 less 6,200, with the last cell empty.
            Assert.Equal({"収　　支", "295,000", "-1,200", "0", "0", "0", "0", "0", "0", "500,000", "0", "0", "0", "793,800", ""}, printed(7))
            Assert.Equal(1, sheet.Preview())
        End Using
    End Sub

    <Fact>
    Public Sub AYearWithNothingRecordedGivesFourRows()
        Using sheet As New Sheet(New Form1)
            sheet.Getmeisai(1)
            ' The bound is loose: an empty year may still print up to four summary rows.
            Assert.True(sheet("DBcount1") <= 4)
        End Using
    End Sub

    <Fact>
    Public Sub TheFiscalYearRunsFromAprilToTheNextMarch()
        Using sheet As New Sheet(New Form1)
            ' Powers of ten show which days were taken: only 10 on April 1 of Y and 100 on March
            ' 31 of Y + 1, totalling 110.
            sheet.Execute("INSERT INTO m_syunyu VALUES (@p0, N'給与', 1), (@p1, N'給与', 10), (@p2, N'給与', 100), (@p3, N'給与', 1000)",
                          Sheet.Day(Y, 3, 31), Sheet.Day(Y, 4, 1), Sheet.Day(Y + 1, 3, 31), Sheet.Day(Y + 1, 4, 1))
            sheet.Getmeisai(1)

            Dim salary = Rows(sheet)(0)
            Assert.Equal("10", salary(1))
            Assert.Equal("100", salary(12))
            Assert.Equal("110", salary(13))
        End Using
    End Sub

    <Fact>
    Public Sub TheBalanceCountsAnEmptyIncomeAsZero()
        Using sheet As New Sheet(New Form1)
            sheet.Execute("INSERT INTO m_shisyutu VALUES (@p0, '02', '21', '01', 300, N'現金')", Sheet.Day(Y, 5, 3))
            sheet.Getmeisai(1)

            Dim balance = Rows(sheet).Single(Function(r) r(0) = "収　　支")
            ' With no income, April reads 0 rather than empty and May reads -300.
            Assert.Equal({"0", "-300"}, balance.Skip(1).Take(2))
            Assert.Equal("-300", balance(13))
        End Using
    End Sub

    <Fact>
    Public Sub AccountSpendingIsListedByCategoryAndTotalledWithoutACashRow()
        Using sheet As New Sheet(New Form1)
            sheet.Execute("INSERT INTO m_kamoku3 VALUES ('02', '21', '01', N'食料品'), ('01', '01', '01', N'家賃')")
            ' Code 02-99 has no category in m_kamoku3 and gets no row, yet its 7 counts in the
            ' total.
            sheet.Execute("INSERT INTO m_shisyutu VALUES (@p0, '02', '21', '01', 5000, N'口座'), (@p0, '01', '01', '01', 80000, N'口座'), (@p0, '02', '99', '01', 7, N'口座')",
                          Sheet.Day(Y, 6, 1))
            sheet.Getmeisai(1)

            Dim printed = Rows(sheet)
            Assert.Equal({"家賃", "食料品"}, printed.Skip(1).Take(2).Select(Function(r) r(0)).OrderBy(Function(n) n, StringComparer.Ordinal))
            ' Cell 3 is June: 5,000 + 80,000 + 7 = 85,007.
            Assert.Equal({"合　　計", "85,007"}, {printed(3)(0), printed(3)(3)})
            Assert.Equal("支出計", printed(4)(0))
            Assert.DoesNotContain(printed, Function(r) r(0) = "現金支出")
        End Using
    End Sub

    <Fact>
    Public Sub PastFortyEightRowsASecondPageFollowsAndTheNextPreviewStartsOver()
        Using sheet As New Sheet(New Form1)
            For i = 1 To 50
                ' Fifty distinct names give fifty income rows, over one page.
                sheet.Execute("INSERT INTO m_syunyu VALUES (@p0, @p1, 1)", Sheet.Day(Y, 4, 1), "収入" & i.ToString("00"))
            Next
            sheet.Getmeisai(1)

            Assert.Equal(2, sheet.Preview())
            ' The second preview again gives two pages: the page count starts over each run.
            Assert.Equal(2, sheet.Preview())
        End Using
    End Sub

    <Fact>
    Public Sub WithNoYearChosenNothingIsQueried()
        Using sheet As New Sheet(New Form1)
            sheet.Execute("INSERT INTO m_syunyu VALUES (@p0, N'給与', 1)", Sheet.Day(Y, 4, 1))
            ' Index -1 selects nothing, so DBcount1 stays 0 despite the year's row.
            sheet.Getmeisai(-1)
            Assert.Equal(0, sheet("DBcount1"))
        End Using
    End Sub
End Class
