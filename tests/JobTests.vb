''' <summary>One test a job: the strategy set up and called as the host does.</summary>
Public Class JobTests
    Inherits HostTest

    <Fact>
    Public Sub FixedQuantity()
        Dim mm As New FixedContractsMoneyManager
        ' The expected description below carries the value 7 set here, not the default.
        mm.SetParameterValue("Fixed Quantity", 7)
        mm.InstRec.AssetClass = exAssetClass.Stocks
        Dim r = mm.ApplyMM(10, 1000, 1)
        Assert.Equal("Fixed Quantity", mm.StrategyName)
        Assert.Equal("Allocate a fixed number (7) of shares to each trade. This value must exceed the ""Minimum Trade Size"" of the traded instrument", mm.StrategyDescription)
        Assert.Equal(7, r.MMContracts)
        Assert.Equal("Fixed Quantity: Fixed Shares =7", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedFractionalWithMargin()
        Dim mm As New FixedFractionalWithMarginMoneyManagement
        mm.SetParameterValue("Percent Risk", 0.04)
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.Margin = 2500
        ' 4% of 100000 is 4000. Divided by the margin of 2500 that is 1.6, which the expected
        ' result rounds to 2 contracts.
        Dim r = mm.ApplyMM(1200, 100000, 1)
        Assert.Equal("Fixed Fractional with Margin", mm.StrategyName)
        Assert.Equal("Allocate a fixed (4.00%) percentage of the Current Equity Value, normalised by the Initial Margin Requirement (IMR). Uses MaxQuantity setting as the upper limit.", mm.StrategyDescription)
        Assert.Equal(2, r.MMContracts)
        Assert.Equal("Fixed Fractional with Margin: ((0.04 * 100000) / 2500) = 2 Contracts", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedFractionalWithATRRisk()
        Dim mm As New FixedFractionalWithATRRiskMoneyManager
        ' With a lookback of 3, the four bars give three true ranges of 4 each, so the ATR is 4.
        mm.SetParameterValue("ATR Lookback", 3)
        mm.SetParameterValue("Maximum Quantity", 900)
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.PointValue = 50
        mm.PriceBars = FourBars()
        Dim r = mm.ApplyMM(104, 100000, 1)
        ' The expected bar count is one more than the lookback of 3, since the true range of each
        ' bar also needs the close before it.
        Assert.Equal(4, mm.HistoricalBars)
        Assert.Equal("Fixed Fractional with ATR Risk", mm.StrategyName)
        Assert.Equal("A Fixed Fractional method of calculating number of equity to risk for Long Shares and Forex. An equity-linked allocation is used for Futures and Options. Position size can't exceed 900 shares/contracts/lots. A fixed percentage (5.00%) of the Current Equity Value, normalised by (AtrMultiplier * ATR Current) >= 1 is returned (FixedRiskAmount / (AtrMultiplier * ATR Current)). The formula depends on the contract specifications and the currency rates used.", mm.StrategyDescription)
        ' 5% of 100000 is 5000, and one ATR of 4 points at 50 per point is 200, so 5000 / 200 =
        ' 25.
        Assert.Equal(25, r.MMContracts)
        Assert.Equal("Fixed Fractional with ATR Risk: ((0.05*100000) / (1*4*50) = 25 Contracts", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedFractionWithStandardDeviationRisk()
        Dim mm As New FixedFractionalWithStdDeviationRiskMoneyManager
        mm.SetParameterValue("STD Lookback", 3)
        mm.SetParameterValue("Maximum Quantity", 900)
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.PointValue = 50
        mm.PriceBars = FourBars()
        ' The three newest closes, 104, 102 and 100, have a sample standard deviation of 2. So
        ' 5000 / (1 * 2 * 50) gives the expected 50.
        Dim r = mm.ApplyMM(104, 100000, 1)
        Assert.Equal("Fixed Fraction with Standard Deviation Risk", mm.StrategyName)
        Assert.StartsWith("Fixed Fractional Money Management with Standard Deviation Risk. Position size can't exceed 900 shares/contracts/lots.", mm.StrategyDescription)
        Assert.Equal(50, r.MMContracts)
        Assert.Equal("Fixed Fraction with Standard Deviation Risk: ((0.05*100000) / (1*2*50) = 50 Contracts", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedFractionalByPrice()
        Dim mm As New FixedFractionalByPriceMoneyManagement
        mm.InstRec.AssetClass = exAssetClass.Stocks
        ' A rate of 2 turns the price of 25 into 50 per share, so 5000 / 50 = 100 shares.
        Dim r = mm.ApplyMM(25, 100000, 2)
        Assert.Equal("Fixed Fractional By Price", mm.StrategyName)
        Assert.Equal("Allocate a fixed 5.00% of current equity per unit. As price rises, fewer units will be bought.", mm.StrategyDescription)
        Assert.Equal(100, r.MMContracts)
        Assert.Equal("Fixed Fractional By Price: ((0.05 * 100000) / (25 * 2)) = 100 Shares", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedFractionalByMarketValue()
        Dim mm As New FixedFractionalByMarketValueMoneyManagement
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.PointValue = 20
        ' Market value is price times point value, 50 * 20 = 1000, and 5000 / 1000 = 5 contracts.
        Dim r = mm.ApplyMM(50, 100000, 1)
        Assert.Equal("Fixed Fractional By Market Value", mm.StrategyName)
        Assert.Equal("A Fixed Fractional method of calculating number of equity to risk for Long Shares and Forex. An equity-linked allocation is used for Futures and Options.", mm.StrategyDescription)
        Assert.Equal(5, r.MMContracts)
        Assert.Equal("Fixed Fractional By Market Value: ((0.05 * 100000) / (50 * 20)) = 5 Contracts", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedAmountByPrice()
        Dim mm As New FixedAmountMoneyManager
        mm.SetParameterValue("Fixed Amount", 12000)
        mm.InstRec.AssetClass = exAssetClass.Forex
        ' Equity 0 plays no part in a fixed amount. Asset class Forex makes the expected text say
        ' Units, and 12000 / 62.5 = 192.
        Dim r = mm.ApplyMM(50, 0, 1.25)
        Assert.Equal("Fixed Amount By Price", mm.StrategyName)
        Assert.Equal("Allocate a fixed dollar amount (12000) per unit", mm.StrategyDescription)
        Assert.Equal(192, r.MMContracts)
        Assert.Equal("Fixed Amount By Price: (12000 / (50 * 1.25)) = 192 Units", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedAmountByMarketValueShowsTheRateOnce()
        Dim mm As New FixedAmountByMarketValueMoneyManager
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.PointValue = 20
        ' With the default Fixed Amount of 10000, 10000 / (50 * 20 * 1.25) = 10000 / 1250 = 8
        ' contracts.
        Dim r = mm.ApplyMM(50, 0, 1.25)
        Assert.Equal("Fixed Amount By Market Value", mm.StrategyName)
        Assert.Equal("A Fixed Amount method of calculating number of shares for Long Shares and Forex. An equity-linked allocation is used for Futures and Options.", mm.StrategyDescription)
        Assert.Equal(8, r.MMContracts)
        Assert.Equal("Fixed Amount By Market Value: (10000 / (50 * 20 * 1.25)) = 8 Contracts", r.MMInfo)
        ' At a rate of 1 the expected text has another layout, without the inner parentheses, and
        ' 10000 / 1000 gives 10.
        Assert.Equal("Fixed Amount By Market Value: (10000 / 50 * 20 * 1) = 10 Contracts", mm.ApplyMM(50, 0, 1).MMInfo)
    End Sub

    <Fact>
    Public Sub FixedAmountWithATRRisk()
        Dim mm As New FixedAmountWithATRRiskMoneyManager
        mm.SetParameterValue("ATR Lookback", 3)
        mm.SetParameterValue("ATR Multiplier", 2)
        mm.SetParameterValue("Maximum Quantity", 900)
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.PointValue = 50
        mm.PriceBars = FourBars()
        ' The basis is multiplier 2 times ATR 4 times point value 50, which is 400. The default
        ' amount of 10000 over it is 25.
        Dim r = mm.ApplyMM(104, 0, 1)
        Assert.Equal(4, mm.HistoricalBars)
        Assert.Equal("Fixed Amount with ATR Risk", mm.StrategyName)
        Assert.StartsWith("Position size can't exceed 900 shares/contracts/lots.", mm.StrategyDescription)
        Assert.Equal(25, r.MMContracts)
        Assert.Equal("Fixed Amount with ATR Risk: (10000 / 400) = 25 Contracts", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedAmountWithMargin()
        Dim mm As New FixedAmountWithMarginMoneyManager
        mm.SetParameterValue("Fixed Amount", 20000)
        mm.InstRec.AssetClass = exAssetClass.Futures
        mm.InstRec.Margin = 3000
        ' 20000 / 3000 is 6.67. The expected 6 is its whole part, not the nearest whole number.
        Dim r = mm.ApplyMM(1200, 0, 1)
        Assert.Equal("Fixed Amount with Margin", mm.StrategyName)
        Assert.Equal("Allocate a fixed multiple (20000) of current Initial Margin.", mm.StrategyDescription)
        Assert.Equal(6, r.MMContracts)
        Assert.Equal("Fixed Amount with Margin: (20000 / 3000) = 6 Contracts", r.MMInfo)
    End Sub

    <Fact>
    Public Sub QuantityPerAmount()
        Dim mm As New FixedContractPerAmountMoneyManager
        mm.SetParameterValue("Quantity", 3)
        mm.InstRec.AssetClass = exAssetClass.Stocks
        ' Equity of 50000 holds two whole blocks of the default amount 20000. Two blocks of
        ' Quantity 3 give the expected 6 shares.
        Dim r = mm.ApplyMM(10, 50000, 1)
        Assert.Equal("Quantity Per Amount", mm.StrategyName)
        Assert.Equal("Quantity will be based on 20000 dollars.", mm.StrategyDescription)
        Assert.Equal(6, r.MMContracts)
        Assert.Equal("Quantity Per Amount: 50000 / 20000 = 6 Shares", r.MMInfo)
    End Sub

    <Fact>
    Public Sub FixedAllocation()
        Dim allocation As New pmFixedGroupAllocation
        ' The parameter is given as a percentage, 25, while GetAllocation is expected to return
        ' the fraction 0.25.
        allocation.SetParameterValue("Fixed Allocation Percent", 25)
        Assert.Equal("Fixed Allocation", allocation.StrategyName)
        Assert.Equal("Allocate 25.00% of current Portfolio Equity to the System Group.", allocation.StrategyDescription)
        ' Empty equity records are enough here, since the expected allocation depends only on the
        ' parameter.
        Assert.Equal(0.25, allocation.GetAllocation(New exEquityBarRecord, New exEquityBarRecord))
    End Sub
End Class

''' <summary>The example program, which does the host's part: what a user runs.</summary>
Public Class ExampleTests
    Inherits HostTest

    <Fact>
    Public Sub RunsTheNamedStrategyOnTheInputsGiven()
        ' Main writes to Console.Out, so its output is captured in a StringWriter for both runs.
        Dim output As New StringWriter
        Dim console = System.Console.Out
        System.Console.SetOut(output)
        Try
            ' Asset class 2 is Forex. The parameter key contains a space, which works because only
            ' the first equals sign splits an argument.
            Assert.Equal(0, Example.Program.Main({"FixedAmountMoneyManager", "price=50", "rate=1.25", "assetclass=2", "Fixed Amount=12000"}))
            ' An unknown class name returns 1 after printing the message and the list of
            ' strategies.
            Assert.Equal(1, Example.Program.Main({"NoSuchStrategy"}))
        Finally
            ' Restored in Finally so that a failing assertion does not leave later tests writing
            ' into the captured output.
            System.Console.SetOut(console)
        End Try
        ' Entries 0 and 1 are name and description, then one entry per parameter. Quantity sits at
        ' index 5 only while this strategy has three parameters.
        Dim lines = output.ToString().Split({Environment.NewLine}, StringSplitOptions.None)
        Assert.StartsWith("Parameter:   Fixed Amount = 12000 (default 10000): The fixed amount of cash to be allocated", lines(2))
        Assert.Equal("Quantity:    192", lines(5))
        Assert.Equal("MMInfo:      Fixed Amount By Price: (12000 / (50 * 1.25)) = 192 Units", lines(6))
        ' The first run prints no QA log line, so the second run's message follows directly at
        ' index 7.
        Assert.Equal("There is no strategy class named NoSuchStrategy. The strategies are:", lines(7))
        ' The listing of the failed run includes group allocation classes as well as money
        ' managers.
        Assert.Contains("pmFixedGroupAllocation", output.ToString())
    End Sub
End Class
