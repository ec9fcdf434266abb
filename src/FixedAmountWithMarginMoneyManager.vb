' Sizes a position as a fixed cash amount divided by the margin one unit needs, converted at the
' exchange rate. The margin comes from the instrument record; for percentage margin it is first
' turned into money per unit at the given price. RecalcControlVariables must fill the fields from
' the parameters before ApplyMM runs. ApplyMM then floors, caps and rounds the quantity, returns
' it with the formula as text, and logs the inputs when the QA log is on.
Imports pmInterface.pmExData
Public Class FixedAmountWithMarginMoneyManager
    Inherits pmInterface.pmMoneyManagementBase
    Dim fixedAmt As Double
    Dim roundn As Double
    Dim maxContracts As Double

    Protected Overrides Sub RecalcControlVariables()
        fixedAmt = GetParameterNumericValue("Fixed Amount")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")
        Me.StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_MARGIN_FORMAT, fixedAmt, maxContracts, roundn)
    End Sub

    Protected Overrides Sub SetInitialValues()
        MyBase.StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_AMOUNT_WITH_MARGIN
        MyBase.StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_MARGIN
        MyBase.LogFileName = "pmMMFixedAmountMargin.log"
        MyBase.AddParameter("Fixed Amount", exParamType.exPTInteger, 10000, My.Resources.STR_PARAM_DESC_FIXED_AMOUNT)
        MyBase.AddParameter("Maximum Quantity", exParamType.exPTInteger, 5000, My.Resources.STR_PARAM_DESC_MAX_NUMBER_CONTRACTS)
        MyBase.AddParameter("Round Quantity", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_ROUND_QUANTITY)
    End Sub

    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        Dim margin As Decimal = InstRec.Margin
        ' ps holds the margin as it appears in the formula text; for percentage margin it becomes
        ' the whole expression, so the text shows how the figure was reached.
        Dim ps As String = margin.ToString
        ' MarginPercent holds margin as a percentage of price, so margin 10 at price 50 gives 5 per
        ' unit. Any other type uses the margin as it stands.
        If InstRec.MarginType = exMarginType.MarginPercent Then
            ps = " ((" & margin.ToString & " / 100) * " & strikePrice.ToString & ")"
            margin = (margin / 100) * strikePrice
        End If

        Dim MMInfo As String = ""
        Dim basis As Decimal = 0
        Dim maxqty As Decimal = maxContracts
        Dim contracts As Decimal
        Dim famt As Decimal = fixedAmt
        ' A zero rate becomes 1, in the caller's ByRef variable as well.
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
            Case Else
        End Select
        Dim result As pmInterface.pmExData.exMMResultRecord = Nothing

        Try
            basis = margin
            If basis = 0 Then
                contracts = 0
            Else
                ' Example: amount 10000, margin 2500 and rate 1 give 4. With 10% margin at price
                ' 50 the basis is 5 and the quantity 2000, which is below the default cap of 5000.
                contracts = fixedAmt / (basis * exchRate)
            End If
            If contracts < 0 Then contracts = 0
            ' Whole units are taken first, then the Maximum Quantity cap is applied, then RTZR is
            ' given the Round Quantity setting.
            contracts = Math.Floor(contracts)
            If contracts > maxqty Then contracts = maxqty
            contracts = RTZR(CStr(contracts), roundn)
            If exchRate <> 1 Then
                MMInfo = "(" & RTZ(famt.ToString) & " / (" & ps & " * " & exchRate.ToString & ")) = " & contracts.ToString & " " & txt & "s"
            Else
                MMInfo = "(" & RTZ(famt.ToString) & " / " & ps & ") = " & contracts.ToString & " " & txt & "s"
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' Floored again so the stored quantity is a whole number.
        result.MMContracts = Math.Floor(contracts)
        result.MMInfo = MyBase.StrategyName & ": " & MMInfo
        If QALog Then
            WriteToQALog("**** Fixed Amount with Margin for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
            WriteToQALog("Fixed Amount" & vbTab & famt.ToString)
            ' The strike price is logged for every margin type, but only percentage margin uses it
            ' in the result.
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
