' Four position-sizing strategies share one pattern: equity times a risk fraction, divided by a
' per-unit amount, gives the quantity to trade. The four divisors are a multiple of the average
' true range, a multiple of the standard deviation of closes, the price, and the market value
' (price times point value). Each class registers its parameters in SetInitialValues and copies
' them into private fields in RecalcControlVariables. ApplyMM reads those fields, so it uses
' whatever values RecalcControlVariables last stored. ApplyMM clamps the raw quantity between zero
' and the maximum, rounds it with the Round Quantity setting, and returns it with a readable
' formula. When QALog is on, it also writes the inputs as tab-separated rows to the QA log.
Imports pmInterface
Imports pmInterface.pmExData
Public Class FixedFractionalWithATRRiskMoneyManager
    Inherits pmMoneyManagementBase

    ''' <summary>
    ''' Copies of the parameters, refreshed by RecalcControlVariables. pctRisk is used as a plain
    ''' fraction (the 0.05 default means 5% of equity), and maxContracts caps the quantity before it
    ''' is rounded.
    ''' </summary>
    Private pctRisk As Double
    Private multipl As Double
    Private roundn As Double
    Private maxContracts As Double

    ''' <summary>
    ''' The divisor is multiplier times ATR times point value, with the ATR in prices already scaled
    ''' by exchRate. For example, equity 100000, pctRisk 0.05, multiplier 2, ATR 2.5 and point value
    ''' 50 give 5000 / 250 = 20 units. strikePrice is not used by this strategy.
    ''' </summary>
    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As exMMResultRecord
        Try
            Dim calcInfo As String
            Dim eq As Decimal
            Dim multiple As Decimal
            Dim pointValue As Decimal
            Dim maxConts As Decimal
            Dim contracts As Decimal
            Dim contText As String

            Dim returnValue As exMMResultRecord

            Dim qaRow As Integer = 0
            Dim atr As Decimal

            ' The header and column titles go out before ATRValue runs, because ATRValue writes
            ' one row per bar under them.
            If QALog Then
                WriteToQALog("**** Fixed Fractional with Average True Range Risk for " & InstRec.Symbol & " on " & PriceDate().ToString("yyyyMMdd HHmm"))
                WriteToQALog("Calculate Using Price Array of " & (HistoricalBars - 1).ToString & " bars")
                WriteToQALog("Date" & vbTab & "Previous Close " & vbTab & "High" & vbTab & "Low" & vbTab & "TrueH" & vbTab & "TrueL" & vbTab & "TrueRange")
                ' Captured before ATRValue writes its bar rows, so the Excel AVERAGE formula below
                ' spans exactly those rows.
                qaRow = QALogRow + 1
            End If

            ' Called even when QALog is off. The result is 0 when no bar has a nonzero previous
            ' close.
            atr = ATRValue(exchRate)

            'convert values to decimal
            eq = equity
            multiple = multipl
            pointValue = InstRec.PointValue
            maxConts = maxContracts
            contracts = 0
            calcInfo = ""

            'calculate number of contracts
            If (multiple * atr * pointValue) <> 0 Then
                ' The guard avoids dividing by zero when the ATR, multiplier or point value is 0;
                ' in that case the quantity stays 0.
                contracts = eq * pctRisk / (multiple * atr * pointValue)
            End If

            ' apply constraints
            If contracts < 0 Then
                ' A negative product, such as negative equity, yields no position rather than a
                ' short size.
                contracts = 0
            End If

            ' The cap is applied before RTZR, so the rounded result can still land on either side
            ' of maxConts.
            If contracts > maxConts Then
                contracts = maxConts
            End If

            ' round to nearest user-specified level
            contracts = RTZR(contracts, roundn)

            ' Only futures, FX and stocks get a unit noun. Any other asset class leaves contText
            ' empty, so the info string ends in a bare "s".
            contText = ""
            Select Case InstRec.AssetClass
                Case pmAssetClass.Futures
                    contText = "Contract"
                Case pmAssetClass.ForeignExchange
                    contText = "Unit"
                Case pmAssetClass.Stocks
                    contText = "Share"
            End Select

            'format calculation info string
            calcInfo = "((" & RTZ(pctRisk.ToString()) & "*" & RTZ(eq.ToString()) & ") / "
            ' The formula shows pctRisk and equity first, then the divisor factors, ending with
            ' the rounded quantity.
            calcInfo = calcInfo & "(" & RTZ(multiple.ToString()) & "*" & RTZ(atr.ToString) & "*" & pointValue.ToString & ") = " & _
                        contracts.ToString & " " & contText & "s"

            'fill return result
            returnValue = New exMMResultRecord
            returnValue.MMInfo = StrategyName & ": " & calcInfo
            returnValue.MMContracts = contracts

            If QALog Then
                ' Column G is the seventh tab-separated field of the bar rows, TrueRange. This
                ' lets a spreadsheet recompute the average next to the program's own ATR on the
                ' following line.
                WriteToQALog("XL ATR" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "=AVERAGE(G" & qaRow.ToString & ":G" & QALogRow.ToString & ")")
                WriteToQALog("PM ATR" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & atr.ToString)
                WriteToQALog("")
                WriteToQALog("PctRisk" & vbTab & pctRisk.ToString())
                WriteToQALog("Equity" & vbTab & eq.ToString())
                WriteToQALog("Multiple" & vbTab & multiple.ToString())
                WriteToQALog("Point Value" & vbTab & pointValue.ToString())
                WriteToQALog("Round To Nearest" & vbTab & roundn.ToString())
                WriteToQALog(contText & "s" & vbTab & contracts.ToString())
                WriteToQALog("")
            End If

            Return returnValue
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Averages the true range over HistoricalBars - 1 bars. Index i + 1 is treated as the bar
    ''' before i. With the default lookback of 10, HistoricalBars is 11, i runs from 9 down to 0,
    ''' and closes at indexes 10 to 1 serve as previous closes.
    ''' </summary>
    Private Function ATRValue(ByVal erate As Decimal) As Decimal
        ATRValue = 0
        Dim barCount As Integer = 0
        Dim sumATR As Decimal = 0
        Dim pPrevClose As Decimal
        Dim pHigh As Decimal
        Dim pLow As Decimal
        Dim pTrueHigh As Decimal
        Dim pTrueLow As Decimal
        Dim pTrueRange As Decimal

        Try
            ' Runs from the highest index to 0, so the QA rows come out in that order.
            For i As Integer = HistoricalBars - 2 To 0 Step -1
                ' All three prices are multiplied by erate, so the ATR is in the same currency as
                ' the equity it is divided into.
                pPrevClose = PriceClose(i + 1) * erate
                ' A zero previous close (a bar before the history starts) skips this bar only,
                ' so the newer bars are still counted. If every bar is skipped, barCount stays 0
                ' and the ATR is 0.
                If pPrevClose = 0 Then Continue For
                pHigh = PriceHigh(i) * erate
                pLow = PriceLow(i) * erate
                ' True high is the higher of the previous close and the high, and true low is the
                ' lower of the previous close and the low. For example, previous close 110, high
                ' 105 and low 98 give 110 - 98 = 12, while a previous close of 100 gives just 105
                ' - 98 = 7.
                pTrueHigh = IIf(pPrevClose > pHigh, pPrevClose, pHigh)
                pTrueLow = IIf(pPrevClose < pLow, pPrevClose, pLow)
                pTrueRange = pTrueHigh - pTrueLow
                ' Only bars that pass the zero-close check add to barCount, so the average divides
                ' by the bars actually used.
                barCount = barCount + 1
                sumATR = sumATR + pTrueRange
                If QALog Then WriteToQALog(PriceDate(i).ToString("yyyyMMdd HHmm") & vbTab & pPrevClose.ToString() & vbTab & pHigh.ToString & vbTab & pLow.ToString & vbTab & pTrueHigh.ToString & vbTab & pTrueLow.ToString & vbTab & pTrueRange.ToString)
            Next
            ' With no bars counted, the function keeps its initial 0 instead of dividing by zero.
            If barCount > 0 Then ATRValue = sumATR / barCount
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Protected Overrides Sub RecalcControlVariables()
        ' The control variables should be recalculated here.
        pctRisk = GetParameterNumericValue("Percent Risk")
        ' Parameter names must match the strings registered in SetInitialValues exactly, or the
        ' lookups will not find them.
        multipl = GetParameterNumericValue("ATR Multiplier")
        ' One extra bar is requested so that the oldest of the lookback bars still has a previous
        ' close to compare against.
        HistoricalBars = GetParameterIntegerValue("ATR Lookback") + 1
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")

        ' Update the strategy description
        StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK_FORMAT, multipl, (HistoricalBars - 1), maxContracts, FormatPercent(pctRisk))
    End Sub

    ''' <summary>
    ''' Registers the parameters with their defaults and descriptions. RecalcControlVariables later
    ''' reads them back by these same names.
    ''' </summary>
    Protected Overrides Sub SetInitialValues()
        ' Set strategy name and description
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_FRACTIONAL_WITH_ATR_RISK
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK

        ' Set logfile name
        LogFileName = "pmMMFFWithATR.log"

        ' Add parameters
        AddParameter("Percent Risk", exParamType.Numeric, 0.05, My.Resources.STR_PARAM_DESC_PERCENT_RISK)
        ' A multiplier of 1 sizes against one ATR of adverse movement per unit.
        AddParameter("ATR Multiplier", exParamType.Numeric, 1, My.Resources.STR_PARAM_DESC_ATR_MULTIPLIER)
        ' Registered as numeric but read back with GetParameterIntegerValue in
        ' RecalcControlVariables.
        AddParameter("ATR Lookback", exParamType.Numeric, 10, My.Resources.STR_PARAM_DESC_ATR_LOOKBACK)
        AddParameter("Maximum Quantity", exParamType.Numeric, 5000, My.Resources.STR_PARAM_DESC_MAX_NUMBER_CONTRACTS)
        AddParameter("Round Quantity", exParamType.Numeric, 1, My.Resources.STR_PARAM_ROUND_QUANTITY)
    End Sub

End Class


''' <summary>
''' Sizes positions like the ATR variant, but the risk per unit is a multiple of the standard
''' deviation of recent closing prices, converted by the exchange rate.
''' </summary>
Public Class FixedFractionalWithStdDeviationRiskMoneyManager
    Inherits pmMoneyManagementBase

    ''' <summary>
    ''' Same roles as in the ATR class. Here HistoricalBars is set to the lookback directly, with no
    ''' extra bar.
    ''' </summary>
    Private pctRisk As Double
    Private multipl As Double
    Private roundn As Double
    Private maxContracts As Double

    ''' <summary>
    ''' Returns the sample (n - 1) or population (n) standard deviation. For 2,4,4,4,5,5,7,9 the
    ''' mean is 5 and the squared deviations sum to 32. The sample result is sqrt(32/7), about
    ''' 2.138, and the population result is sqrt(32/8) = 2.
    ''' </summary>
    Private Function StdDev(nums As Decimal(), Optional sampleStdDev As Boolean = True) As Decimal
        ' An empty array returns 0 before the average would divide by zero.
        If nums.Length = 0 Then
            Return 0.0
        End If

        Dim avg As Decimal = 0
        Dim sum As Decimal = 0
        Dim length As Integer = nums.Length

        ' Compute the Average      
        For Each val As Decimal In nums
            avg += val
        Next

        ' Dividing here is safe because length is at least 1 after the empty check.
        avg = avg / length

        ' Perform the Sum of (value-avg)^2
        For Each val As Decimal In nums
            sum += (val - avg) * (val - avg)
        Next

        ' Put it all together
        Dim ct As Integer = length
        If sampleStdDev Then
            ct -= 1
        End If

        ' A single value in sample mode leaves ct at 0. It returns 0 instead of dividing by zero.
        If ct = 0 Then
            Return 0
        Else
            ' Math.Sqrt works in Double, so the result is converted back to Decimal on return.
            Return Math.Sqrt((1D / ct) * sum)
        End If
    End Function

    ''' <summary>
    ''' Collects up to HistoricalBars closes starting at index 0, takes their sample standard
    ''' deviation, and divides equity times pctRisk by multiplier times that deviation times point
    ''' value. For example, equity 50000, pctRisk 0.05, multiplier 1, deviation 2 and point value 25
    ''' give 2500 / 50 = 50 units.
    ''' </summary>
    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As exMMResultRecord
        Dim nums As New ArrayList
        Dim barCount As Integer = 0
        Try
            ' compute price array
            For idx As Integer = 0 To HistoricalBars - 1
                ' The first zero close ends the collection, so only the unbroken run of nonzero
                ' closes from index 0 is measured. Later bars are ignored even if nonzero.
                Dim price As Decimal = PriceClose(idx) * exchRate
                If price = 0 Then Exit For
                nums.Add(price)
                barCount = barCount + 1
            Next

            ' The sample form matches the Excel STDEV formula written to the QA log.
            Dim sd As Decimal = StdDev(nums.ToArray(GetType(Decimal)), True)

            Dim calcInfo As String
            calcInfo = ""
            ' Convert values to decimal
            Dim eq As Decimal
            eq = equity

            Dim multiple As Decimal
            multiple = multipl

            Dim pointValue As Decimal
            pointValue = InstRec.PointValue

            Dim basis As Decimal
            ' A zero basis, from a flat price series, fewer than two closes, a zero multiplier or
            ' a zero point value, leaves the quantity at 0 through the check below.
            basis = (multiple * sd * pointValue)

            Dim contracts As Decimal = 0
            If basis <> 0 Then
                contracts = eq * pctRisk / basis
            End If

            ' apply constraints
            If contracts < 0 Then
                contracts = 0
            End If

            ' Capped before rounding, in the same order as the ATR class.
            If contracts > maxContracts Then
                contracts = maxContracts
            End If

            ' round to nearest user-specified level
            contracts = RTZR(contracts, roundn)

            Dim contText As String
            contText = ""
            Select Case InstRec.AssetClass
                Case pmAssetClass.Futures
                    contText = "Contract"
                Case pmAssetClass.ForeignExchange
                    contText = "Unit"
                Case pmAssetClass.Stocks
                    contText = "Share"
            End Select

            ' format calculation info string   
            calcInfo = "((" & RTZ(pctRisk.ToString()) & "*" & RTZ(eq.ToString()) & ") / "
            ' Shows the deviation in place of the ATR, in the same layout as the ATR class's info
            ' string.
            calcInfo = calcInfo & "(" & RTZ(multiple.ToString()) & "*" & RTZ(sd.ToString) & "*" & pointValue.ToString & ") = " & _
                        contracts.ToString & " " & contText & "s"

            ' fill return result
            Dim returnValue As exMMResultRecord
            returnValue = New exMMResultRecord
            returnValue.MMInfo = StrategyName & ": " & calcInfo
            returnValue.MMContracts = contracts

            ' All QA rows are written after the calculation, so the row arithmetic below depends
            ' on the exact number and order of these lines.
            If QALog Then
                Dim pText As String = ""
                Dim qaRow As Integer = 0
                WriteToQALog("**** Fixed Fractional with Standard Deviation Risk for " & InstRec.Symbol & " on " & PriceDate().ToString("yyyyMMdd HHmm"))
                WriteToQALog("Closing price array of " & nums.Count.ToString & " bars")
                WriteToQALog(vbTab & "Date" & vbTab & "Close" & vbTab & "ExchRate" & vbTab & "Price")
                ' The price rows start at this row. The leading tab puts Date in column B, so
                ' Price lands in column E.
                qaRow = QALogRow + 1

                ' Walks from the highest collected index down to 0, reusing the converted prices
                ' kept in nums.
                For idx As Integer = barCount - 1 To 0 Step -1
                    pText = vbTab & PriceDate(idx).ToString("yyyyMMdd HHmm") & vbTab & PriceClose(idx).ToString() & vbTab & exchRate.ToString & vbTab & nums(idx).ToString
                    WriteToQALog(pText)
                Next
                ' Columns B to D are empty on this line, so the program's own deviation on the
                ' next line also sits in column E.
                WriteToQALog("XL StdDev" & vbTab & vbTab & vbTab & vbTab & "=STDEV(E" & qaRow.ToString & ":E" & QALogRow.ToString & ")")
                WriteToQALog("PM StdDev" & vbTab & vbTab & vbTab & vbTab & sd.ToString)
                WriteToQALog("")
                WriteToQALog("PctRisk" & vbTab & pctRisk.ToString())
                WriteToQALog("Equity" & vbTab & eq.ToString())
                WriteToQALog("Multiple" & vbTab & multiple.ToString())
                WriteToQALog("Point Value" & vbTab & pointValue.ToString())
                WriteToQALog("Exchange Rate" & vbTab & exchRate.ToString)
                WriteToQALog("Round To Nearest" & vbTab & roundn.ToString())
                WriteToQALog("Basis" & vbTab & basis.ToString() & vbTab & "Std Dev * Multiple * Point Value")
                ' This assumes QALogRow is the row of the Basis line at this point. Counting back,
                ' offsets 6, 5, 4 and 3 reach PctRisk, Equity, Multiple and Point Value in column
                ' B, and offset 8 reaches the PM StdDev value in column E.
                WriteToQALog("Calculated " & contText & "s" & vbTab & "=(B" & (QALogRow - 6).ToString & " * B" & (QALogRow - 5).ToString & ")/(E" & (QALogRow - 8).ToString & " * B" & (QALogRow - 4).ToString & " * B" & (QALogRow - 3).ToString & ")")
                WriteToQALog(contText & "s" & vbTab & contracts.ToString())
                WriteToQALog("")
            End If


            Return returnValue


        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Protected Overrides Sub RecalcControlVariables()
        ' The control variables should be recalculated here.
        pctRisk = GetParameterNumericValue("Percent Risk")
        multipl = GetParameterNumericValue("STD Multiplier")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")
        ' Unlike the ATR class there is no extra bar, because a standard deviation needs no
        ' previous close.
        HistoricalBars = GetParameterIntegerValue("STD Lookback")

        ' Update the strategy description
        StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_FRACTION_WITH_SDR_FORMAT, multipl, HistoricalBars, maxContracts, FormatPercent(pctRisk))
    End Sub

    Protected Overrides Sub SetInitialValues()
        ' Set strategy name and description
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_FRACTION_WITH_SDR
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_FRACTION_WITH_SDR

        ' Set logfile name
        LogFileName = "pmMMFFWithSTD.log"

        ' Add parameters
        AddParameter("Percent Risk", exParamType.Numeric, 0.05, My.Resources.STR_PARAM_DESC_PERCENT_RISK)
        ' The multiplier scales the deviation into the price move risked per unit.
        AddParameter("STD Multiplier", exParamType.Numeric, 1, My.Resources.STR_PARAM_DESC_STD_MULTIPLIER)
        ' Read back with GetParameterIntegerValue and used directly as the number of closes to
        ' collect.
        AddParameter("STD Lookback", exParamType.Numeric, 10, My.Resources.STR_PARAM_DESC_STD_LOOKBACK)
        AddParameter("Maximum Quantity", exParamType.Numeric, 5000, My.Resources.STR_PARAM_DESC_MAX_QUANTITY)
        AddParameter("Round Quantity", exParamType.Numeric, 1, My.Resources.STR_PARAM_DESC_ROUND_QUANTITY)
    End Sub

End Class

''' <summary>
''' Sizes a position so that pctRisk of equity buys units at the given price converted by the
''' exchange rate. Point value is ignored.
''' </summary>
Public Class FixedFractionalByPriceMoneyManagement
    Inherits pmMoneyManagementBase

    Private pctRisk As Double
    Private roundn As Double
    Private maxContracts As Double

    ''' <summary>
    ''' For example, equity 50000, pctRisk 0.05 and price 25 at rate 1 give 2500 / 25 = 100. At rate
    ''' 1.2 the price becomes 30, and 2500 / 30 is about 83.33 before rounding and flooring.
    ''' </summary>
    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As exMMResultRecord
        ' Convert values to decimal
        Dim calcInfo As String
        calcInfo = ""

        ' Decimal copies keep the division and the comparison in Decimal arithmetic.
        Dim maxConts As Decimal = maxContracts

        Dim eq As Decimal = equity

        Dim contracts, price As Decimal
        price = 0

        ' A zero rate is treated as 1. Because the parameter is ByRef, this also overwrites the
        ' caller's variable.
        If exchRate = 0 Then exchRate = 1

        ' A zero price gives zero units instead of a division by zero. price stays 0, which the QA
        ' log then shows as the market value.
        If strikePrice = 0 Then
            contracts = 0
        Else
            Try
                ' Convert market value to decimal
                price = strikePrice * exchRate

                contracts = eq * pctRisk / price
                If contracts < 0 Then
                    contracts = 0
                End If

                If contracts > maxConts Then
                    contracts = maxConts
                End If

                ' round to nearest user-specified level

                contracts = RTZR(contracts, roundn)

            Catch ex As Exception
                ' Any failure in the calculation shows the inputs in a message box, and the method
                ' continues. contracts keeps whatever value it held when the throw happened, which
                ' is 0 if the division itself failed.
                MsgBox("eq=" & eq.ToString & vbCrLf & "pctRisk=" & pctRisk.ToString & vbCrLf & "price=" & strikePrice.ToString)
            End Try
        End If

        Dim contText As String
        contText = ""
        ' Picks the unit noun used in the info string and QA log, as in the other classes.
        Select Case InstRec.AssetClass
            Case pmAssetClass.Futures
                contText = "Contract"
            Case pmAssetClass.ForeignExchange
                contText = "Unit"
            Case pmAssetClass.Stocks
                contText = "Share"
        End Select

        ' Fill return result
        Dim returnValue As exMMResultRecord
        returnValue = New exMMResultRecord
        Try

            ' format calculation info string
            If exchRate <> 1 Then
                ' The exchange-rate factor is shown only when it is not 1, including the 1
                ' substituted for a zero rate above.
                calcInfo = "((" & RTZ(pctRisk.ToString()) & " * " & RTZ(eq.ToString()) & ") / " & _
                            "(" & RTZ(strikePrice.ToString()) & " * " & exchRate.ToString & ")) = " & _
                            Math.Floor(contracts).ToString & " " & contText & "s"
            Else
                calcInfo = "((" & RTZ(pctRisk.ToString()) & " * " & RTZ(eq.ToString()) & ") / " & _
                            RTZ(strikePrice.ToString()) & ") = " & _
                            Math.Floor(contracts).ToString & " " & contText & "s"
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Math.Floor is applied after RTZR, so the returned quantity is always a whole number and
        ' never above the rounded value.
        returnValue.MMContracts = Math.Floor(contracts)
        returnValue.MMInfo = StrategyName & ": " & calcInfo

        ' Market Value here is the converted price per unit, not a total position value.
        If QALog Then
            WriteToQALog("**** Fixed Fractional by Price for " & InstRec.Symbol & " on " & PriceDate().ToString("yyyyMMdd HHmm"))
            WriteToQALog("Strike Price" & vbTab & strikePrice.ToString)
            WriteToQALog("Exchange Rate" & vbTab & exchRate.ToString)
            WriteToQALog("Round To Nearest" & vbTab & roundn.ToString)
            WriteToQALog("Market Value" & vbTab & price.ToString)
            WriteToQALog("PctRisk" & vbTab & pctRisk.ToString())
            WriteToQALog("Equity" & vbTab & eq.ToString())
            WriteToQALog(contText & "s" & vbTab & returnValue.MMContracts.ToString)
            WriteToQALog("")
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' This strategy has no multiplier or lookback, so only three fields are refreshed.
    ''' </summary>
    Protected Overrides Sub RecalcControlVariables()
        ' The control variables should be recalculated here.
        pctRisk = GetParameterNumericValue("Percent Risk")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")

        ' Update the strategy description
        StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_PRICE_FORMAT, maxContracts, FormatPercent(pctRisk))
    End Sub

    ''' <summary>
    ''' Registers the three shared parameters. The names must match those read in
    ''' RecalcControlVariables.
    ''' </summary>
    Protected Overrides Sub SetInitialValues()
        ' Set strategy name and description
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_FRACTIONAL_BY_PRICE
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_PRICE

        ' Set logfile name
        LogFileName = "pmMMFFWithPrice.log"

        ' Add parameters
        AddParameter("Percent Risk", exParamType.Numeric, 0.05, My.Resources.STR_PARAM_DESC_PERCENT_RISK)
        ' The default cap of 5000 limits the quantity even when the price is very small.
        AddParameter("Maximum Quantity", exParamType.Numeric, 5000, My.Resources.STR_PARAM_DESC_MAX_QUANTITY)
        AddParameter("Round Quantity", exParamType.Numeric, 1, My.Resources.STR_PARAM_DESC_ROUND_QUANTITY)
    End Sub

End Class

''' <summary>
''' Sizes a position against the full market value of one unit: price times point value times the
''' exchange rate.
''' </summary>
Public Class FixedFractionalByMarketValueMoneyManagement
    Inherits pmMoneyManagementBase

    Private pctRisk As Double
    Private roundn As Double
    Private maxContracts As Double

    ''' <summary>
    ''' For example, price 4000, point value 50 and rate 1 give a market value of 200000. Equity
    ''' 1000000 at 0.05 risks 50000, so the raw result is 0.25, which floors to 0 units.
    ''' </summary>
    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As exMMResultRecord
        ' Convert values to decimal
        Dim cPointValue As Decimal = InstRec.PointValue

        ' Left empty unless the Try block below builds it.
        Dim calcInfo As String
        calcInfo = ""

        Dim maxConts As Decimal = maxContracts

        Dim eq As Decimal = equity

        Dim contracts, price As Decimal
        contracts = 0
        price = 0

        ' As in the price-based class, a zero rate becomes 1, and the caller's ByRef variable is
        ' overwritten too.
        If exchRate = 0 Then exchRate = 1

        ' Checks price times point value, so a zero in either one skips the division and returns 0
        ' units.
        If (strikePrice * cPointValue = 0) Then
            contracts = 0
        Else
            Try

                ' Convert market value to decimal
                price = strikePrice * cPointValue * exchRate

                ' The divisor includes the exchange rate, which the guard above does not check. A
                ' zero rate has already been replaced by 1, though.
                contracts = eq * pctRisk / price
                If contracts < 0 Then
                    contracts = 0
                End If

                If contracts > maxConts Then
                    contracts = maxConts
                End If

                ' round to nearest user-specified level
                contracts = RTZR(contracts, roundn)

            Catch ex As Exception
                ' Adds the point value to the same diagnostic message box used by the price-based
                ' class, and then execution continues.
                MsgBox("eq=" & eq.ToString & vbCrLf & "pctRisk=" & pctRisk.ToString & vbCrLf & "price=" & strikePrice.ToString & vbCrLf & "point value=" & cPointValue.ToString)
            End Try
        End If

        Dim contText As String
        contText = ""
        Select Case InstRec.AssetClass
            Case pmAssetClass.Futures
                contText = "Contract"
            Case pmAssetClass.ForeignExchange
                contText = "Unit"
            Case pmAssetClass.Stocks
                contText = "Share"
        End Select

        ' Fill return result
        Dim returnValue As exMMResultRecord
        returnValue = New exMMResultRecord
        Try

            ' format calculation info string
            If exchRate <> 1 Then
                ' The rate factor appears in the formula only when it differs from 1.
                calcInfo = "((" & RTZ(pctRisk.ToString()) & " * " & RTZ(eq.ToString()) & ") / " & _
                            "(" & RTZ(strikePrice.ToString()) & " * " & RTZ(cPointValue.ToString) & " * " & exchRate.ToString & ")) = " & _
                            Math.Floor(contracts).ToString & " " & contText & "s"
            Else
                calcInfo = "((" & RTZ(pctRisk.ToString()) & " * " & RTZ(eq.ToString()) & ") / " & _
                            "(" & RTZ(strikePrice.ToString()) & " * " & RTZ(cPointValue.ToString) & ")) = " & _
                            Math.Floor(contracts).ToString & " " & contText & "s"
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Flooring makes the returned quantity a whole number, which is why results below 1 unit
        ' come back as 0.
        returnValue.MMContracts = Math.Floor(contracts)
        returnValue.MMInfo = StrategyName & ": " & calcInfo

        ' The QA block logs the per-unit market value and the floored quantity actually returned.
        If QALog Then
            WriteToQALog("**** Fixed Fractional by Market Value for " & InstRec.Symbol & " on " & PriceDate().ToString("yyyyMMdd HHmm"))
            WriteToQALog("Strike Price" & vbTab & strikePrice.ToString)
            WriteToQALog("Point Value" & vbTab & cPointValue.ToString)
            WriteToQALog("Exchange Rate" & vbTab & exchRate.ToString)
            WriteToQALog("Round To Nearest" & vbTab & roundn.ToString)
            ' Stays 0 when the guard above skipped the calculation.
            WriteToQALog("Market Value" & vbTab & price.ToString)
            WriteToQALog("PctRisk" & vbTab & pctRisk.ToString())
            WriteToQALog("Equity" & vbTab & eq.ToString())
            WriteToQALog(contText & "s" & vbTab & returnValue.MMContracts.ToString)
            WriteToQALog("")
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Refreshes only the risk fraction, rounding step and cap, since the divisor comes entirely
    ''' from the call's inputs and the instrument.
    ''' </summary>
    Protected Overrides Sub RecalcControlVariables()
        ' The control variables should be recalculated here.
        pctRisk = GetParameterNumericValue("Percent Risk")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")

        ' Update the strategy description
        StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_MARKET_VALUE_FORMAT, maxContracts, FormatPercent(pctRisk))
    End Sub

    ''' <summary>
    ''' The log file name differs from the other three strategies, so each one writes to its own
    ''' file.
    ''' </summary>
    Protected Overrides Sub SetInitialValues()
        ' Set strategy name and description
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_FRACTIONAL_BY_MARKET_VALUE
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_MARKET_VALUE

        ' Set logfile name
        LogFileName = "pmMMFFWithMarketValue.log"

        ' Add parameters
        AddParameter("Percent Risk", exParamType.Numeric, 0.05, My.Resources.STR_PARAM_DESC_PERCENT_RISK)
        AddParameter("Maximum Quantity", exParamType.Numeric, 5000, My.Resources.STR_PARAM_DESC_MAX_QUANTITY)
        AddParameter("Round Quantity", exParamType.Numeric, 1, My.Resources.STR_PARAM_DESC_ROUND_QUANTITY)
    End Sub

End Class
