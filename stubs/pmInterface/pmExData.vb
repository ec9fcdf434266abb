' Stand-in for the host program's SDK assembly pmInterface, which is not available here: the
' records and enumerations that MMStrategies uses, with the values its code compares against.
Namespace pmExData

    Public Enum exParamType
        exPTInteger
        prmNumber
        Numeric
    End Enum

    Public Enum exAssetClass
        Futures = 1
        Forex = 2
        Stocks = 3
    End Enum

    Public Enum pmAssetClass
        Futures = 1
        ForeignExchange = 2
        Stocks = 3
    End Enum

    Public Enum exMarginType
        MarginPercent = 2
    End Enum

    ''' <summary>The quantity to trade and a one-line explanation of how it was reached.</summary>
    Public Structure exMMResultRecord
        Public MMContracts As Double
        Public MMInfo As String
    End Structure

    ''' <summary>An equity bar of the portfolio or of a system group.</summary>
    Public Class exEquityBarRecord
    End Class

    ''' <summary>The instrument being sized. MarginType exMarginType.MarginPercent holds Margin as a
    ''' percentage of price.</summary>
    Public Class exInstrumentRecord
        Public Symbol As String = ""
        Public AssetClass As exAssetClass
        Public PointValue As Double = 1
        Public Margin As Double
        Public MarginType As exMarginType
    End Class

    ''' <summary>One price bar that the host hands to a strategy.</summary>
    Public Class exPriceBarRecord
        Public BarDate As Date
        Public High As Double
        Public Low As Double
        Public Close As Double
    End Class

    ''' <summary>A strategy parameter as the host shows it: name, type, default and description.</summary>
    Public Class exParameterRecord
        Public Name As String
        Public ParamType As exParamType
        Public DefaultValue As Double
        Public Value As Double
        Public Description As String
    End Class

End Namespace
