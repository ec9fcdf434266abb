' Stand-in for the host program's SDK assembly pmInterface, which is not available here. It does
' the host's part for the members that MMStrategies calls: the parameter store, the strategy's
' name and description, and the QA log file.

Public MustInherit Class pmStrategyBase
    Private ReadOnly parameterList As New List(Of exParameterRecord)

    Public Property StrategyName As String
    Public Property StrategyDescription As String
    Public Property LogFileName As String
    Public Property QALog As Boolean

    Protected Sub New()
        SetInitialValues()
        RecalcControlVariables()
    End Sub

    Protected MustOverride Sub SetInitialValues()
    Protected MustOverride Sub RecalcControlVariables()

    ''' <summary>The parameters in the order the strategy added them, as the host reads them.</summary>
    Public ReadOnly Property Parameters As IList(Of exParameterRecord)
        Get
            Return parameterList.AsReadOnly()
        End Get
    End Property

    Protected Sub AddParameter(ByVal name As String, ByVal paramType As exParamType, ByVal defaultValue As Double, ByVal description As String)
        parameterList.Add(New exParameterRecord With {.Name = name, .ParamType = paramType, .DefaultValue = defaultValue, .Value = defaultValue, .Description = description})
    End Sub

    ''' <summary>Sets a parameter as the host does, then lets the strategy recalculate.</summary>
    Public Sub SetParameterValue(ByVal name As String, ByVal value As Double)
        FindParameter(name).Value = value
        RecalcControlVariables()
    End Sub

    Protected Function GetParameterNumericValue(ByVal name As String) As Double
        Return FindParameter(name).Value
    End Function

    Protected Function GetParameterIntegerValue(ByVal name As String) As Integer
        Return CInt(FindParameter(name).Value)
    End Function

    Private Function FindParameter(ByVal name As String) As exParameterRecord
        For Each p As exParameterRecord In parameterList
            If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then Return p
        Next
        Throw New ArgumentException(StrategyName & " has no parameter named """ & name & """")
    End Function

    ''' <summary>Appends one line to the file named LogFileName.</summary>
    Protected Sub WriteToQALog(ByVal text As String)
        File.AppendAllText(LogFileName, text & Environment.NewLine)
    End Sub

    ''' <summary>The spreadsheet row number of the last line in the QA log file.</summary>
    Protected ReadOnly Property QALogRow As Integer
        Get
            If Not File.Exists(LogFileName) Then Return 0
            Return File.ReadAllLines(LogFileName).Length
        End Get
    End Property
End Class

Public MustInherit Class IpmGroupAllocationBase
    Inherits pmStrategyBase

    Public MustOverride Function GetAllocation(ByVal PortEquity As exEquityBarRecord, ByVal GroupEquity As exEquityBarRecord) As Double
End Class
