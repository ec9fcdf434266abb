' Sizes a position as a fixed cash amount divided by the raw price times the exchange rate, with
' no point value, so each unit is taken to cost one price. SetInitialValues declares the
' parameters, RecalcControlVariables reads them into the fields, and ApplyMM uses them. ApplyMM
' floors, caps and rounds the quantity, returns it with the formula as text, and logs the inputs
' when the QA log is on.
Imports pmInterface.pmExData

Public Class FixedAmountMoneyManager
    Inherits pmInterface.pmMoneyManagementBase
    Dim fixedAmt As Double
    Dim roundn As Double
    Dim maxContracts As Double

    Protected Overrides Sub RecalcControlVariables()
        fixedAmt = GetParameterNumericValue("Fixed Amount")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")
        Me.StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_BY_PRICE_FORMAT, fixedAmt, maxContracts, roundn)
    End Sub

    Protected Overrides Sub SetInitialValues()
        MyBase.StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_AMOUNT_BY_PRICE
        MyBase.StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_AMOUNT_BY_PRICE
        MyBase.LogFileName = "pmMMFixedAmountPrice.log"
        MyBase.AddParameter("Fixed Amount", exParamType.exPTInteger, 10000, My.Resources.STR_PARAM_DESC_FIXED_AMOUNT)
        MyBase.AddParameter("Maximum Quantity", exParamType.exPTInteger, 5000, My.Resources.STR_PARAM_DESC_MAX_NUMBER_CONTRACTS)
        MyBase.AddParameter("Round Quantity", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_ROUND_QUANTITY)
    End Sub

    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        Dim MMInfo As String = ""
        Dim basis As Decimal = 0
        Dim maxqty As Decimal = maxContracts
        Dim contracts As Decimal
        Dim famt As Decimal = fixedAmt
        ' Replacing a zero rate with 1 also changes the caller's ByRef variable, and it keeps the
        ' rate from zeroing the divisor.
        If exchRate = 0 Then
            exchRate = 1
        End If
        Dim ps As String = strikePrice.ToString
        ' The basis is the price alone, unlike market value sizing, which multiplies in the point
        ' value.
        basis = strikePrice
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
                ' Example: 10000 / (25 * 1.25) = 320; with rate 1 it is 10000 / 25 = 400. A zero
                ' price is caught above and gives zero.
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
            WriteToQALog("**** Fixed Amount by Price for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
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
