''' <summary>Test classes inherit this to run in the culture that the expected texts are written in.</summary>
Public MustInherit Class HostTest
    Protected Sub New()
        CultureInfo.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
    End Sub

    ''' <summary>Four daily bars, newest first, as the host hands them over: closes 104, 102, 100
    ''' and 98; the three true ranges are all 4, the newest one reaching down to the previous close.</summary>
    Protected Shared Function FourBars() As exPriceBarRecord()
        Return {Bar(4, 106, 103, 104), Bar(3, 103, 99, 102), Bar(2, 101, 97, 100), Bar(1, 99, 96, 98)}
    End Function

    Private Shared Function Bar(ByVal day As Integer, ByVal high As Double, ByVal low As Double, ByVal close As Double) As exPriceBarRecord
        Return New exPriceBarRecord With {.BarDate = New Date(2026, 1, day), .High = high, .Low = low, .Close = close}
    End Function
End Class
