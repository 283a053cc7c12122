' Loads contract and tier rows from an interface database into a Contracts collection and writes
' each tier's cost, limit and priority values onto matching variables of flowsheet blocks reached
' through the AUapp object. The LoadAU and RefreshData buttons drive the work: each first empties
' ContractsList with CleanUpData, then rebuilds it with GetInterfaceDBData, and RefreshData also
' runs CalculateCosts. AUapp is shared state set through SetAUapp or ControlContext, and it must
' be set before any load. AUVersion and UseOptBasedCost are set by SetCostBasis at the start of
' each load. CalculateCosts only reads what the last load left in ContractsList.
Imports ADODB
Imports System.Runtime.InteropServices


''' <summary>
''' The Guid and ProgId attributes give the class a fixed COM identity for callers that create or
''' host it by class ID or programmatic name.
''' </summary>
<Guid("C5221F9C-A397-4F9D-A3E9-24F1E11A1637")> _
<ProgId("BelneLia.AUCostCalc.CostForm.38.0")> _
Public Class CostForm

    ' Event triggered when control added to AU Docking Window
    Public Event ControlContextChange()

    ' Allow to set the AUapp variable from the calling program.
    Public Sub SetAUapp(ByRef extAUapp As Object)
        ' Every later host call (Msg, ActiveDocument, ApplicationData) goes through AUapp, and
        ' GetInterfaceDBData stops with a message box while it is Nothing.
        AUapp = extAUapp
    End Sub

    ' The following section is to allow AU to set the control context
    Public Property ControlContext() As Object
        Set(ByVal objValue As Object)
            ' AUapp is replaced before ControlContextChange is raised, so handlers of the event
            ' already see the new context.
            AUapp = objValue
            RaiseEvent ControlContextChange()
        End Set
        Get
            ' The getter returns the same object the setter stored, by assigning it to the
            ' property name.
            ControlContext = AUapp
        End Get
    End Property

    Dim DBpath As Object

    Dim AUapp As Object

    ''' <summary>
    ''' Created in UserControl_Initialize, emptied by CleanUpData, filled by GetInterfaceDBData and
    ''' read by CalculateCosts.
    ''' </summary>
    Dim ContractsList As Contracts

    ''' <summary>
    ''' Walks the joined tier and contract rows in sorted order, opening one contract per UtilityRef
    ''' and adding every row as a tier of the current contract; each row's values are also pushed
    ''' onto the block's variables.
    ''' </summary>
    Sub GetInterfaceDBData()
        Dim DBpath As String
        Dim aMsg As String

        Dim MainConn As Connection
        Dim MainRst As Recordset
        Dim TierPosStr, PlengthStr As String
        Dim CPeriodStr As String
        Dim BName, UName, PName, TierID, ContractType As String
        Dim BlockObj As Object
        Dim ByTotal, QtyRef, Priority, TimeDependant, ContractRef As Short
        Dim TierPos As Object
        Dim TierCost, VariableCost As Double
        Dim Min, Max, Min_Use, Max_Use, Period_Length As Double
        Dim TierPosName As String
        Dim PlengthRst As Recordset
        Dim FullStr As Object
        Dim aObj As Object

        Dim TierList As Object
        Dim Tier As Object
        Dim TierPosVal As Object
        Dim Varval As Double
        Dim Q_InterDB As Short
        Dim Forecast, UsedToDate, PeakPrice, OldPeak As Double
        Dim DisableState As Short
        Dim NumTiers As Short
        Dim BuyOrSell As Short
        Dim UseForecast As Short
        Dim DoPeak As Short

        ' Default used until the first row's Plength query overwrites it.
        Period_Length = 1.0#

        Try
            If AUapp IsNot Nothing Then
                ' Set the correct cost basis
                AUVersion = Strings.Left(AUapp.Application.Version, 4)
                Call SetCostBasis()
                DBpath = AUapp.Application.ApplicationData("AUOptimiser.Oleinterface").GetInterfaceDB
                Call AUapp.Application.Msg(DBpath)
            Else
                MsgBox("No Control context")
                Exit Sub
            End If

            ' Reset the tier value
            TierPos = Nothing

            MainConn = New Connection
            ' The server name comes from the InterfaceProvider registry value for this version,
            ' and DBpath is used both as the attached file and as the catalog.
            MainConn.ConnectionString = "Provider=SQLNCLI11;Data Source=" & (RegUtils.GetRegString("SOFTWARE\BelneLia\Aspen Utilities\" & AUVersion & "\Databases", "InterfaceProvider")) & ";AttachDBFileName=" & DBpath & ";Initial Catalog=" & DBpath & ";Integrated Security=SSPI;"
            MainConn.Open()

            Call AUapp.Application.Msg("connection opened")

            MainRst = New Recordset
            ' A client-side cursor is needed for the Sort assignment below to work on this
            ' recordset.
            MainRst.CursorLocation = CursorLocationEnum.adUseClient
            TierPosStr = "SELECT Tiers.TierID, Tiers.Priority, Tiers.TimeDependant, Tiers.VariableCost, Tiers.FixedCost, Tiers.MinRate, Tiers.MaxRate, Tiers.MinUsage, Tiers.MaxUsage, tblContracts.UtilityRef, tblContracts.BlockName, tblContracts.PortName, tblContracts.Disabled, tblContracts.NumTiers, tblContracts.BuyOrSell, Tiers.ByTotal, tblContracts.UseForecast, tblContracts.DoPeak, tblContracts.Forecast, tblContracts.UsedToDate, tblContracts.PeakPrice, tblContracts.OldPeak, tblContracts.ContractType FROM Tiers, tblContracts WHERE (([Tiers].[UtilityRef]=[tblContracts].[UtilityRef]))"
            Call AUapp.Application.Msg(TierPosStr)
            MainRst.Open(TierPosStr, MainConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)

            ' Open a recordset for the period length
            PlengthRst = New Recordset
            PlengthRst.CursorLocation = CursorLocationEnum.adUseClient
            Call AUapp.Application.Msg("recordset opened")


            ' Sort the recordset to maintain order
            With MainRst
                ' BOF on a freshly opened recordset means the query returned no rows, so nothing
                ' is loaded.
                If Not .BOF Then
                    ' Contract detection relies on all rows of one UtilityRef being adjacent;
                    ' Priority then VariableCost orders tiers within a contract. For example, rows
                    ' (B1,U1,prio 2), (B1,U1,prio 1), (B1,U2,prio 1) are read as U1/1, U1/2, U2/1:
                    ' contract U1 is opened on the first row and given a second tier on the next.
                    .Sort = "BlockName ASC, UtilityRef ASC, PortName ASC, Priority ASC, VariableCost ASC"
                    .MoveFirst()

                    Call AUapp.Application.Msg("after sorting")
                    ' Starts with no previous reference, so the first row always opens a new
                    ' contract.
                    Dim LastUtilityRef As String = ""
                    Dim Cobject As Object


                    While Not .EOF
                        ' Get the Utilty Ref for this record
                        UName = .Fields("UtilityRef").Value

                        BName = .Fields("BlockName").Value
                        PName = .Fields("PortName").Value
                        TierID = .Fields("TierID").Value

                        Priority = .Fields("Priority").Value
                        TierCost = .Fields("FixedCost").Value
                        VariableCost = .Fields("VariableCost").Value
                        ByTotal = .Fields("ByTotal").Value

                        Min = .Fields("MinRate").Value
                        Max = .Fields("MaxRate").Value

                        Min_Use = .Fields("MinUsage").Value
                        Max_Use = .Fields("MaxUsage").Value

                        ContractType = .Fields("ContractType").Value
                        TimeDependant = .Fields("TimeDependant").Value

                        'If this a time dependant tier then us the first period value for costs
                        If TimeDependant = 1 Then

                            PlengthStr = String.Format("select Min from OptInput where BlockName='{0}' and PortName='{1}' and TimePeriod=1",
                        Replace(TierID, "'", "''"), Replace(TierID, "'", "''"))
                            PlengthRst.Open(PlengthStr, MainConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)

                            VariableCost = PlengthRst.Fields("Min").Value
                            PlengthRst.Close()
                        End If

                        ' Open a recordset for the period length
                        PlengthStr = "select Min from OptInput where BlockName='Plength' and TimePeriod=1"
                        PlengthRst.Open(PlengthStr, MainConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                        Period_Length = PlengthRst.Fields("Min").Value
                        PlengthRst.Close()

                        ' If the utilty ref has changed
                        '        Create new Contract and update

                        If UName <> LastUtilityRef Then
                            ' Get the block object
                            BlockObj = AUapp.ActiveDocument.Flowsheet.Resolve(BName)

                            ' Find that corresponds tp the flow to the block
                            TierPosName = "~(""" & PName & """)~TierList" ' Will always have a tier list (eventualy)

                            ' Only the first matching TierList variable is kept; if none matches,
                            ' TierPos keeps whatever it held before.
                            Cobject = BlockObj.FindMatchingVariables(TierPosName)
                            For Each aObj In Cobject
                                TierPos = aObj
                                Exit For
                            Next
                            ' Rows after the first in a contract reuse this value object, fetched
                            ' when the contract was opened.
                            TierPosVal = TierPos.Value

                            ' Electricity contracts read the Power variable and other types read
                            ' the flow F; the value found becomes the contract's current value. If
                            ' nothing matches, Varval keeps the previous contract's value.
                            If .Fields("ContractType").Value = "Elec" Then
                                TierPosName = "~(""" & PName & """)~Power"
                            Else
                                TierPosName = "~(""" & PName & """)~F"
                            End If


                            Cobject = BlockObj.FindMatchingVariables(TierPosName)
                            For Each aObj In Cobject
                                Varval = aObj.Value
                                Call AUapp.Application.Msg(aObj.getpath & " value is " & Varval)
                                Exit For
                            Next


                            LastUtilityRef = UName

                            ' The argument order here is what AddContract receives; the
                            ' contract-level columns are taken only from the first row of each
                            ' UtilityRef.
                            Call ContractsList.AddContract(UName, BName, PName, ContractType, Varval,
                                                      .Fields("NumTiers").Value, .Fields("BuyOrSell").Value, ByTotal,
                                                      .Fields("UseForecast").Value, .Fields("DoPeak").Value,
                                                      .Fields("Disabled").Value,
                                                      .Fields("Forecast").Value, .Fields("UsedToDate").Value,
                                                      .Fields("PeakPrice").Value, .Fields("OldPeak").Value)


                            Call ContractsList.AddTier(UName, TierID, Priority, .Fields("TimeDependant").Value, VariableCost,
                                                       TierCost, Min, Max, Min_Use, Max_Use, Period_Length)
                            Call AUapp.Application.Msg("New Contract: " & UName & " in Block: " & BlockObj.Name)
                            Call AUapp.Application.Msg("Tier: " & .Fields("TierID").Value)
                        Else
                            ' Must be another Tier on this Contract
                            '                Get the Tier details

                            '                       Add Details to existing contract

                            Call ContractsList.AddTier(UName, TierID, Priority, .Fields("TimeDependant").Value, VariableCost,
                                                       TierCost, Min, Max, Min_Use, Max_Use, Period_Length)
                            Call AUapp.Application.Msg("Tier: " & .Fields("TierID").Value)
                        End If
                        ' Add current values from AU to the recordset.
                        ' Tierpos variable is the "~Flow".Value variable that will be modified
                        Call TierPosVal.AddValues(TierID)

                        If TierPos IsNot Nothing Then
                            TierPos.Value = TierPosVal
                        End If

                        ' ByTotal 0 writes the rate limits (MinRate/MaxRate) as the contract
                        ' bounds; any other value writes the usage limits (MinUsage/MaxUsage).
                        If ByTotal = 0 Then
                            Call UpdateTierData(BlockObj, TierID, Priority, TierCost, VariableCost, Min, Max)
                        Else
                            Call UpdateTierData(BlockObj, TierID, Priority, TierCost, VariableCost, Min_Use, Max_Use)
                        End If

                        .MoveNext()
                    End While

                End If
            End With

            ' Close the recordset
            MainRst.Close()

            ' Close the connection
            MainConn.Close()


        Catch ex As Exception

            ' Any failure ends the load and is reported in the host's message log; contracts
            ' already added stay in ContractsList.
            Call AUapp.Application.Msg(Err.Description)

        End Try

    End Sub

    '
    Private Sub LoadAU_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LoadAU.Click
        ' Loads the interface database into AU without calculating costs.
        Call CleanUpData()
        ' Clearing first keeps a reload from adding every contract a second time.
        Call GetInterfaceDBData()
    End Sub

    '
    Private Sub Close_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Close_Renamed.Click
        ' Closes the form that hosts this control, not just the control.
        Me.ParentForm.Close()
    End Sub

    '
    Private Sub RefreshData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshData.Click
        ' Order matters: clear, reload from the database, then allocate costs on the fresh
        ' contracts.
        Call CleanUpData()
        Call GetInterfaceDBData()
        Call CalculateCosts()

    End Sub

    '
    Private Sub UpdateContractData()

    End Sub

    '
    Private Sub UserControl_Initialize()
        ' ContractsList must exist before any Click handler runs, since each one calls RemoveAll
        ' on it.
        ContractsList = New Contracts
    End Sub
    '
    Private Sub UpdateTierData(ByRef aBlock As Object, ByRef TierID As String, ByRef Priority As Short, ByRef FixedCost As Double, ByRef VariableCost As Double, ByRef Min As Double, ByRef Max As Double)
        Dim TierStr As String
        Dim WSpace As String
        Dim Cobject As Object
        Dim CostVar As Object
        Dim Tier As Object
        Dim aObj As Object


        ' Find that corresponds tp the tier
        TierStr = "~VariableCost(""" & TierID & """)"

        ' Now update these name on AU
        Cobject = aBlock.FindMatchingVariables(TierStr)
        For Each aObj In Cobject
            CostVar = aObj
            CostVar.Value = VariableCost
        Next

        ' Now update these name on AU
        TierStr = "~ContractMin(""" & TierID & """)"

        ' Now update these name on AU
        Cobject = aBlock.FindMatchingVariables(TierStr)
        For Each aObj In Cobject
            CostVar = aObj
            CostVar.Value = Min
        Next

        ' Now update these name on AU
        TierStr = "~ContractMax(""" & TierID & """)" & "*"

        ' Now update these name on AU
        Cobject = aBlock.FindMatchingVariables(TierStr)
        For Each aObj In Cobject
            CostVar = aObj
            CostVar.Value = Max
        Next

        ' Now update these name on AU
        TierStr = "~Priority(""" & TierID & """)"

        ' Now update these name on AU
        Cobject = aBlock.FindMatchingVariables(TierStr)
        For Each aObj In Cobject
            CostVar = aObj
            CostVar.Value = Priority
        Next

    End Sub

    ''' <summary>
    ''' Walks the contracts by 1-based index, lets each contract whose Contract_Disabled is 0
    ''' allocate its tiers using the chosen cost basis, then shows the costs in TextWindow. With no
    ''' contracts the loop is skipped, and DisplayCosts still runs.
    ''' </summary>
    Sub CalculateCosts()
        Dim aContract As Contract
        Dim ContractNum As Short

        For ContractNum = 1 To ContractsList.count

            aContract = ContractsList.Item(ContractNum)
            If aContract.Contract_Disabled = 0 Then
                Call aContract.AllocateTiers(AUapp, UseOptBasedCost)
            End If

        Next ContractNum

        Call ContractsList.DisplayCosts(TextWindow)
    End Sub
    ' New message format BYBS 4377
    Private Sub LogMsg(ByRef aMsg As String)
        ' Needs AUapp to be set, like every other host call.
        Call AUapp.Application.Msg(aMsg)
    End Sub

    ' Remove all references to contracts
    Private Sub CleanUpData()
        ContractsList.RemoveAll()
    End Sub

    ' Version holder
    Private AUVersion As String
    Public UseOptBasedCost As Boolean

    ' Sets whether we have to used OptBasis based cost.
    Private Sub SetCostBasis()

        ' Any failure in the registry read leaves UseOptBasedCost at False.
        On Error Resume Next

        UseOptBasedCost = False

        Dim CostBasis As String = RegUtils.GetRegString("SOFTWARE\BelneLia\Aspen Utilities\" & AUVersion & "\Settings", "CostBasis")

        ' Only the exact text OptBasis switches on OptBasis-based costs.
        If CostBasis = "OptBasis" Then
            UseOptBasedCost = True
        End If

    End Sub

End Class
