Option Strict Off
Option Explicit On
   '----------------------------------------------------------------------------------------------
   'A collection of contracts, each keyed by its UtilityRef.
   '----------------------------------------------------------------------------------------------

Public Class Contracts
	'local variable required by collection object
	Private mCol As Collection
	
	Public Function AddContract(ByVal UtilityRef As String, ByVal BlockName As String, ByVal PortName As String, ByVal ContractType As String, ByVal Value As Double, ByVal NumTiers As Short, ByVal BuyOrSell As Short, ByVal ByTotal As Short, ByVal UseForecast As Short, ByVal DoPeak As Short, ByVal Disabled As Short, ByVal Forecast As Double, ByVal UsedToDate As Double, ByVal PeakPrice As Double, ByVal OldPeak As Double) As Contract
		
		Dim objNewMember As Contract
		
		'Create a new Contract object.
		objNewMember = New Contract
		objNewMember.Contract_UtilityRef = UtilityRef
		objNewMember.Contract_BlockName = BlockName
		objNewMember.Contract_PortName = PortName
		objNewMember.Contract_ContractType = ContractType
		objNewMember.Contract_Value = Value
		objNewMember.Contract_NumTiers = NumTiers
		objNewMember.Contract_BuyOrSell = BuyOrSell
		objNewMember.Contract_ByTotal = ByTotal
		objNewMember.Contract_UseForecast = UseForecast
		objNewMember.Contract_DoPeak = DoPeak
		objNewMember.Contract_Disabled = Disabled
		objNewMember.Contract_Forecast = Forecast
		objNewMember.Contract_UsedToDate = UsedToDate
		objNewMember.Contract_PeakPrice = PeakPrice
		objNewMember.Contract_OldPeak = OldPeak
		
		mCol.Add(objNewMember, UtilityRef)
		
		'Return the object created.
		AddContract = objNewMember
		objNewMember = Nothing
		
	End Function
	
	'Adds a tier to the contract keyed by UtilityRef.
	Public Function AddTier(ByVal UtilityRef As String, ByVal TierID As String, ByVal Priority As Short, ByVal PeriodDep As Short, ByVal VariableCost As Double, ByVal FixedCost As Double, ByVal MinRate As Double, ByVal MaxRate As Double, ByVal MinUsage As Double, ByVal MaxUsage As Double, ByVal PeriodLength As Double) As Tier
		
		AddTier = Item(UtilityRef).Contract_Tiers.Add(TierID, Priority, PeriodDep, VariableCost, FixedCost, MinRate, MaxRate, MinUsage, MaxUsage, PeriodLength)
		
	End Function
	
	''' <summary>
	''' A string argument is treated as a key and a number as a 1-based position.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Contract
		Get
			Item = mCol.Item(vntIndexKey)
		End Get
	End Property
	
	'Returns the number of contracts in the collection
	Public ReadOnly Property count() As Integer
		Get
			count = mCol.Count
		End Get
	End Property
	
	Public Sub New()
		MyBase.New()
		'creates the collection when this class is created.
		mCol = New Collection
	End Sub
	
	Public Sub RemoveAll()
		mCol.Clear()
	End Sub
	
	''' <summary>
	''' Replaces the window's text with each contract, its tiers and its cost, and the total cost
	''' of the enabled contracts. Disabled contracts keep their tiers, which are not costed.
	''' </summary>
	Public Sub DisplayCosts(ByVal TextWindow As System.Windows.Forms.RichTextBox)
		Dim aContract As Contract
		Dim aTier As Tier
		Dim Text As String
		Dim TotalCost As Double
		
		Text = ""
		For Each aContract In mCol
			Text = Text & aContract.Contract_UtilityRef & " " & aContract.Contract_ContractType & " " & aContract.Contract_BlockName & " " & aContract.Contract_PortName & " value " & aContract.Contract_Value & vbCrLf
			If aContract.Contract_Disabled <> 0 Then
				Text = Text & "   Disabled" & vbCrLf
			Else
				For Each aTier In aContract.Contract_Tiers
					Text = Text & "   Tier " & aTier.Tier_TierID & " flow " & aTier.Tier_Flow & " cost " & Format(aTier.GetTierCost, "0.00") & vbCrLf
				Next aTier
				Text = Text & "   Contract cost " & Format(aContract.Contract_Cost, "0.00") & vbCrLf
				TotalCost = TotalCost + aContract.Contract_Cost
			End If
		Next aContract
		
		TextWindow.Text = Text & "Total cost " & Format(TotalCost, "0.00")
	End Sub
End Class

   '-----------------------------------------------------------------------------------
   'A class that describes a utility contract, its current value and its tiers
   '-----------------------------------------------------------------------------------

   Public Class Contract
       Public Contract_UtilityRef As String
       Public Contract_BlockName As String
       Public Contract_PortName As String
       Public Contract_ContractType As String
       Public Contract_Value As Double
       Public Contract_NumTiers As Short
       Public Contract_BuyOrSell As Short
       Public Contract_ByTotal As Short
       Public Contract_UseForecast As Short
       Public Contract_DoPeak As Short
       Public Contract_Disabled As Short
       Public Contract_Forecast As Double
       Public Contract_UsedToDate As Double
       Public Contract_PeakPrice As Double
       Public Contract_OldPeak As Double
       Public Contract_Cost As Double
       Public Contract_Tiers As New Tiers

       ''' <summary>
       ''' Shares the value out over the tiers in the order they were added: each takes what is
       ''' left, up to its upper limit and never less than its lower limit. ByTotal 0 uses the
       ''' rate limits. Otherwise the usage already made (UsedToDate, or Forecast) fills the
       ''' tiers first, and what remains of each usage limit is spread over the PeriodLength.
       ''' </summary>
       Public Sub AllocateTiers(ByVal AUapp As Object, ByVal UseOptBasedCost As Boolean)
           Dim aTier As Tier
           Dim Remaining As Double
           Dim Used As Double
           Dim TierUsed As Double
           Dim Lower As Double
           Dim Upper As Double

           Remaining = Contract_Value
           If Contract_UseForecast <> 0 Then
               Used = Contract_Forecast
           Else
               Used = Contract_UsedToDate
           End If
           Contract_Cost = 0

           For Each aTier In Contract_Tiers
               If Contract_ByTotal = 0 Then
                   Lower = aTier.Tier_MinRate
                   Upper = aTier.Tier_MaxRate
               Else
                   TierUsed = Math.Min(Used, aTier.Tier_MaxUsage)
                   Used = Used - TierUsed
                   Lower = Math.Max(aTier.Tier_MinUsage - TierUsed, 0) / aTier.Tier_PeriodLength
                   Upper = Math.Max(aTier.Tier_MaxUsage - TierUsed, 0) / aTier.Tier_PeriodLength
               End If

               aTier.Tier_Flow = Math.Max(Math.Min(Remaining, Upper), Lower)
               Remaining = Math.Max(Remaining - aTier.Tier_Flow, 0)

               ' The OptBasis cost counts each tier for its whole period.
               If UseOptBasedCost Then
                   Contract_Cost = Contract_Cost + aTier.GetTierCost * aTier.Tier_PeriodLength
               Else
                   Contract_Cost = Contract_Cost + aTier.GetTierCost
               End If
           Next aTier

           If Remaining > 0 Then
               Call AUapp.Application.Msg("Contract " & Contract_UtilityRef & " does not cover " & Remaining)
           End If

           If Contract_DoPeak <> 0 And Contract_Value > Contract_OldPeak Then
               Contract_Cost = Contract_Cost + (Contract_Value - Contract_OldPeak) * Contract_PeakPrice
           End If

           ' A sale is an income.
           If Contract_BuyOrSell <> 0 Then
               Contract_Cost = -Contract_Cost
           End If
       End Sub

   End Class
