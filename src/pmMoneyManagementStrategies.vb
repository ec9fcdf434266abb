' Two money-management strategies that each turn a sizing request into an exMMResultRecord holding
' a quantity and a text explanation. One returns a fixed quantity; the other divides a fraction of
' equity by the margin per unit. Each class registers its parameters in SetInitialValues and
' copies them into private fields in RecalcControlVariables. ApplyMM reads only those fields, so a
' parameter change takes effect once RecalcControlVariables has run.
Imports pmInterface

Public Class FixedContractsMoneyManager
    Inherits pmInterface.pmMoneyManagementBase

    ''' <summary>
    ''' Holds 1 until RecalcControlVariables loads the "Fixed Quantity" parameter.
    ''' </summary>
    Private fixedQty As Double = 1

    Public Sub New()

    End Sub

    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        ' exchRate - Right now this is unused.  However, if the contract is traded in foreign currency, then equity will be set
        '            to the foreign currency equivalent of the shown currency.  exchRate will let you make the conversion back
        '            to the shown currency.  For instance, Gold at 1200 means the foreign currency equivalent and that times
        '            the exchRate gives you a recognizable price.

        Dim MMInfo As String = "Quantity=" & fixedQty.ToString
        Dim QALogMessage As String = ""
        Dim currResult As New pmExData.exMMResultRecord

        ' Every listed asset class gets the same quantity; only the labels differ. Any other asset
        ' class leaves MMContracts and MMInfo unassigned on the result and QALogMessage empty.
        Select Case InstRec.AssetClass
            Case pmExData.exAssetClass.Stocks
                QALogMessage = "Fixed Shares"
                MMInfo = "Fixed Shares =" & fixedQty.ToString
                currResult.MMInfo = StrategyName & ": " & MMInfo
                currResult.MMContracts = fixedQty
            Case pmExData.exAssetClass.Futures
                QALogMessage = "Fixed Contracts"
                MMInfo = "Fixed Contracts =" & fixedQty.ToString
                currResult.MMInfo = StrategyName & ": " & MMInfo
                currResult.MMContracts = fixedQty
            Case pmExData.exAssetClass.Forex
                QALogMessage = "Fixed Units"
                MMInfo = "Fixed Units =" & fixedQty.ToString
                currResult.MMInfo = StrategyName & ": " & MMInfo
                currResult.MMContracts = fixedQty
        End Select
        ' Each QA entry is a header with the symbol and bar time, the quantity line, then a blank
        ' separator line.
        If QALog = True Then
            WriteToQALog("**** Fixed Quantity for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
            WriteToQALog(QALogMessage & vbTab & currResult.MMContracts.ToString)
            WriteToQALog("")
        End If
        Return currResult
    End Function

    Protected Overrides Sub RecalcControlVariables()
        fixedQty = GetParameterNumericValue("Fixed Quantity")

        StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_QUANTITY_FORMAT, fixedQty)
    End Sub

    ''' <summary>
    ''' The parameter name must match the string read in RecalcControlVariables exactly, or the
    ''' lookup will not find this parameter.
    ''' </summary>
    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_QUANTITY
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_QUANTITY
        LogFileName = "pmMMFixedContract.log"

        'Parameters
        AddParameter("Fixed Quantity", pmInterface.pmExData.exParamType.prmNumber, 1, My.Resources.STR_PARAM_DESC_FIXED_QUANTITY)
    End Sub
End Class

Public Class FixedFractionalWithMarginMoneyManagement
    Inherits pmInterface.pmMoneyManagementBase

    ''' <summary>
    ''' These fields stay at zero until RecalcControlVariables runs. pctRisk is a fraction of
    ''' equity, not a whole percent; the default 0.05 is shown as 5% by FormatPercent.
    ''' </summary>
    Private pctRisk As Double
    Private multipl As Double
    Private roundn As Double
    Private maxContracts As Double

    Public Sub New()

    End Sub

    Public Overrides Function ApplyMM(ByRef strikePrice As Double, ByRef equity As Double, ByRef exchRate As Double) As pmInterface.pmExData.exMMResultRecord
        Dim marginReq As Decimal
        Dim calcQtyDbl As Double
        Dim MMInfo As String
        Dim contText As String = ""

        marginReq = InstRec.Margin
        ' For percent margins, the margin per unit is that percent of the strike price. For
        ' example, a margin of 10 at a price of 50 gives 5 per unit.
        If InstRec.MarginType = pmExData.exMarginType.MarginPercent Then
            ' Margin requirement in % of contract value.
            marginReq = marginReq / 100 * strikePrice
        End If
        ' A zero margin or exchange rate is replaced by 1 so the divisor below is not zero.
        ' Because exchRate is ByRef, the caller's variable is also set to 1.
        If marginReq = 0 Then marginReq = 1
        If exchRate = 0 Then exchRate = 1

        ' number of contracts - DO SAME FOR BUY AND SELL OR FLIP
        Try
            ' With equity 100000, pctRisk 0.05, marginReq 2000, multipl 1 and exchRate 1, this
            ' gives 5000 / 2000 = 2.5. The result is clamped to the range 0 to maxContracts and
            ' then passed to RTZR with roundn.
            calcQtyDbl = (equity * pctRisk) / (marginReq * multipl * exchRate)
            If calcQtyDbl < 0 Then calcQtyDbl = 0
            If calcQtyDbl > maxContracts Then calcQtyDbl = maxContracts
            calcQtyDbl = RTZR(CStr(calcQtyDbl), roundn)
        Catch ex As Exception
            ' After the message box, execution continues, and calcQtyDbl keeps the last value
            ' assigned to it, which is 0 if the division itself failed.
            MsgBox("eq=" & equity.ToString _
                & vbCrLf & "pctRisk=" & pctRisk.ToString _
                & vbCrLf & "margin=" & marginReq.ToString)
        End Try

        Select Case InstRec.AssetClass
            Case pmExData.exAssetClass.Stocks
                contText = "Share"
            Case pmExData.exAssetClass.Futures
                contText = "Contract"
            Case pmExData.exAssetClass.Forex
                contText = "Unit"
        End Select

        Dim currResult As New pmExData.exMMResultRecord
        Try
            ' The divisor shown is the margin times the multiple, the allocation per position.
            If exchRate <> 1 Then
                MMInfo = "((" & RTZ(pctRisk.ToString) & " * " & RTZ(equity.ToString) & ") / (" & RTZ((marginReq * CDec(multipl)).ToString) & " * " & exchRate.ToString & ")) = " & Math.Floor(CDec(calcQtyDbl)).ToString & " " & contText & "s"
            Else
                MMInfo = "((" & RTZ(pctRisk.ToString) & " * " & RTZ(equity.ToString) & ") / " & RTZ((marginReq * CDec(multipl)).ToString) & ") = " & Math.Floor(CDec(calcQtyDbl)).ToString & " " & contText & "s"
            End If
            ' Floor always rounds the quantity down, so the 2.5 from the example becomes 2 whole
            ' units.
            currResult.MMContracts = Math.Floor(CDec(calcQtyDbl))
            currResult.MMInfo = StrategyName & ": " & MMInfo

            If QALog = True Then
                WriteToQALog("**** Fixed Fractional with Margin for " & InstRec.Symbol & " on " & PriceDate.ToString("yyyyMMdd HHmm"))
                WriteToQALog("Strike Price" & vbTab & strikePrice.ToString)
                WriteToQALog("Exchange Rate" & vbTab & exchRate.ToString)
                WriteToQALog("Round To Nearest" & vbTab & roundn.ToString)
                ' Both the raw symbol margin and the derived requirement are logged, so the
                ' percent-of-price conversion can be checked.
                WriteToQALog("Symbol Margin" & vbTab & InstRec.Margin.ToString)
                WriteToQALog("Margin Requirement" & vbTab & marginReq.ToString)
                WriteToQALog("PctRisk" & vbTab & pctRisk.ToString)
                WriteToQALog("Equity" & vbTab & equity.ToString)
                WriteToQALog(contText & "s" & vbTab & currResult.MMContracts.ToString)
                WriteToQALog("")
            End If

            Return currResult

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Protected Overrides Sub RecalcControlVariables()
        pctRisk = GetParameterNumericValue("Percent Risk")
        multipl = GetParameterNumericValue("Multiple of Margin")
        roundn = GetParameterNumericValue("Round Quantity")
        maxContracts = GetParameterNumericValue("Maximum Quantity")

        ' The format string receives the multiple, then the maximum quantity, then the risk shown
        ' as a percent.
        StrategyDescription = String.Format(My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_MARGIN_FORMAT, multipl, maxContracts, FormatPercent(pctRisk))
    End Sub

    Protected Overrides Sub SetInitialValues()
        StrategyName = My.Resources.STR_STRATEGY_NAME_FIXED_FRACTIONAL_WITH_MARGIN
        StrategyDescription = My.Resources.STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_MARGIN
        LogFileName = "pmMMFFWithMargin.log"

        'Parameters
        AddParameter("Percent Risk", pmInterface.pmExData.exParamType.prmNumber, 0.05, My.Resources.STR_PARAM_DESC_PERCENT_RISK)
        AddParameter("Multiple of Margin", pmInterface.pmExData.exParamType.prmNumber, 1, My.Resources.STR_PARAM_DESC_MULTIPLE_OF_MARGIN)
        AddParameter("Maximum Quantity", pmInterface.pmExData.exParamType.prmNumber, 5000, My.Resources.STR_PARAM_DESC_MAX_QUANTITY)
        AddParameter("Round Quantity", pmInterface.pmExData.exParamType.prmNumber, 1, My.Resources.STR_PARAM_DESC_ROUND_QUANTITY)
    End Sub
End Class
