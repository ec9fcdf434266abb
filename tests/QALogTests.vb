''' <summary>The QA log: its rows, and the cells that its spreadsheet formulas point at.</summary>
Public Class QALogTests
    Inherits HostTest

    <Fact>
    Public Sub QALogWritesTheRowsOfEachCall()
        Dim mm As New FixedAmountMoneyManager With {.QALog = True, .PriceBars = FourBars()}
        mm.InstRec.Symbol = "EURUSD"
        mm.InstRec.AssetClass = exAssetClass.Forex
        ' WriteToQALog appends, so the file is deleted first to keep rows of earlier runs out of
        ' the comparison.
        File.Delete(mm.LogFileName)
        mm.ApplyMM(50, 0, 1.25)
        ' The header shows the date of bar 0, the newest bar. Units 160 is 10000 / (50 * 1.25),
        ' and the final empty entry is a blank line written after the Units row.
        Assert.Equal({"**** Fixed Amount by Price for EURUSD on 20260104 0000", "Fixed Amount" & vbTab & "10000", "Strike Price" & vbTab & "50",
                      "Basis" & vbTab & "50", "Exchange Rate" & vbTab & "1.25", "Round To Nearest" & vbTab & "1", "Units" & vbTab & "160", ""},
                     File.ReadAllLines(mm.LogFileName))
    End Sub

    <Fact>
    Public Sub ATRFormulasPointAtTheirRowsAfterEarlierRuns()
        Dim amount As New FixedAmountWithATRRiskMoneyManager With {.QALog = True, .PriceBars = FourBars()}
        Dim fraction As New FixedFractionalWithATRRiskMoneyManager With {.QALog = True, .PriceBars = FourBars()}
        ' One delete is enough because both strategies share a log file, as checked below.
        File.Delete(amount.LogFileName)
        For Each mm As pmMoneyManagementBase In {fraction, amount}
            mm.SetParameterValue("ATR Lookback", 3)
            mm.InstRec.PointValue = 50
        Next
        amount.SetParameterValue("ATR Multiplier", 2)
        ' The fractional run goes first, so the second run's formulas must point at rows below the
        ' first run's.
        fraction.ApplyMM(104, 100000, 1)
        amount.ApplyMM(104, 0, 1)
        Assert.Equal(fraction.LogFileName, amount.LogFileName)

        Dim rows = ReadGrid(amount.LogFileName)
        ' Column G of each XL ATR row holds the average formula, and each run writes one such row.
        Dim averages = rows.Where(Function(row) row(0) = "XL ATR").Select(Function(row) row(6)).ToList()
        Assert.Equal(2, averages.Count)
        For Each formula In averages
            Dim range = CellRefs(formula)
            ' The row above the first referenced cell is the header of the bar table, and each
            ' referenced cell holds a true range of 4.
            Assert.Equal("Date", Cell(rows, "A" & (range(0).Row - 1)))
            Assert.Equal({"4", "4", "4"}, Enumerable.Range(range(0).Row, range(1).Row - range(0).Row + 1).Select(Function(n) Cell(rows, "G" & n)))
        Next
        ' Single also requires exactly one Calculated row in the shared file.
        Dim calculated = rows.Single(Function(row) row(0).StartsWith("Calculated"))(1)
        Dim refs = CellRefs(calculated)
        Assert.Equal({"Fixed Amount", "PM ATR", "Multiple", "Point Value"}, refs.Select(Function(r) rows(r.Row - 1)(0)))
        Dim values = refs.Select(Function(r) Double.Parse(Cell(rows, r.Text), CultureInfo.InvariantCulture)).ToArray()
        ' 10000 / (4 * 2 * 50) = 25, the quantity the fixed amount run returned.
        Assert.Equal(25, values(0) / (values(1) * values(2) * values(3)))
    End Sub

    <Fact>
    Public Sub StandardDeviationFormulasCoverAShortHistory()
        Dim mm As New FixedFractionalWithStdDeviationRiskMoneyManager With {.QALog = True, .PriceBars = FourBars()}
        ' A lookback of 5 exceeds the four bars given, so the log can only cover the closes that
        ' exist.
        mm.SetParameterValue("STD Lookback", 5)
        mm.InstRec.PointValue = 50
        File.Delete(mm.LogFileName)
        Dim r = mm.ApplyMM(104, 100000, 1)

        Dim rows = ReadGrid(mm.LogFileName)
        Assert.Equal("Closing price array of 4 bars", rows(1)(0))
        Dim range = CellRefs(rows.Single(Function(row) row(0) = "XL StdDev")(4))
        ' The referenced column E cells list the closes oldest first.
        Assert.Equal({"98", "100", "102", "104"}, Enumerable.Range(range(0).Row, range(1).Row - range(0).Row + 1).Select(Function(n) Cell(rows, "E" & n)))
        Dim refs = CellRefs(rows.Single(Function(row) row(0).StartsWith("Calculated"))(1))
        Assert.Equal({"PctRisk", "Equity", "PM StdDev", "Multiple", "Point Value"}, refs.Select(Function(c) rows(c.Row - 1)(0)))
        Dim values = refs.Select(Function(c) Double.Parse(Cell(rows, c.Text), CultureInfo.InvariantCulture)).ToArray()
        ' 5000 / (2.582 * 1 * 50) is 38.7, which rounds to the returned 39.
        Assert.Equal(r.MMContracts, Math.Round(values(0) * values(1) / (values(2) * values(3) * values(4))))
    End Sub

    Private Shared Function ReadGrid(ByVal fileName As String) As String()()
        Return File.ReadAllLines(fileName).Select(Function(line) line.Split(ControlChars.Tab)).ToArray()
    End Function

    ''' <summary>The cell references of a formula, such as G12, with their row numbers.</summary>
    Private Shared Function CellRefs(ByVal formula As String) As List(Of (Text As String, Row As Integer))
        ' Each match is one column letter and its row digits: "G12" gives text "G12" and row 12.
        Return Regex.Matches(formula, "([A-Z])(\d+)").Cast(Of Match)().Select(Function(m) (m.Value, Integer.Parse(m.Groups(2).Value))).ToList()
    End Function

    Private Shared Function Cell(ByVal rows As String()(), ByVal reference As String) As String
        ' Spreadsheet rows count from 1 and the array from 0, hence the minus one.
        Dim row = rows(Integer.Parse(reference.Substring(1)) - 1)
        Dim column = AscW(reference(0)) - AscW("A"c)
        ' A row split on tabs can be shorter than the column asked for, and such a cell reads as
        ' empty.
        Return If(column < row.Length, row(column), "")
    End Function
End Class
