' Stand-in for the host program's SDK assembly pmInterface, which is not available here. It holds
' what the host hands a money manager (the instrument and the price bars) and the RTZ and RTZR
' helpers that the strategies call.

Public MustInherit Class pmMoneyManagementBase
    Inherits pmStrategyBase

    Public Property InstRec As New exInstrumentRecord
    ''' <summary>How many bars the strategy asks the host for.</summary>
    Public Property HistoricalBars As Integer
    ''' <summary>Index 0 is the current bar; higher indexes are older.</summary>
    Public Property PriceBars As exPriceBarRecord() = {}

    Public MustOverride Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As exMMResultRecord

    Private Function Bar(ByVal index As Integer) As exPriceBarRecord
        If index < 0 OrElse index >= PriceBars.Length Then Return New exPriceBarRecord
        Return PriceBars(index)
    End Function

    Protected Function PriceDate(Optional ByVal index As Integer = 0) As Date
        Return Bar(index).BarDate
    End Function

    Protected Function PriceHigh(ByVal index As Integer) As Double
        Return Bar(index).High
    End Function

    Protected Function PriceLow(ByVal index As Integer) As Double
        Return Bar(index).Low
    End Function

    Protected Function PriceClose(ByVal index As Integer) As Double
        Return Bar(index).Close
    End Function

    ''' <summary>Removes the trailing zeros after a decimal point: "2.50" gives "2.5", "40.00" "40".</summary>
    Protected Function RTZ(ByVal text As String) As String
        Dim separator As String = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        If Not text.Contains(separator) Then Return text
        text = text.TrimEnd("0"c)
        If text.EndsWith(separator) Then text = text.Substring(0, text.Length - separator.Length)
        Return text
    End Function

    ''' <summary>Rounds the quantity to the nearest multiple of roundn; 0 leaves it unchanged.</summary>
    Protected Function RTZR(ByVal text As String, ByVal roundn As Double) As Decimal
        Dim quantity As Decimal = CDec(text)
        If roundn = 0 Then Return quantity
        Return Math.Round(quantity / CDec(roundn)) * CDec(roundn)
    End Function
End Class
