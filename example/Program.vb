' A short example that does the host program's part: it loads MMStrategies.dll, creates one
' strategy, hands it the parameters, the instrument and the price bars given on the command line,
' and prints what the strategy computes.
Public Module Program

    Function Main(ByVal args As String()) As Integer
        ' The DLL is looked up beside the running program, not in the current directory.
        Dim library = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MMStrategies.dll"))
        ' Keeps classes that can be created and that derive from either base class. Sorting by
        ' name gives the listing the same order on every run.
        Dim strategyTypes = library.GetTypes().Where(Function(t) Not t.IsAbstract AndAlso
            (GetType(pmMoneyManagementBase).IsAssignableFrom(t) OrElse GetType(IpmGroupAllocationBase).IsAssignableFrom(t))).OrderBy(Function(t) t.Name).ToList()
        If args.Length = 0 Then
            ListStrategies(strategyTypes)
            Return 0
        End If
        ' Matches the class name exactly, including case. The StrategyName shown beside it in the
        ' listing is not matched.
        Dim chosen = strategyTypes.FirstOrDefault(Function(t) t.Name = args(0))
        If chosen Is Nothing Then
            Console.WriteLine("There is no strategy class named " & args(0) & ". The strategies are:")
            ListStrategies(strategyTypes)
            Return 1
        End If

        ' The base constructor runs SetInitialValues and then RecalcControlVariables, so the
        ' parameters already exist when the arguments below set them.
        Dim strategy As pmStrategyBase = Activator.CreateInstance(chosen)
        ' This is Nothing for a group allocation. An instrument or bars key then throws, and the
        ' Catch below reports it.
        Dim moneyManager = TryCast(strategy, pmMoneyManagementBase)
        Dim price As Double = 0, equity As Double = 0, rate As Double = 1
        Try
            For Each arg As String In args.Skip(1)
                ' Splits at the first equals sign only, so "Fixed Amount=12000" gives the key
                ' "Fixed Amount" and the value "12000".
                Dim parts = arg.Split(New Char() {"="c}, 2)
                If parts.Length <> 2 Then Throw New ArgumentException("Expected key=value, not " & arg)
                Dim key = parts(0).Trim(), value = parts(1).Trim()
                ' Keys ignore case. Any other key is taken as a parameter name, whose lookup also
                ' ignores case and throws ArgumentException for a name the strategy lacks.
                Select Case key.ToLowerInvariant()
                    Case "price" : price = Number(value)
                    Case "equity" : equity = Number(value)
                    Case "rate" : rate = Number(value)
                    ' Only the exact value 1 turns the log on.
                    Case "qalog" : strategy.QALog = (value = "1")
                    Case "symbol" : moneyManager.InstRec.Symbol = value
                    Case "assetclass" : moneyManager.InstRec.AssetClass = CInt(value)
                    Case "pointvalue" : moneyManager.InstRec.PointValue = Number(value)
                    Case "margin" : moneyManager.InstRec.Margin = Number(value)
                    Case "margintype" : moneyManager.InstRec.MarginType = CInt(value)
                    Case "bars" : moneyManager.PriceBars = ReadBars(value)
                    Case Else : strategy.SetParameterValue(key, Number(value))
                End Select
            Next
        Catch ex As Exception
            ' A bad number, an unknown key or an unreadable bars file ends the run here with exit
            ' code 1, before any result is printed.
            Console.WriteLine(ex.Message)
            Return 1
        End Try

        Console.WriteLine("Strategy:    " & strategy.StrategyName)
        Console.WriteLine("Description: " & strategy.StrategyDescription)
        For Each p As exParameterRecord In strategy.Parameters
            Console.WriteLine("Parameter:   " & p.Name & " = " & p.Value.ToString(CultureInfo.InvariantCulture) &
                              " (default " & p.DefaultValue.ToString(CultureInfo.InvariantCulture) & "): " & p.Description)
        Next
        If moneyManager Is Nothing Then
            Dim allocation = CType(strategy, IpmGroupAllocationBase).GetAllocation(New exEquityBarRecord, New exEquityBarRecord)
            Console.WriteLine("Allocation:  " & allocation.ToString())
        Else
            ' The arguments are ByRef, so ApplyMM can write back into price, equity and rate.
            Dim result = moneyManager.ApplyMM(price, equity, rate)
            Console.WriteLine("Quantity:    " & result.MMContracts.ToString())
            Console.WriteLine("MMInfo:      " & result.MMInfo)
        End If
        If strategy.QALog Then Console.WriteLine("QA log:      " & Path.GetFullPath(strategy.LogFileName))
        Return 0
    End Function

    Private Sub ListStrategies(ByVal strategyTypes As IEnumerable(Of Type))
        For Each t As Type In strategyTypes
            ' Each type is created only to read its StrategyName, which runs its constructor.
            Console.WriteLine(t.Name.PadRight(50) & CType(Activator.CreateInstance(t), pmStrategyBase).StrategyName)
        Next
    End Sub

    Private Function Number(ByVal text As String) As Double
        ' Invariant culture reads "1.25" with a decimal point whatever the machine's culture.
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads date,high,low,close rows, oldest first, so the last row becomes bar 0.</summary>
    Private Function ReadBars(ByVal fileName As String) As exPriceBarRecord()
        Dim bars As New List(Of exPriceBarRecord)
        For Each line As String In File.ReadAllLines(fileName)
            ' Blank lines are skipped. Only the first four fields of a row are read, and a shorter
            ' row throws.
            If line.Trim() = "" Then Continue For
            Dim fields = line.Split(","c)
            bars.Add(New exPriceBarRecord With {.BarDate = Date.Parse(fields(0), CultureInfo.InvariantCulture),
                     .High = Number(fields(1)), .Low = Number(fields(2)), .Close = Number(fields(3))})
        Next
        ' The file lists the oldest bar first. Reversing puts the newest at index 0, where
        ' PriceBars keeps the current bar.
        bars.Reverse()
        Return bars.ToArray()
    End Function
End Module
