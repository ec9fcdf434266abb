' Sizes a position so that its market value comes to a fixed cash amount, where market value is
' price times point value converted at the exchange rate. SetInitialValues registers the three
' parameters with their defaults. RecalcControlVariables reads them into the fields and rebuilds
' the description. ApplyMM uses those fields, so they hold values only after
' RecalcControlVariables has run. ApplyMM floors, caps and rounds the quantity, returns it with
' the formula as text, and writes the inputs to the QA log when that is on.
Imports pmInterface.pmExData

Public Class FixedAmountByMarketValueMoneyManager
    Inherits pmInterface.pmMoneyManagementBase
    ''' <summary>
    ''' The fields are filled by RecalcControlVariables from the parameter names declared in
    ''' SetInitialValues, so the names in both places must match exactly.
    ''' </summary>
    Dim fixedAmt As Double
    Dim roundn As Double
    Dim maxContracts As Double

    Protected Overrides Sub RecalcControlVariables()
        fixedAmt = GetParameterNumericValue("Fixed Amount")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")
        Me.StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_BY_MARKET_VALUE_FORMAT, fixedAmt, maxContracts, roundn)
    End Sub

    Protected Overrides Sub SetInitialValues()
        MyBase.StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_AMOUNT_BY_MARKET_VALUE
        MyBase.StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_BY_MARKET_VALUE
        MyBase.LogFileName = "pmMMFixedAmountMktValue.log"
        MyBase.AddParameter("Fixed Amount", exParamType.exPTInteger, 10000, My.Resources.STR_PARAM_DESC_FIXED_AMOUNT)
        MyBase.AddParameter("Maximum Quantity", exParamType.exPTInteger, 5000, My.Resources.STR_PARAM_DESC_MAX_NUMBER_CONTRACTS)
        MyBase.AddParameter("Round Quantity", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_ROUND_QUANTITY)
    End Sub

    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        Dim pointValue As Decimal = InstRec.PointValue
        Dim MMInfo As String = ""
        Dim basis As Decimal = 0
        Dim maxqty As Decimal = maxContracts
        Dim contracts As Decimal
        Dim famt As Decimal = fixedAmt
        ' exchRate is ByRef, so a zero rate is replaced with 1 in the caller's variable as well,
        ' and the price is then treated as already in account currency.
        If exchRate = 0 Then
            exchRate = 1
        End If
        Dim txt As String = ""
        Select Case InstRec.AssetClass
            Case exAssetClass.Futures
                txt = "Contract"
            Case exAssetClass.Forex
                txt = "Unit"
            Case exAssetClass.Stocks
                txt = "Share"
            ' Other asset classes leave the word empty, so the formula text ends in just "s".
            Case Else
        End Select
        Dim result As pmInterface.pmExData.exMMResultRecord = Nothing

        Try
            basis = strikePrice * pointValue
            Dim ps As String = RTZ(strikePrice.ToString) & " * " & RTZ(pointValue.ToString) & " * " & exchRate.ToString
            If basis = 0 Then
                contracts = 0
            Else
                ' Example: amount 10000, price 50, point value 2 and rate 1 give 10000 / 100 =
                ' 100; with rate 1.25 the divisor is 125 and the result 80.
                contracts = fixedAmt / (basis * exchRate)
            End If
            If contracts < 0 Then contracts = 0
            ' Whole units are taken before the Maximum Quantity cap, and RTZR then receives the
            ' capped value as text together with the Round Quantity setting.
            contracts = Math.Floor(contracts)
            If contracts > maxqty Then contracts = maxqty
            contracts = RTZR(CStr(contracts), roundn)
            ' With a rate other than 1 the price product gets its own parentheses, so 10000 / (50
            ' * 2 * 1.25) reads as a single divisor.
            If exchRate <> 1 Then
                MMInfo = "(" & RTZ(famt.ToString) & " / (" & ps & ")) = " & contracts.ToString & " " & txt & "s"
            Else
                MMInfo = "(" & RTZ(famt.ToString) & " / " & ps & ") = " & contracts.ToString & " " & txt & "s"
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' Floored again so the stored quantity is a whole number whatever RTZR returns.
        result.MMContracts = Math.Floor(contracts)
        result.MMInfo = MyBase.StrategyName & ": " & MMInfo
        If QALog Then
            WriteToQALog("**** Fixed Amount by Market Value for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
            WriteToQALog("Fixed Amount" & vbTab & famt.ToString)
            WriteToQALog("Strike Price" & vbTab & strikePrice.ToString)
            WriteToQALog("Basis" & vbTab & basis.ToString)
            WriteToQALog("Exchange Rate" & vbTab & exchRate.ToString)
            WriteToQALog("Round To Nearest" & vbTab & roundn.ToString)
            WriteToQALog(txt & "s" & vbTab & contracts.ToString)
            WriteToQALog("")
        End If
        Return result
    End Function

End Class
