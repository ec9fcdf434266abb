' Turns a fixed cash amount into a quantity by dividing it by how much money one unit moves over a
' multiple of the average true range. RecalcControlVariables reads the parameters and sets
' HistoricalBars to the lookback plus one, the extra bar supplying the previous close for the
' oldest true range. ApplyMM writes the QA log header first, then calls ATRValue, which logs one
' row per bar and averages the true ranges. Because those prices are already scaled by the
' exchange rate, the basis needs no further conversion. The quantity is then floored, capped and
' rounded, and the log ends with a spreadsheet formula that repeats the same division.
Imports pmInterface.pmExData
''' <summary>
''' Sizes a trade as a fixed cash amount divided by multiplier times average true range times point
''' value, with the prices of the average true range converted at the exchange rate.
''' </summary>
Public Class FixedAmountWithATRRiskMoneyManager
    Inherits pmInterface.pmMoneyManagementBase
    Dim fixedAmt As Double
    Dim roundn As Double
    Dim maxContracts As Double
    Dim multipl As Double


    Protected Overrides Sub RecalcControlVariables()
        fixedAmt = GetParameterNumericValue("Fixed Amount")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")
        multipl = GetParameterNumericValue("ATR Multiplier")
        ' A lookback of 10 gives 11 bars: ten true ranges, each needing the close of the bar
        ' before it.
        MyBase.HistoricalBars = GetParameterIntegerValue("ATR Lookback") + 1
        Me.StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_ATR_RISK_FORMAT, _
                                               multipl, HistoricalBars - 1, maxContracts, roundn, fixedAmt)
    End Sub

    Protected Overrides Sub SetInitialValues()
        MyBase.StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_AMOUNT_WITH_ATR_RISK
        MyBase.StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK

        MyBase.LogFileName = "pmMMFFWithATR.log"
        MyBase.AddParameter("Fixed Amount", exParamType.exPTInteger, 10000, My.Resources.STR_PARAM_DESC_FIXED_AMOUNT)
        MyBase.AddParameter("ATR Multiplier", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_DESC_ATR_MULTIPLIER)
        MyBase.AddParameter("ATR Lookback", exParamType.exPTInteger, 10, My.Resources.STR_PARAM_DESC_ATR_LOOKBACK)
        MyBase.AddParameter("Maximum Quantity", exParamType.exPTInteger, 5000, My.Resources.STR_PARAM_DESC_MAX_QUANTITY)
        MyBase.AddParameter("Round Quantity", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_DESC_ROUND_QUANTITY)
    End Sub

    ''' <summary>
    ''' Returns the mean true range over the lookback, in prices multiplied by erate, or 0 when no
    ''' bar had a nonzero previous close.
    ''' </summary>
    Private Function ATRValue(ByVal erate As Decimal) As Decimal
        Dim avgATR As Decimal = 0
        Dim count As Integer = 0
        Dim sum As Decimal = 0
        Try
            ' The loop runs from HistoricalBars - 2 down to 0 and reads the close at histbar + 1,
            ' so the highest index read is HistoricalBars - 1; with 11 bars that means bars 9 to 0
            ' against closes 10 to 1.
            For histbar As Integer = HistoricalBars - 2 To 0 Step -1
                Dim prevClose As Decimal = PriceClose(histbar + 1) * erate
                ' A zero previous close skips this bar, so the average covers only the bars that
                ' have one.
                If prevClose = 0 Then Continue For
                Dim highp As Decimal = PriceHigh(histbar) * erate
                Dim lowp As Decimal = PriceLow(histbar) * erate
                ' The true high and low stretch the bar to cover the previous close. Close 110,
                ' high 105 and low 98 give 110 and 98, a range of 12; with close 100 the range is
                ' just 105 - 98 = 7.
                Dim trueHigh As Decimal = IIf(prevClose > highp, prevClose, highp)
                Dim trueLow As Decimal = IIf(prevClose < lowp, prevClose, lowp)
                Dim trange As Decimal = trueHigh - trueLow
                count += 1
                sum += trange
                If (QALog) Then
                    ' Each logged row places the true range in the seventh column, G, which the
                    ' AVERAGE formula written by ApplyMM refers to.
                    WriteToQALog(PriceDate(histbar).ToString("yyyyMMdd HHmm") & vbTab & prevClose.ToString & vbTab & _
                                 highp.ToString & vbTab & lowp.ToString & vbTab & trueHigh.ToString & vbTab & _
                                 trueLow.ToString & vbTab & trange.ToString)
                End If
            Next
            If count > 0 Then avgATR = sum / count
        Catch ex As Exception
            Throw ex
        End Try
        Return avgATR
    End Function


    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        Dim MMInfo As String = ""
        Dim basis As Decimal = 0
        Dim maxqty As Decimal = maxContracts
        Dim contracts As Decimal
        Dim famt As Decimal = fixedAmt
        If exchRate = 0 Then
            exchRate = 1
        End If
        Dim qaRow As Integer = 0
        If QALog Then
            WriteToQALog("**** Fixed Amount with Average True Range Risk for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
            WriteToQALog("price array of " & HistoricalBars.ToString & " bars")
            WriteToQALog("Date" & vbTab & "Previous Close" & vbTab & "High" & vbTab & "Low" & vbTab & "TrueH" & vbTab & "TrueL" & vbTab & "TrueRange")
            ' This is the row of the first true range line ATRValue is about to write, and it
            ' becomes the top of the AVERAGE range later. The header must be logged before
            ' ATRValue runs for these rows to line up.
            qaRow = QALogRow + 1
        End If
        ' The prices are converted inside ATRValue, so the basis below is already in account
        ' currency and the division leaves out the rate.
        Dim ATR As Decimal = ATRValue(exchRate)
        Dim multiplier As Decimal = multipl
        Dim pointValue As Decimal = InstRec.PointValue
        ' Example: multiplier 2, ATR 1.5 and point value 50 give a basis of 150, and 10000 / 150 =
        ' 66.67, floored to 66.
        basis = multiplier * ATR * pointValue
        Dim txt As String = ""
        Select Case InstRec.AssetClass
            Case exAssetClass.Futures
                txt = "Contract"
            Case exAssetClass.Forex
                txt = "Unit"
            Case exAssetClass.Stocks
                txt = "Share"
            Case Else
        End Select
        Dim result As pmInterface.pmExData.exMMResultRecord = Nothing

        Try
            If basis = 0 Then
                contracts = 0
            Else
                contracts = fixedAmt / basis
            End If
            If contracts < 0 Then contracts = 0
            contracts = Math.Floor(contracts)
            If contracts > maxqty Then contracts = maxqty
            contracts = RTZR(CStr(contracts), roundn)
            MMInfo = "(" & RTZ(famt.ToString) & " / " & RTZ(basis.ToString) & ") = " & contracts.ToString & " " & txt & "s"
        Catch ex1 As Exception
            ' On a failure the amount, basis and price appear in a message box, and the method
            ' carries on with whatever quantity had been set by then.
            MsgBox("amount=" & famt.ToString & vbCrLf & "basis=" & basis.ToString & vbCrLf & "price=" & strikePrice.ToString)
        End Try
        result.MMContracts = Math.Floor(contracts)
        result.MMInfo = MyBase.StrategyName & ": " & MMInfo
        If QALog Then
            WriteToQALog("XL ATR" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "=AVERAGE(G" & qaRow.ToString & ":G" & QALogRow.ToString & ")")
            WriteToQALog("PM ATR" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & ATR.ToString)
            WriteToQALog("")
            WriteToQALog("Fixed Amount" & vbTab & famt.ToString)
            WriteToQALog("Multiple" & vbTab & multiplier.ToString)
            WriteToQALog("Point Value" & vbTab & pointValue.ToString)
            WriteToQALog("Exchange Rate" & vbTab & exchRate.ToString)
            WriteToQALog("Round To Nearest" & vbTab & roundn.ToString)
            WriteToQALog("Basis" & vbTab & basis.ToString & vbTab & "ATR * Multiple * Point Value")
            ' The offsets count back from the Basis line just written: 5 rows to Fixed Amount, 7
            ' to the PM ATR line whose value sits in column G, 4 to Multiple and 3 to Point Value.
            ' Together they give Fixed Amount / (ATR * Multiple * Point Value).
            WriteToQALog("Calculated " & txt & "s" & vbTab & "=B" & (QALogRow - 5).ToString & "/(G" & (QALogRow - 7).ToString & " * B" & (QALogRow - 4).ToString & _
                         " * B" & (QALogRow - 3).ToString & ")" & vbTab & "Fixed Amount / Basis")
            WriteToQALog(txt & "s" & vbTab & contracts.ToString)
            WriteToQALog("")
        End If
        Return result
    End Function
End Class
