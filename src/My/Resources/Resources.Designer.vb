Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MMStrategies.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The position amount to be allocated to a position in Dollars or Euros when using a Hybrid Sizer. E.g. A value of 10000 considers that a position of a certain risk should be opened with an allocation of $10,000 or €10,000, depending on the account currency..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_AMOUNT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_AMOUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Number of bars for calculating the ATR for the money management risk..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_ATR_LOOKBACK() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_ATR_LOOKBACK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The ATR multiplier for calculating the ATR risk..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_ATR_MULTIPLIER() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_ATR_MULTIPLIER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Percentage of current Equity to be allocated to this strategy..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_FIXED_ALLOCATION_PERCENT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_FIXED_ALLOCATION_PERCENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The fixed amount of cash to be allocated to a new position in Dollars or Euros. E.g. A value of 10000 considers that a position should be opened with a fixed allocation of $10,000 or €10,000, depending on the account currency..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_FIXED_AMOUNT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_FIXED_AMOUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Number of units to allocate to each position. This will be treated as the minimum for each transaction..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_FIXED_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_FIXED_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Value to use as the maximum number of contracts that can be added to the portfolio on a single day..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_MAX_NUMBER_CONTRACTS() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_MAX_NUMBER_CONTRACTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Maximum position size that can be opened..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_MAX_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_MAX_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Amount that will be multiplied by margin to get the required allocation per position..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_MULTIPLE_OF_MARGIN() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_MULTIPLE_OF_MARGIN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The percentage risk of current Equity to allocate to each position. The trade size is calculated to ensure that no more than this percentage of the account will be lost if the stop is hit..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_PERCENT_RISK() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_PERCENT_RISK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The minimum size position of the underlying instrument..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Size to round the quantity to. No rounding takes place if the value is 0..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_ROUND_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_ROUND_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Number of bars to average for the Standard Deviation calculation..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_STD_LOOKBACK() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_STD_LOOKBACK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The StDev multiplier for calculating the StDev Risk..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_STD_MULTIPLIER() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_STD_MULTIPLIER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Round To Nearest.
        '''</summary>
        Friend ReadOnly Property STR_PARAM_ROUND_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_ROUND_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a percentage of current equity for each position to the System Group..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_ALLOCATION() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_ALLOCATION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed dollar amount by Market Value..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_BY_MARKET_VALUE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_BY_MARKET_VALUE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A Fixed Amount method of calculating number of shares for Long Shares and Forex. An equity-linked allocation is used for Futures and Options..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_BY_MARKET_VALUE_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_BY_MARKET_VALUE_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed dollar amount per unit.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_BY_PRICE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_BY_PRICE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed dollar amount ({0}) per unit.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_BY_PRICE_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_BY_PRICE_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Position size can&apos;t exceed {1} shares/contracts/lots. Value of FixedAmount divided by TL3BarFunctions.ATR() &gt;= 1 is returned (FixedAmount / (AtrMultiplier * ATR Current)). The formula depends on the contract specifications and the currency rates used..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_ATR_RISK_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_ATR_RISK_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed dollar amount per ${Initial Margin}.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_MARGIN() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_MARGIN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed multiple ({0}) of current Initial Margin..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_MARGIN_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_AMOUNT_WITH_MARGIN_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fractional Money Management with Standard Deviation Risk.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTION_WITH_SDR() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTION_WITH_SDR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fractional Money Management with Standard Deviation Risk. Position size can&apos;t exceed {2} shares/contracts/lots. Value of FixedRisk * Equity divided by (AtrMultiplier * StdDev) &gt;= 1 is returned (FixedRisk * Equity / (AtrMultiplier * StdDev Value)). The formula depends on the contract specifications and the currency rates used..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTION_WITH_SDR_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTION_WITH_SDR_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a percentage of Equity by Market Value..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_MARKET_VALUE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_MARKET_VALUE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A Fixed Fractional method of calculating number of equity to risk for Long Shares and Forex. An equity-linked allocation is used for Futures and Options..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_MARKET_VALUE_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_MARKET_VALUE_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed % of current equity per unit.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_PRICE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_PRICE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed {0:P} of current equity per unit. As price rises, fewer units will be bought..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_PRICE_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_BY_PRICE_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed percentage of the Current Equity Value, normalised by TL3BarFunctions.ATR() STD of Prices.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A Fixed Fractional method of calculating number of equity to risk for Long Shares and Forex. An equity-linked allocation is used for Futures and Options. Position size can&apos;t exceed {1} shares/contracts/lots. A fixed percentage ({0}) of the Current Equity Value, normalised by (AtrMultiplier * ATR Current) &gt;= 1 is returned (FixedRiskAmount / (AtrMultiplier * ATR Current)). The formula depends on the contract specifications and the currency rates used..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_ATR_RISK_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed percentage of the Current Equity Value, normalised by the Initial Margin Requirement (IMR). Uses MaxQuantity setting as the upper limit..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_MARGIN() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_MARGIN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed ({1:P}) percentage of the Current Equity Value, normalised by the Initial Margin Requirement (IMR). Uses MaxQuantity setting as the upper limit..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_MARGIN_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_FRACTIONAL_WITH_MARGIN_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed number of shares to each trade. Number of shares should be entered as the default quantity..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allocate a fixed number ({0}) of shares to each trade. This value must exceed the &quot;Minimum Trade Size&quot; of the traded instrument.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_FIXED_QUANTITY_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_FIXED_QUANTITY_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Quantity will be based on the specified dollar value..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_QUANTITY_PER_AMOUNT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_QUANTITY_PER_AMOUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Quantity will be based on {0} dollars..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_QUANTITY_PER_AMOUNT_FORMAT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_QUANTITY_PER_AMOUNT_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Allocation.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_ALLOCATION() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_ALLOCATION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Amount By Market Value.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_AMOUNT_BY_MARKET_VALUE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_AMOUNT_BY_MARKET_VALUE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Amount By Price.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_AMOUNT_BY_PRICE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_AMOUNT_BY_PRICE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Amount with ATR Risk.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_AMOUNT_WITH_ATR_RISK() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_AMOUNT_WITH_ATR_RISK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Amount with Margin.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_AMOUNT_WITH_MARGIN() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_AMOUNT_WITH_MARGIN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fraction with Standard Deviation Risk.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_FRACTION_WITH_SDR() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_FRACTION_WITH_SDR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fractional By Market Value.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_FRACTIONAL_BY_MARKET_VALUE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_FRACTIONAL_BY_MARKET_VALUE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fractional By Price.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_FRACTIONAL_BY_PRICE() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_FRACTIONAL_BY_PRICE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fractional with ATR Risk.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_FRACTIONAL_WITH_ATR_RISK() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_FRACTIONAL_WITH_ATR_RISK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Fractional with Margin.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_FRACTIONAL_WITH_MARGIN() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_FRACTIONAL_WITH_MARGIN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Fixed Quantity.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_FIXED_QUANTITY() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_FIXED_QUANTITY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Quantity Per Amount.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_QUANTITY_PER_AMOUNT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_QUANTITY_PER_AMOUNT", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
