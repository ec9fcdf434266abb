Imports pmInterface

Public Class pmFixedGroupAllocation
    Inherits IpmGroupAllocationBase

    Private fixedpercent As Double = 100

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Both equity records are ignored. The result is a fraction, so the default 100 gives 1.0
    ''' and 25 gives 0.25 of portfolio equity.
    ''' </summary>
    Public Overrides Function GetAllocation(ByVal PortEqity As pmExData.exEquityBarRecord, ByVal GroupEquity As pmExData.exEquityBarRecord) As Double
        'We assume the group equity is the same as the sizer
        'This is not always the case.
        Return (fixedpercent / 100)
    End Function

    Protected Overrides Sub RecalcControlVariables()
        ' This parameter is on a 0 to 100 scale, unlike Percent Risk in the money managers,
        ' which is a fraction.
        fixedpercent = GetParameterNumericValue("Fixed Allocation Percent")

        StrategyDescription = "Allocate " & FormatPercent(fixedpercent / 100) & _
                              " of current Portfolio Equity to the System Group."
    End Sub

    Protected Overrides Sub SetInitialValues()
        'Set initial values for all parameters owned by this strategy
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_ALLOCATION
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_ALLOCATION
        LogFileName = "pmFixedGroupAllocation.log"

        AddParameter("Fixed Allocation Percent", pmInterface.pmExData.exParamType.prmNumber, 100, My.Resources.STR_PARAM_DESC_FIXED_ALLOCATION_PERCENT)
    End Sub
End Class
