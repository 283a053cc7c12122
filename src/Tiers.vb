Option Strict Off
Option Explicit On
   '----------------------------------------------------------------------------------------------
   'A collection of tiers.  
   '----------------------------------------------------------------------------------------------

Public Class Tiers
	Implements IEnumerable
	'local variable required by collection object
	Private mCol As Collection
	'(OPTIONAL) Add data from another collection to this collection.
	Public Sub CopyClass(ByVal Source As Tiers, Optional ByRef sKey As String = "")
		
		Dim iCt As Short
		Dim oNew As Tier
		
		' Existing items are discarded, so this replaces the contents rather than appending to
		' them.
		mCol = New Collection
		
		For iCt = 1 To Source.count
			oNew = New Tier
			' Each item is a new Tier filled by Copy, so later edits to the copies leave the
			' Source tiers unchanged.
			oNew.Copy(Source.Item(iCt))
			
			' Copied items are keyed by sKey and their position, not by their own Tier_TierID.
			If Len(sKey) = 0 Then
				mCol.Add(oNew)
			Else
				mCol.Add(oNew, sKey & iCt)
			End If
			
			oNew = Nothing
			
		Next iCt
		
	End Sub
	
	Public Function Add(ByRef TierID As String, ByRef Priority As Short, ByRef PeriodDep As Short, ByRef VariableCost As Double, ByRef FixedCost As Double, ByRef MinRate As Double, ByRef MaxRate As Double, ByRef MinUsage As Double, ByRef MaxUsage As Double, ByVal PeriodLength As Double) As Tier
		
		Dim objNewMember As Tier
		
		'Create a new Tier object.
		objNewMember = New Tier
		objNewMember.Tier_TierID = TierID
		objNewMember.Tier_Priority = Priority
		objNewMember.Tier_PeriodDep = PeriodDep
		objNewMember.Tier_VariableCost = VariableCost
		objNewMember.Tier_FixedCost = FixedCost
		objNewMember.Tier_MinRate = MinRate
		objNewMember.Tier_MaxRate = MaxRate
		objNewMember.Tier_MinUsage = MinUsage
		objNewMember.Tier_MaxUsage = MaxUsage
		' Flow starts at zero, so GetTierCost returns only FixedCost until a flow is set.
		objNewMember.Tier_Flow = 0
		objNewMember.Tier_PeriodLength = PeriodLength

		
		' A tier with an empty TierID is unkeyed and can be reached only by position. If the
		' key is already present, Collection.Add throws and the tier is not stored.
		If Len(TierID) = 0 Then
			mCol.Add(objNewMember)
		Else
			mCol.Add(objNewMember, TierID)
		End If
		
		'Return the object created.
		Add = objNewMember
		objNewMember = Nothing
		
	End Function
	
	''' <summary>
	''' A string argument is treated as a key and a number as a 1-based position.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Tier
		Get
			'Used when referencing an element in the collection.
			'vntIndexKey contains either the Index or Key to the collection.
			'This gives the ability to use the Key to both reference and add
			'elements to the collection.
			'example 1: frmBid.tiers("key")
			'example 2: frmBid.tiers(1)
			Item = mCol.Item(vntIndexKey)
			
		End Get
	End Property
	
	'Returns the number of tiers in the collection
	Public ReadOnly Property count() As Integer
		Get
			'count returns the number of objects in the collection.
			'example: CurrencyCount = baseCurrencies.Count
			count = mCol.Count
		End Get
	End Property
	'--- Implement for each loop over the items in this collection
	'  Essentially pass this work on to Collection object
	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		
		GetEnumerator = mCol.GetEnumerator
		
	End Function
	
	Public Sub Remove(ByRef vntIndexKey As Object)
		'Used when removing an element from the collection.
		'vntIndexKey contains either the Index or Key, which is why
		'it is declared as an Object
		'example: bids.Remove(1)
		mCol.Remove(vntIndexKey)
	End Sub
	
	Private Sub Class_Initialize_Renamed()
		'creates the collection when this class is created.
		mCol = New Collection
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
		'destroys collection when this class is destroyed.
		RemoveAll()
		mCol = Nothing
	End Sub
	
	Public Sub RemoveAll()
		Dim iLast As Integer
		Dim iCt As Integer
		
		If Not (mCol Is Nothing) Then
			iLast = mCol.Count
			' Positions shift after each removal, so the loop counts down from Count. With 3
			' items it removes 3, then 2, then 1.
			For iCt = 0 To iLast - 1
				mCol.Remove(iLast - iCt)
			Next 
		End If
	End Sub
End Class

   '-----------------------------------------------------------------------------------
   'A class that describes a tier of power flow with given properties
   '-----------------------------------------------------------------------------------

   Public Class Tier
       Public Tier_TierID As String
       Public Tier_Priority As Short
       Public Tier_PeriodDep As Short
       Public Tier_VariableCost As Double
       Public Tier_FixedCost As Double
       Public Tier_MinRate As Double
       Public Tier_MaxRate As Double
       Public Tier_MinUsage As Double
       Public Tier_MaxUsage As Double
       Public Tier_Flow As Double
       Public Tier_PeriodLength As Double

       Sub Copy(ByVal Source As Tier)

           Tier_TierID = Source.Tier_TierID
           Tier_Priority = Source.Tier_Priority
           Tier_PeriodDep = Source.Tier_PeriodDep
           Tier_VariableCost = Source.Tier_VariableCost
           Tier_FixedCost = Source.Tier_FixedCost
           Tier_MinRate = Source.Tier_MinRate
           Tier_MaxRate = Source.Tier_MaxRate
           Tier_MinUsage = Source.Tier_MinUsage
           Tier_MaxUsage = Source.Tier_MaxUsage
           Tier_Flow = Source.Tier_Flow
           Tier_PeriodLength = Source.Tier_PeriodLength

       End Sub
       ''' <summary>
       ''' A plain New Tier leaves PeriodLength at 0, and only Init sets it to 1.
       ''' </summary>
       Sub Init()
           Tier_TierID = ""
           Tier_Priority = 0
           Tier_PeriodDep = 0
           Tier_VariableCost = 0
           Tier_FixedCost = 0
           Tier_MinRate = 0
           Tier_MaxRate = 0
           Tier_MinUsage = 0
           Tier_MaxUsage = 0
           Tier_Flow = 0
           Tier_PeriodLength = 1.0#
       End Sub
       ''' <summary>
       ''' Flow 100, VariableCost 0.2 and FixedCost 5 give 25. Rate limits, usage limits and
       ''' PeriodLength are not applied here.
       ''' </summary>
       Public Function GetTierCost() As Double
           GetTierCost = Tier_Flow * Tier_VariableCost + Tier_FixedCost
       End Function

   End Class
