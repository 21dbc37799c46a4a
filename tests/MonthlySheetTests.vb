Imports 月間家計簿印刷

''' <summary>月間家計簿印刷: the year in ComboBox1 (index 1 is this year) and the month in ComboBox2 (index 3 is 04).</summary>
Public Class MonthlySheetTests
    ''' <summary>
    ''' Current calendar year; with month index 3 the sheets cover April of Y.
    ''' </summary>
    Private ReadOnly Y As Integer = Year(Now)

    ''' <summary>
    ''' Each row is account (口座) spending under third code 01; cd1 '02' rows land in DB1 and '01'
    ''' rows in DB2.
    ''' </summary>
    Private Sub Spend(sheet As Sheet, day As String, cd1 As String, cd2 As String, kin As Integer)
        sheet.Execute("INSERT INTO m_shisyutu VALUES (@p0, @p1, @p2, '01', @p3, N'口座')", day, cd1, cd2, kin)
    End Sub

    <Fact>
    Public Sub PrintsTheMonthsVariableAndFixedCostsByDay()
        Using sheet As New Sheet(New Form1)
            Spend(sheet, Sheet.Day(Y, 4, 3), "02", "21", 5000)
            Spend(sheet, Sheet.Day(Y, 4, 15), "02", "30", 10000)
            Spend(sheet, Sheet.Day(Y, 4, 10), "01", "01", 80000)
            sheet.Getmeisai(1, 3)

            Dim variable = sheet.Rows("DB1", "DBcount1")
            Dim fixedCosts = sheet.Rows("DB2", "DBcount2")
            Assert.Equal({Sheet.Day(Y, 4, 3), Sheet.Day(Y, 4, 15), "合　　計"}, variable.Select(Function(r) r(0)))
            ' Codes 21 to 30 fill cells 1 to 10, so 02-21 lands in cell 1 and 02-30 in cell 10;
            ' cell 11 is the total, 15,000.
            Assert.Equal({"合　　計", "5,000", "0", "0", "0", "0", "0", "0", "0", "0", "10,000", "15,000", ""}, variable(2))
            Assert.Equal({Sheet.Day(Y, 4, 10), "合　　計"}, fixedCosts.Select(Function(r) r(0)))
            ' Cell 10 of a fixed-cost row is its total.
            Assert.Equal("80,000", fixedCosts(1)(10))
            Assert.Equal(1, sheet.Preview())
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyMonthGivesNoRows()
        Using sheet As New Sheet(New Form1)
            sheet.Getmeisai(1, 3)
            ' An empty month yields no rows at all, not even a total.
            Assert.Equal({0, 0}, {CInt(sheet("DBcount1")), CInt(sheet("DBcount2"))})
        End Using
    End Sub

    <Fact>
    Public Sub OnlyTheDaysOfTheChosenMonthAreTaken()
        Using sheet As New Sheet(New Form1)
            For Each day In {Sheet.Day(Y, 3, 31), Sheet.Day(Y, 4, 1), Sheet.Day(Y, 4, 30), Sheet.Day(Y, 5, 1)}
                Spend(sheet, day, "02", "21", 1)
            Next
            sheet.Getmeisai(1, 3)

            ' Both ends of April stay; March 31 and May 1 drop out.
            Assert.Equal({Sheet.Day(Y, 4, 1), Sheet.Day(Y, 4, 30), "合　　計"}, sheet.Rows("DB1", "DBcount1").Select(Function(r) r(0)))
        End Using
    End Sub

    <Fact>
    Public Sub CodesFillTheirColumnsAndTheDayTotalCountsEveryCode()
        Using sheet As New Sheet(New Form1)
            Dim day = Sheet.Day(Y, 4, 5)
            For i = 1 To 10
                Spend(sheet, day, "02", (20 + i).ToString(), i)
                Spend(sheet, day, "01", i.ToString("00"), i)
            Next
            Spend(sheet, day, "02", "40", 100)
            sheet.Getmeisai(1, 3)

            ' Cell 11 is 155: the 55 from codes 21 to 30 plus 100 under code 40, which has no
            ' column but still counts.
            Assert.Equal({"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "155"}, sheet.Rows("DB1", "DBcount1")(0).Skip(1).Take(11))
            ' Fixed codes 01 to 09 get cells 1 to 9; code 10 has none, yet its 10 is in the total
            ' 45 + 10 = 55.
            Assert.Equal({"1", "2", "3", "4", "5", "6", "7", "8", "9", "55"}, sheet.Rows("DB2", "DBcount2")(0).Skip(1).Take(10))
        End Using
    End Sub

    <Fact>
    Public Sub WithNoMonthChosenNothingIsQueried()
        Using sheet As New Sheet(New Form1)
            Spend(sheet, Sheet.Day(Y, 4, 5), "02", "21", 1)
            ' Month -1 leaves nothing selected, so both counts stay 0 despite the April row.
            sheet.Getmeisai(1, -1)
            Assert.Equal({0, 0}, {CInt(sheet("DBcount1")), CInt(sheet("DBcount2"))})
        End Using
    End Sub
End Class
