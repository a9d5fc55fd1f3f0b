Imports Xunit

Public Class CollectionTests

    <Fact>
    Public Sub ComponentsAddItemCountRemoveAndForEach()
        Dim comps As New Components
        ' Add returns the component it creates, and items are indexed from 0 in the order they
        ' were added.
        Dim water As Component = comps.Add("Water", 50, 1, 18)
        comps.Add("CO2", 50, 2, 44)
        Assert.Equal(2, comps.Count)
        Assert.Same(water, comps(0))
        Assert.Equal("CO2", comps(1).DisplayName)
        Assert.Equal(44, comps(1).ComponentMW)
        ' Remove takes the component object itself, after which CO2 is the only item enumerated.
        comps.Remove(water)
        Dim names As New List(Of String)
        For Each c As Component In comps
            names.Add(c.DisplayName)
        Next
        Assert.Equal({"CO2"}, names)
    End Sub

    <Fact>
    Public Sub PressureLevelsAddItemRemoveValueAndPropertyPoints()
        Dim levels As New PressureLevels
        ' A level added with no value reads 0 until Value is set.
        Dim first As PressureLevel = levels.Add()
        levels.Add().Value = 400
        Assert.Equal(0.0, first.Value)
        Assert.Equal(400.0, levels(1).Value)
        Assert.NotNull(first.PropertyPoints)
        ' Assigning Nothing does not leave the level without points: reading back gives an empty
        ' collection.
        first.PropertyPoints = Nothing
        Assert.Equal(0, first.PropertyPoints.Count)
        ' Removing a level shifts the later levels down, so the 400 level moves from index 1 to 0.
        levels.Remove(first)
        Assert.Equal(1, levels.Count)
        Assert.Equal(400.0, levels(0).Value)
    End Sub

    <Fact>
    Public Sub PropertyPointsByKeyAndIndex()
        Dim points As PropertyPoints = New PressureLevel().PropertyPoints
        ' Keyed and unkeyed points share one index sequence, so the unkeyed point is index 1,
        ' between the two keyed ones.
        Dim bubble As PropertyPoint = points.Add("BubblePoint")
        Dim plain As PropertyPoint = points.Add()
        Dim dew As PropertyPoint = points.Add("DewPoint")
        Assert.Same(bubble, points("BubblePoint"))
        Assert.Same(plain, points(1))
        ' Lookups that miss, whether by unknown key, out-of-range index or Nothing, return Nothing
        ' instead of throwing.
        Assert.Null(points("Unknown"))
        Assert.Null(points(3))
        Assert.Null(points(Nothing))
        ' After BubblePoint is removed, the unkeyed point moves to index 0, so Remove(0) takes it
        ' out and leaves only DewPoint.
        points.Remove("BubblePoint")
        Assert.Same(plain, points(0))
        points.Remove(0)
        Dim pairs As New List(Of KeyValuePair(Of String, PropertyPoint))
        For Each pair As KeyValuePair(Of String, PropertyPoint) In points
            pairs.Add(pair)
        Next
        Assert.Equal("DewPoint", Assert.Single(pairs).Key)
        Assert.Same(dew, pairs(0).Value)
    End Sub

    <Fact>
    Public Sub PropertySettersRaiseTheirPhaseFlag()
        Dim points As PropertyPoints = New PressureLevel().PropertyPoints
        Dim p As PropertyPoint = points.Add()
        ' An enthalpy, a phase fraction and an empty string raise no flag, but a value of 0 does,
        ' and setting Nothing later does not lower a raised flag.
        p.LiquidPhaseEnthalpy = 1.0
        p.LiquidPhaseFraction = 1.0
        p.VapourDensity = ""
        Assert.False(p.HasLiquid Or p.HasVapour Or p.HasSecondLiquidPhase)
        p.SurfaceTension = 0.02
        p.VapourViscosity = 0.0
        p.Liquid2PhaseFraction = 0
        Assert.True(p.HasLiquid And p.HasVapour And p.HasSecondLiquidPhase)
        p.VapourDensity = Nothing
        Assert.True(p.HasVapour)
    End Sub

    <Fact>
    Public Sub CompositionArraysAreFiftyTwoSlotCopies()
        Dim p As PropertyPoint = New PressureLevel().PropertyPoints.Add()
        ' The getter hands out a copy, so writing into it leaves the point unchanged until the
        ' array is assigned back.
        Dim fractions As Object() = p.CompLiquidMassFraction
        Assert.Equal(52, fractions.Length)
        fractions(0) = 0.25
        Assert.Null(p.CompLiquidMassFraction(0))
        p.CompLiquidMassFraction = fractions
        Dim copy As Object() = p.CompLiquidMassFraction
        Assert.Equal(0.25, copy(0))
        Assert.NotSame(fractions, copy)
        ' The setter needs all 52 slots, so assigning a 10-slot array throws.
        Assert.Throws(Of IndexOutOfRangeException)(Sub() p.CompVaporMassFraction = New Object(9) {})
    End Sub

End Class
