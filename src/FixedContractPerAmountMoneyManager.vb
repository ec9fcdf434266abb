' Gives a set quantity for each full block of equity: the number of whole Amount blocks in the
' equity, times the Quantity parameter. Price and exchange rate play no part.
' RecalcControlVariables reads the parameters declared in SetInitialValues. ApplyMM turns equity
' into the quantity, clamps and rounds it, and returns it with the division as text.
Imports pmInterface.pmExData
Public Class FixedContractPerAmountMoneyManager
    Inherits pmInterface.pmMoneyManagementBase

    ''' <summary>
    ''' Quantity and Maximum Quantity are read as integers here, while Amount and Round Quantity
    ''' stay Double.
    ''' </summary>
    Dim fixedQty As Integer
    Dim amt As Double
    Dim roundn As Double
    Dim maxContracts As Integer

    Protected Overrides Sub RecalcControlVariables()
        fixedQty = GetParameterIntegerValue("Quantity")
        amt = GetParameterNumericValue("Amount")
        maxContracts = GetParameterIntegerValue("Maximum Quantity")
        roundn = GetParameterNumericValue("Round Quantity")
        Me.StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_QUANTITY_PER_AMOUNT_FORMAT, maxContracts, amt, fixedQty)
    End Sub

    Protected Overrides Sub SetInitialValues()
        MyBase.StrategyName = My.Resources.STR_STRATEGY_NAME_QUANTITY_PER_AMOUNT
        MyBase.StrategyDescription = My.Resources.STR_STRATEGY_DESC_QUANTITY_PER_AMOUNT
        MyBase.LogFileName = "pmMMFixedQtyPerAmount.log"
        MyBase.AddParameter("Quantity", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_DESC_QUANTITY)
        MyBase.AddParameter("Amount", exParamType.exPTInteger, 20000, My.Resources.STR_PARAM_DESC_AMOUNT)
        MyBase.AddParameter("Maximum Quantity", exParamType.exPTInteger, 5000, My.Resources.STR_PARAM_DESC_MAX_QUANTITY)
        MyBase.AddParameter("Round Quantity", exParamType.exPTInteger, 1, My.Resources.STR_PARAM_DESC_ROUND_QUANTITY)
    End Sub

    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        Dim result As New exMMResultRecord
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
        Dim mc As Decimal = maxContracts
        Dim qty As Decimal = 0
        ' A zero or negative Amount returns zero at once, which also keeps the division below from
        ' dividing by zero.
        If amt <= 0 Then
            result.MMContracts = 0
            result.MMInfo = MyBase.StrategyName & ": Amt Paramenter <= 0, no " & txt & "s"
            Return result
        End If
        ' Equity resolves to the ByRef equity parameter, held as Decimal so the division and Int
        ' work in Decimal.
        Dim eq As Decimal = Equity
        Try
            ' Example: equity 50000 and amount 20000 give Int(2.5) = 2, times quantity 1 = 2. Int
            ' rounds toward negative infinity, so Int(-0.5) = -1, which is clamped to 0 below.
            qty = Int(eq / amt) * fixedQty
        Catch ex As Exception
            ' Any failure in the division or multiplication returns zero with the exception's
            ' message instead of passing the exception on.
            result.MMContracts = 0
            result.MMInfo = MyBase.StrategyName & ": Error calculating " & txt & "s. " & ex.Message
            Return result
        End Try
        ' Negative equity gives 0, and the cap is applied before rounding, so RTZR gets a value
        ' no larger than the maximum.
        If qty < 0 Then qty = 0
        If qty > mc Then qty = mc
        qty = RTZR(CStr(qty), roundn)
        result.MMContracts = qty
        ' The text shows equity over Amount but ends with the final quantity, which already
        ' includes the Quantity multiple, the cap and the rounding.
        result.MMInfo = MyBase.StrategyName & ": " & RTZ(eq.ToString) & " / " & RTZ(amt.ToString) & " = " & qty.ToString & " " & txt
        ' The unit word gets an "s" unless the quantity is exactly 1, so 0 reads as plural.
        If result.MMContracts <> 1 Then result.MMInfo &= "s"
        If QALog Then
            WriteToQALog("**** Fixed Contracts per Amount for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
            WriteToQALog("Fixed Amount" & vbTab & amt.ToString)
            WriteToQALog("Equity" & vbTab & eq.ToString)
            WriteToQALog("Qty per Amount" & vbTab & fixedQty.ToString)
            WriteToQALog(txt & "s" & vbTab & qty.ToString)
            WriteToQALog("")
        End If
        Return result
    End Function
End Class
