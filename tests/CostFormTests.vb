''' <summary>
''' Drives the CostForm control end to end. Each test builds an SQLite interface database and a
''' flowsheet file in a fresh temp folder, docks the control through AU.Dock with a cost basis, and
''' clicks its buttons by name. It then reads the text window, the captured console and the
''' flowsheet written back. Console output is redirected so that messages sent to the host's Msg can
''' be checked.
''' </summary>
Public Class CostFormTests

    Private Window As Form
    Private Control As CostForm
    Private Messages As New StringWriter

    ' Makes the interface database and the flowsheet, then docks the control as Sub Main does.
    Private Sub Dock(ByVal CostBasis As String, Optional ByVal Plength As Boolean = True)
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim Conn As New SqliteConnection("Data Source=" & Path.Combine(Folder, "interface.db"))
        Dim Cmd As SqliteCommand = Conn.CreateCommand()
        Dim Flowsheet As String = "Grid" & vbTab & "Port(""Elec1"").TierList" & vbTab & "{}" & vbLf & "Grid" & vbTab & "Port(""Elec1"").Power" & vbTab & "150" & vbLf &
                                  "Boiler" & vbTab & "Port(""Gas1"").TierList" & vbTab & "{}" & vbLf & "Boiler" & vbTab & "Port(""Gas1"").F" & vbTab & "20" & vbLf

        For Each TierID As String In {"T1", "T2", "U1"}
            For Each Name As String In {"VariableCost", "ContractMin", "ContractMax", "Priority"}
                Flowsheet = Flowsheet & If(TierID = "U1", "Boiler", "Grid") & vbTab & Name & "(""" & TierID & """)" & vbTab & "0" & vbLf
            Next
        Next
        ' The folder must exist before Conn.Open, which creates interface.db in it.
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "flowsheet.txt"), Flowsheet)
        Conn.Open()
        ' The schema comes from InterfaceDB.sql in the working folder. Without Plength, OptInput
        ' has no row for the period length.
        Cmd.CommandText = File.ReadAllText("InterfaceDB.sql") &
            "INSERT INTO tblContracts VALUES ('E1','Grid','Elec1','Elec',0,2,0,0,0,0,0,0,0), ('G1','Boiler','Gas1','Gas',0,1,0,0,0,0,800,0,0);" &
            "INSERT INTO Tiers VALUES ('E1','T2',2,1,0,0.2,0,0,500,0,0), ('G1','U1',1,0,1,0.05,0,3,4,0,1000), ('E1','T1',1,0,0,0.1,5,0,100,7,9);" &
            "INSERT INTO OptInput VALUES ('T2','T2',1,0.5);" & If(Plength, "INSERT INTO OptInput VALUES ('Plength','',1,24);", "")
        Cmd.ExecuteNonQuery()
        Conn.Close()

        ' This is set before docking, so every Msg line from here on lands in Messages.
        Console.SetOut(Messages)
        Window = AU.AU.Dock({Path.Combine(Folder, "interface.db"), Path.Combine(Folder, "flowsheet.txt"), CostBasis})
        Control = Window.Controls(0)
        Window.Show()
    End Sub

    Private Sub Click(ByVal Button As String)
        ' Controls(Button) looks the button up by its Name, so each test's string must match the
        ' control's name exactly.
        CType(Control.Controls(Button), Button).PerformClick()
    End Sub

    Private Function Flowsheet() As String
        Dim Out As New StringWriter
        CType(Control.ControlContext, AU.AUApplication).ActiveDocument.Flowsheet.Write(Out)
        Flowsheet = Out.ToString()
    End Function

    <Fact> Public Sub TestWritesTheTiersAndShowsTheCosts()
        Dim Shown As Boolean
        ' A Windows Forms Timer ticks inside the modal box's own message loop. That lets the
        ' handler find the box and close it, so the click can return.
        Dim Answer As New Timer With {.Interval = 200}

        ' Before any control context is set, Test says so in a message box and shows no costs.
        AddHandler Answer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms
                                        If Box.Modal Then Shown = True : Box.Close() : Exit For
                                    Next
                                End Sub
        Control = New CostForm
        Answer.Start()
        Click("RefreshData")
        Answer.Stop()
        Assert.True(Shown)
        Assert.Equal("Total cost 0.00", Control.Controls("TextWindow").Text)

        Dock("")
        Click("RefreshData")

        ' T2's cost is its OptInput value, 0.5: 15 + 25 for E1; G1 has 200 of 1000 left over 24 periods.
        Assert.Equal("Total cost 40.42", Control.Controls("TextWindow").Text.Split(vbLf).Last())
        ' 11.6666666666667 is G1's flow of 20 less 200 / 24.
        Assert.Contains("Contract G1 does not cover 11.6666666666667", Messages.ToString())
        For Each Line As String In {"Port(""Elec1"").TierList" & vbTab & "{T1,T2}", "Port(""Gas1"").TierList" & vbTab & "{U1}",
                                    "VariableCost(""T2"")" & vbTab & "0.5", "ContractMin(""T1"")" & vbTab & "0", "ContractMax(""T1"")" & vbTab & "100",
                                    "Priority(""T2"")" & vbTab & "2", "ContractMax(""U1"")" & vbTab & "1000"}
            ' The tab before and the line feed after make the path and value match as whole
            ' fields.
            Assert.Contains(vbTab & Line & vbLf, Flowsheet())
        Next
    End Sub

    <Fact> Public Sub OptBasisCountsEachTierForItsPeriod()
        Dock("OptBasis")
        Click("RefreshData")

        ' 970.00 is 24 times the 40.4167 of the default basis, with each tier counted over its 24
        ' periods.
        Assert.Equal("Total cost 970.00", Control.Controls("TextWindow").Text.Split(vbLf).Last())
    End Sub

    <Fact> Public Sub LoadAUWritesTheFlowsheetWithoutCosts()
        Dock("")
        Click("LoadAU")

        Assert.Contains("ContractMax(""T1"")" & vbTab & "100", Flowsheet())
        ' LoadAU writes the tiers' variables but costs nothing, so the window stays empty.
        Assert.Equal("", Control.Controls("TextWindow").Text.Trim())
    End Sub

    <Fact> Public Sub CloseClosesTheWindow()
        Dock("")
        Click("Close_Renamed")

        Assert.False(Window.Visible)
    End Sub

    <Fact> Public Sub AMissingPeriodLengthReachesMsg()
        Dock("", Plength:=False)
        Click("RefreshData")

        ' The Recordset's Fields throws once it is past the last row. Its message, which names
        ' EOF, reaches the console through Msg, and nothing is costed.
        Assert.Contains("EOF", Messages.ToString())
        Assert.Equal("Total cost 0.00", Control.Controls("TextWindow").Text)
    End Sub

End Class
