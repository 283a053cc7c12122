''' <summary>
''' Works through Contracts and Contract.AllocateTiers with hand-worked numbers: rate and usage
''' tiers, the uncovered-flow message, the peak charge, the sign of a sale, the period-weighted cost
''' and the DisplayCosts text. MsgLog is passed as the host application. Contracts.vb is late-bound,
''' so any object whose Application has a Msg taking a string will do.
''' </summary>
Public Class ContractsTests

    ' The host's application object, as far as AllocateTiers calls it: Msg records the line.
    Public Class MsgLog
        Public Lines As New List(Of String)

        Public ReadOnly Property Application() As MsgLog
            Get
                Application = Me
            End Get
        End Property

        Public Sub Msg(ByVal Text As String)
            Lines.Add(Text)
        End Sub
    End Class

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts with an empty log.
    ''' </summary>
    Private Log As New MsgLog

    ' One contract with the given value and flags; its tiers are added by the caller.
    Private Function OneContract(ByVal Value As Double, Optional ByVal BuyOrSell As Short = 0, Optional ByVal ByTotal As Short = 0, Optional ByVal UseForecast As Short = 0, Optional ByVal DoPeak As Short = 0, Optional ByVal Forecast As Double = 0, Optional ByVal UsedToDate As Double = 0) As Contracts
        OneContract = New Contracts
        ' The peak test relies on the fixed PeakPrice 2 and OldPeak 100 given here.
        OneContract.AddContract("E1", "Grid", "Elec1", "Elec", Value, 3, BuyOrSell, ByTotal, UseForecast, DoPeak, 0, Forecast, UsedToDate, 2, 100)
    End Function

    <Fact> Public Sub RateTiersFillByPriorityBetweenTheirLimits()
        Dim List As Contracts = OneContract(120)
        List.AddTier("E1", "T1", 1, 0, 0.1, 5, 0, 100, 0, 0, 1)
        List.AddTier("E1", "T2", 2, 0, 0.2, 0, 0, 30, 0, 0, 1)
        List.AddTier("E1", "T3", 3, 0, 0.5, 0, 10, 1000, 0, 0, 1)
        ' T1 takes 100 of the 120 and T2 takes the other 20. T3 still takes its lower limit of 10
        ' though nothing is left. The cost is 0.1 × 100 + 5, then 0.2 × 20, then 0.5 × 10.
        List.Item(1).AllocateTiers(Log, False)

        Assert.Equal(100, List.Item("E1").Contract_Tiers.Item("T1").Tier_Flow)
        Assert.Equal(20, List.Item("E1").Contract_Tiers.Item("T2").Tier_Flow)
        Assert.Equal(10, List.Item("E1").Contract_Tiers.Item("T3").Tier_Flow)
        Assert.Equal(10 + 5 + 4 + 5, List.Item(1).Contract_Cost, 9)
        Assert.Empty(Log.Lines)
    End Sub

    <Fact> Public Sub UsageTiersTakeWhatRemainsAfterUsageToDateOrForecast()
        Dim ToDate As Contracts = OneContract(30, ByTotal:=1, UsedToDate:=800, Forecast:=5000)
        Dim Forecast As Contracts = OneContract(30, ByTotal:=1, UseForecast:=1, Forecast:=1200, UsedToDate:=0)

        ' To date, U1 has 200 of 1000 left, so 20 a period, and U2 raises the last 10 to its lower
        ' 50. The forecast of 1200 fills U1 and 200 of U2, which leaves U2 limits of 300 / 10 and
        ' 4800 / 10.
        For Each List As Contracts In {ToDate, Forecast}
            List.AddTier("E1", "U1", 1, 0, 0.1, 0, 0, 0, 0, 1000, 10)
            List.AddTier("E1", "U2", 2, 0, 0.2, 0, 0, 0, 500, 5000, 10)
            List.Item(1).AllocateTiers(Log, False)
        Next

        ' 200 of U1's 1000 remain over 10 periods; U2 takes at least 500 / 10.
        Assert.Equal(20, ToDate.Item(1).Contract_Tiers.Item("U1").Tier_Flow, 9)
        Assert.Equal(50, ToDate.Item(1).Contract_Tiers.Item("U2").Tier_Flow, 9)
        ' The forecast fills U1, and 200 of U2's lower limit.
        Assert.Equal(0, Forecast.Item(1).Contract_Tiers.Item("U1").Tier_Flow, 9)
        Assert.Equal(30, Forecast.Item(1).Contract_Tiers.Item("U2").Tier_Flow, 9)
    End Sub

    <Fact> Public Sub CostIsReportedAdjustedAndSigned()
        Dim Beyond As Contracts = OneContract(150)
        Dim Peak As Contracts = OneContract(150, DoPeak:=1)
        Dim Sale As Contracts = OneContract(150, BuyOrSell:=1)

        For Each List As Contracts In {Beyond, Peak, Sale}
            List.AddTier("E1", "T1", 1, 0, 0.1, 5, 0, 100, 0, 0, 24)
            ' Each contract has 150 against one tier capped at 100, which costs 0.1 × 100 + 5 = 15
            ' before any peak charge or sign.
            List.Item(1).AllocateTiers(Log, False)
        Next

        ' Flow beyond all tiers is reported.
        Assert.Equal({"Contract E1 does not cover 50", "Contract E1 does not cover 50", "Contract E1 does not cover 50"}, Log.Lines)
        Assert.Equal(15, Beyond.Item(1).Contract_Cost, 9)
        ' 50 above the old peak of 100, at 2.
        Assert.Equal(115, Peak.Item(1).Contract_Cost, 9)
        Assert.Equal(-15, Sale.Item(1).Contract_Cost, 9)

        ' This allocation logs a fourth line, after the log was checked.
        Beyond.Item(1).AllocateTiers(Log, True)
        Assert.Equal(15 * 24, Beyond.Item(1).Contract_Cost, 9)
    End Sub

    <Fact> Public Sub DisplayCostsShowsEnabledAndDisabledContracts()
        Dim List As Contracts = OneContract(50)
        Dim Window As New RichTextBox

        List.AddTier("E1", "T1", 1, 0, 0.1, 5, 0, 100, 0, 0, 1)
        List.AddContract("G1", "Boiler", "Gas1", "Gas", 20, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0)
        List.AddTier("G1", "U1", 1, 0, 0.1, 5, 0, 100, 0, 0, 1)
        ' G1 is disabled, so it needs no allocation and is left out of the total.
        List.Item(1).AllocateTiers(Log, False)
        List.DisplayCosts(Window)

        Assert.Equal({"E1 Elec Grid Elec1 value 50", "   Tier T1 flow 50 cost 10.00", "   Contract cost 10.00",
                      "G1 Gas Boiler Gas1 value 20", "   Disabled", "Total cost 10.00"}, Window.Lines)
    End Sub

End Class
