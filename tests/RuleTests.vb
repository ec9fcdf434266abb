''' <summary>The sizing rules that the jobs rest on.</summary>
Public Class RuleTests
    Inherits HostTest

    <Fact>
    Public Sub ZeroExchangeRateIsTakenAsOneAndWrittenBack()
        ' The lookback of 3 fits within the four bars given below.
        Dim atr As New FixedAmountWithATRRiskMoneyManager
        atr.SetParameterValue("ATR Lookback", 3)
        For Each mm As pmMoneyManagementBase In {atr, New FixedAmountMoneyManager, New FixedAmountByMarketValueMoneyManager,
                New FixedAmountWithMarginMoneyManager, New FixedFractionalWithMarginMoneyManagement,
                New FixedFractionalByPriceMoneyManagement, New FixedFractionalByMarketValueMoneyManagement}
            ' Margin, point value and bars are set for all seven strategies, so the rate is the
            ' only input left at zero.
            mm.InstRec.Margin = 2500
            mm.InstRec.PointValue = 2
            mm.PriceBars = FourBars()
            Dim rate As Double = 0
            ' rate is passed ByRef, and the assertion below expects ApplyMM to replace 0 with 1 in
            ' the caller's variable.
            Dim r = mm.ApplyMM(50, 100000, rate)
            Assert.Equal(1.0, rate)
            Assert.True(r.MMContracts > 0, mm.StrategyName)
            ' The text must match a run at rate 1, so a zero rate is handled exactly as 1.
            Assert.Equal(mm.ApplyMM(50, 100000, 1).MMInfo, r.MMInfo)
        Next
    End Sub

    <Fact>
    Public Sub ZeroPriceOrBasisGivesZero()
        Dim noPointValue As New FixedAmountByMarketValueMoneyManager
        noPointValue.InstRec.PointValue = 0
        Dim noMarketValue As New FixedFractionalByMarketValueMoneyManagement
        noMarketValue.InstRec.PointValue = 0
        Dim oneClose As New FixedFractionalWithStdDeviationRiskMoneyManager
        oneClose.PriceBars = FourBars().Take(1).ToArray()
        ' Each strategy is paired with the strike price to use. It is 0 where the price is the
        ' divisor, and 50 where the divisor comes from elsewhere and is zero: no point value, no
        ' margin, no bars for an ATR, or a single close for a deviation.
        ' FixedFractionalWithMarginMoneyManagement is absent because a zero margin makes it divide
        ' by 1, as tested further down.
        Dim cases As New Dictionary(Of pmMoneyManagementBase, Double) From {
            {New FixedAmountMoneyManager, 0}, {noPointValue, 50}, {New FixedAmountWithMarginMoneyManager, 50},
            {New FixedFractionalByPriceMoneyManagement, 0}, {noMarketValue, 50},
            {New FixedAmountWithATRRiskMoneyManager, 50}, {New FixedFractionalWithATRRiskMoneyManager, 50}, {oneClose, 50}}
        For Each c In cases
            Dim r = c.Key.ApplyMM(c.Value, 100000, 1)
            ' The message carries the strategy name and MMInfo, so a failing case shows which
            ' strategy and why.
            Assert.True(r.MMContracts = 0, c.Key.StrategyName & ": " & r.MMInfo)
        Next
    End Sub

    <Fact>
    Public Sub NegativeResultsGiveZero()
        Dim margin As New FixedFractionalWithMarginMoneyManagement
        margin.InstRec.Margin = 2500
        ' Negative equity gives 0, not a negative quantity.
        Assert.Equal(0, margin.ApplyMM(50, -100000, 1).MMContracts)
        Assert.Equal(0, New FixedAmountMoneyManager().ApplyMM(-50, 0, 1).MMContracts)
        Assert.Equal(0, New FixedFractionalByPriceMoneyManagement().ApplyMM(-25, 100000, 1).MMContracts)
        ' -30000 / 20000 would be a negative block count.
        Assert.Equal(0, New FixedContractPerAmountMoneyManager().ApplyMM(10, -30000, 1).MMContracts)
        Dim atr As New FixedFractionalWithATRRiskMoneyManager
        atr.SetParameterValue("ATR Lookback", 3)
        atr.PriceBars = FourBars()
        Assert.Equal(0, atr.ApplyMM(104, -100000, 1).MMContracts)
    End Sub

    <Fact>
    Public Sub MaximumQuantityCapsAndRoundQuantityRounds()
        Dim capped As New FixedAmountMoneyManager
        capped.SetParameterValue("Maximum Quantity", 100)
        ' 10000 / 1 = 10000 shares, capped at 100.
        Assert.Equal(100, capped.ApplyMM(1, 0, 1).MMContracts)
        Dim margin As New FixedFractionalWithMarginMoneyManagement
        margin.SetParameterValue("Maximum Quantity", 3)
        margin.InstRec.Margin = 1000
        ' 5000 / 1000 = 5 contracts, capped at 3.
        Assert.Equal(3, margin.ApplyMM(50, 100000, 1).MMContracts)

        ' 10000 / 30 = 333.3: floored to 333, then rounded to the nearest 5.
        Dim byFive As New FixedAmountMoneyManager
        byFive.SetParameterValue("Round Quantity", 5)
        Assert.Equal(335, byFive.ApplyMM(30, 0, 1).MMContracts)
        ' 5000 / 30 = 166.7: rounded to 167, or only floored when Round Quantity is 0.
        Dim byPrice As New FixedFractionalByPriceMoneyManagement
        Assert.Equal(167, byPrice.ApplyMM(30, 100000, 1).MMContracts)
        byPrice.SetParameterValue("Round Quantity", 0)
        Assert.Equal(166, byPrice.ApplyMM(30, 100000, 1).MMContracts)
    End Sub

    <Fact>
    Public Sub MarginAsPercentOfPriceAndZeroMargin()
        Dim amount As New FixedAmountWithMarginMoneyManager
        amount.InstRec.AssetClass = exAssetClass.Stocks
        amount.InstRec.Margin = 10
        amount.InstRec.MarginType = exMarginType.MarginPercent
        ' A margin of 10 with MarginPercent is 10% of the price 50, so 5 per share, and 10000 / 5
        ' = 2000.
        Dim r = amount.ApplyMM(50, 0, 1)
        Assert.Equal(2000, r.MMContracts)
        Assert.Equal("Fixed Amount with Margin: (10000 /  ((10 / 100) * 50)) = 2000 Shares", r.MMInfo)

        Dim fraction As New FixedFractionalWithMarginMoneyManagement
        fraction.InstRec.AssetClass = exAssetClass.Stocks
        fraction.InstRec.Margin = 10
        fraction.InstRec.MarginType = exMarginType.MarginPercent
        Assert.Equal("Fixed Fractional with Margin: ((0.05 * 100000) / 5) = 1000 Shares", fraction.ApplyMM(50, 100000, 1).MMInfo)
        fraction.InstRec.Margin = 0
        ' A margin of 0 appears as a divisor of 1, giving 5000 shares.
        Assert.Equal("Fixed Fractional with Margin: ((0.05 * 100000) / 1) = 5000 Shares", fraction.ApplyMM(50, 100000, 1).MMInfo)
    End Sub

    <Fact>
    Public Sub QuantityPerAmountBlocksOfEquity()
        Dim mm As New FixedContractPerAmountMoneyManager
        mm.InstRec.AssetClass = exAssetClass.Stocks
        ' A single block gives the singular Share.
        Assert.Equal("Quantity Per Amount: 20000 / 20000 = 1 Share", mm.ApplyMM(10, 20000, 1).MMInfo)
        mm.SetParameterValue("Maximum Quantity", 4)
        ' 200000 is ten blocks, capped at 4.
        Assert.Equal(4, mm.ApplyMM(10, 200000, 1).MMContracts)
        mm.SetParameterValue("Amount", 0)
        Dim r = mm.ApplyMM(10, 200000, 1)
        ' An amount of 0 gives 0 with an explaining message in place of a division by zero.
        Assert.Equal(0, r.MMContracts)
        Assert.Equal("Quantity Per Amount: Amt Paramenter <= 0, no Shares", r.MMInfo)
    End Sub

    <Fact>
    Public Sub AverageTrueRangeOnGivenBars()
        Dim mm As New FixedFractionalWithATRRiskMoneyManager
        mm.SetParameterValue("ATR Lookback", 3)
        mm.PriceBars = FourBars()
        ' AssetClass stays at its default 0, which no enum member has. The expected texts below
        ' end in a bare "s" for that case.
        mm.InstRec.PointValue = 50
        ' Prices are taken into account currency: at rate 0.5 the ATR of 4 becomes 2.
        Assert.Equal("Fixed Fractional with ATR Risk: ((0.05*100000) / (1*2*50) = 50 s", mm.ApplyMM(104, 100000, 0.5).MMInfo)
        ' Fixed Amount with ATR Risk converts the same way and divides by that basis alone.
        Dim amount As New FixedAmountWithATRRiskMoneyManager With {.PriceBars = FourBars()}
        amount.SetParameterValue("ATR Lookback", 3)
        amount.InstRec.PointValue = 50
        ' The basis of 100 in the expected text is the ATR of 2 at rate 0.5 times 50 per point,
        ' and 10000 / 100 = 100.
        Dim r = amount.ApplyMM(104, 0, 0.5)
        Assert.Equal(100, r.MMContracts)
        Assert.Equal("Fixed Amount with ATR Risk: (10000 / 100) = 100 s", r.MMInfo)
        ' A lookback longer than the history skips the bar with no previous close and averages
        ' the three true ranges that remain, an ATR of 4.
        mm.SetParameterValue("ATR Lookback", 4)
        ' 5000 / (1 * 4 * 50) = 25, the same as with a lookback of 3.
        Assert.Equal(25, mm.ApplyMM(104, 100000, 1).MMContracts)
    End Sub

    <Fact>
    Public Sub SampleStandardDeviationOnAShortHistory()
        Dim mm As New FixedFractionalWithStdDeviationRiskMoneyManager
        mm.SetParameterValue("STD Lookback", 5)
        mm.PriceBars = FourBars()
        mm.InstRec.PointValue = 50
        ' The four closes 98, 100, 102 and 104 have a sample deviation of sqrt(20 / 3) = 2.582.
        Dim r = mm.ApplyMM(104, 100000, 1)
        Assert.Contains("(1*2.58198889747", r.MMInfo)
        ' 5000 / (2.582 * 50) = 38.7, which rounds to 39.
        Assert.Equal(39, r.MMContracts)
    End Sub
End Class
