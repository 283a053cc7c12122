<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TiersTests

    <Fact> Public Sub TiersAreKeyedCopiedAndCosted()
        Dim Source As New Tiers
        Dim Copy As New Tiers

        Source.Add("T1", 1, 0, 0.2, 5, 0, 100, 0, 0, 1)
        Source.Add("T2", 2, 0, 0.3, 0, 0, 100, 0, 0, 1)
        Assert.Equal(0.3, Source.Item("T2").Tier_VariableCost)
        Assert.Equal("T2", Source.Item(2).Tier_TierID)

        ' A prefix gives the copies new keys, while Tier_TierID stays T2.
        Copy.CopyClass(Source, "C")
        Assert.Equal("T2", Copy.Item("C2").Tier_TierID)
        Copy.CopyClass(Source)
        ' Setting the copy's flow leaves the source at 0. The 25 is 0.2 × 100 + 5.
        Copy.Item(1).Tier_Flow = 100
        Assert.Equal(25, Copy.Item(1).GetTierCost(), 9)
        Assert.Equal(0, Source.Item(1).Tier_Flow)

        Source.RemoveAll()
        Assert.Equal(0, Source.count)
        ' The second CopyClass replaced the first copies, and clearing the source leaves them.
        Assert.Equal(2, Copy.count)
    End Sub

End Class
