Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Runs the start as a host does, with the engine stand-in and n-butane, n-pentane and n-hexane
''' 0.3, 0.4 and 0.3 on a molar basis: at 200 kPa its bubble point is near 318 K and its dew
''' point near 340 K, at 400 kPa near 344 K and 366 K.
''' </summary>
Public Class PropertyGeneratorTests

    ''' <summary>
    ''' Builds a generator whose engine and component list hold the same three compounds with the
    ''' same molar masses. Each pressure passed in becomes one level, in argument order, so level 0
    ''' is the first pressure. With no arguments the generator has no levels.
    ''' </summary>
    Private Shared Function NewGenerator(ByVal ParamArray Pressures() As Double) As PropertyGenerator
        Dim engine As New ThermoDLLs.ThermoEngine
        engine.AddCompound("n-Butane", 58.12, 425.1, 3796, 0.2, 272.7, 98.5)
        engine.AddCompound("n-Pentane", 72.15, 469.7, 3370, 0.252, 309.2, 120.1)
        engine.AddCompound("n-Hexane", 86.18, 507.6, 3025, 0.301, 341.9, 143.1)
        Dim generator As New PropertyGenerator
        generator.ThermoObject = engine
        generator.Components.Add("n-Butane", 0.3, 1, 58.12)
        generator.Components.Add("n-Pentane", 0.4, 2, 72.15)
        generator.Components.Add("n-Hexane", 0.3, 3, 86.18)
        For Each P As Double In Pressures
            generator.PressureLevels.Add().Value = P
        Next
        Return generator
    End Function

    ''' <summary>
    ''' Copies one level's points in the order its dictionary enumerates them. The tests read that
    ''' order as the table's order, and levels are indexed from 0.
    ''' </summary>
    Private Shared Function Table(ByVal generator As PropertyGenerator, ByVal level As Integer) As List(Of PropertyPoint)
        Dim points As New List(Of PropertyPoint)
        For Each pair As KeyValuePair(Of String, PropertyPoint) In generator.PressureLevels(level).PropertyPoints
            points.Add(pair.Value)
        Next
        Return points
    End Function

    ''' <summary>
    ''' CDbl turns each Temperature into a Double, so the arrays can be compared with Double
    ''' literals and sorted copies.
    ''' </summary>
    Private Shared Function Temperatures(ByVal points As List(Of PropertyPoint)) As Double()
        Return points.Select(Function(p) CDbl(p.Temperature)).ToArray()
    End Function

    <Fact>
    Public Sub AutomaticMethodBuildsSortedTablesWithBubbleAndDewPoints()
        Dim generator As PropertyGenerator = NewGenerator(200, 400)
        ' The range is given high to low, yet the tests below expect each table to run upward from
        ' 300 to 400.
        Assert.True(generator.Calculate(2, {400.0, 300.0}, 12, ATVCTMethods.eCalculationMethod.cmAutomatic, True))
        For level As Integer = 0 To 1
            Dim points As List(Of PropertyPoint) = Table(generator, level)
            Dim T As Double() = Temperatures(points)
            ' Comparing the array with a sorted copy of itself proves the table is ascending.
            Assert.Equal(T.OrderBy(Function(x) x), T)
            Assert.Equal(300.0, T.First(), 2)
            Assert.Equal(400.0, T.Last(), 2)
            Dim bubble As PropertyPoint = Assert.Single(points, Function(p) p.IsBubblePoint)
            Dim dew As PropertyPoint = Assert.Single(points, Function(p) p.IsDewPoint)
            ' With the bubble point near 318 K and the dew point near 340 K at 200 kPa, the gap is
            ' about 22 K, inside the 15 to 30 K window.
            Assert.InRange(CDbl(dew.Temperature) - CDbl(bubble.Temperature), 15.0, 30.0)
            For Each p As PropertyPoint In points
                ' The sorted copies keep the liquid's mass fraction.
                Assert.Equal(1.0, CDbl(p.Quality) + CDbl(p.LiquidPhaseFraction), 6)
                If p.Temperature < bubble.Temperature Then
                    ' Points colder than the bubble point must be liquid alone.
                    Assert.True(p.HasLiquid And Not p.HasVapour)
                    ' One phase: the stream's enthalpy is that phase's enthalpy.
                    Assert.Equal(CDbl(p.LiquidPhaseEnthalpy), CDbl(p.SpecificEnthalpy), 0)
                ElseIf p.Temperature > dew.Temperature Then
                    Assert.True(p.HasVapour And Not p.HasLiquid)
                    Assert.Equal(CDbl(p.VapourPhaseEnthalpy), CDbl(p.SpecificEnthalpy), 0)
                Else
                    ' Between the two saturation points, quality must be a fraction from 0 to 1.
                    Assert.InRange(CDbl(p.Quality), 0.0, 1.0)
                End If
            Next
        Next
        ' Internal SI: K, J/kg, kg/m3, J/kg-K, Pa.s, N/m.
        Dim liquid As PropertyPoint = Table(generator, 0)(0)
        ' The first point at level 0 is the 300 K liquid at 200 kPa, and its values are checked in
        ' SI.
        Assert.InRange(CDbl(liquid.SpecificEnthalpy), -400000.0, -300000.0)
        Assert.InRange(CDbl(liquid.LiquidDensity), 550.0, 700.0)
        Assert.InRange(CDbl(liquid.LiquidSpecificHeat), 1500.0, 2000.0)
        Assert.InRange(CDbl(liquid.LiquidViscosity), 0.0001, 0.001)
        Assert.InRange(CDbl(liquid.SurfaceTension), 0.01, 0.03)
        ' Raising the pressure raises the bubble point, from near 318 K at 200 kPa to near 344 K
        ' at 400 kPa.
        Assert.True(Table(generator, 1).Single(Function(p) p.IsBubblePoint).Temperature > Table(generator, 0).Single(Function(p) p.IsBubblePoint).Temperature)
    End Sub

    <Fact>
    Public Sub UserMethodFlashesTheUsersTemperatures()
        Dim generator As PropertyGenerator = NewGenerator(200)
        Dim userTemperatures As Double() = {300.0, 310.0, 330.0, 350.0, 400.0}
        Assert.True(generator.Calculate(2, userTemperatures, 12, ATVCTMethods.eCalculationMethod.cmUser, True))
        Dim points As List(Of PropertyPoint) = Table(generator, 0)
        ' The five user temperatures plus the inserted bubble and dew points make seven.
        Assert.Equal(7, points.Count)
        ' Once the flagged points are removed, the rest must equal the user's values rounded to
        ' two places, so the inserted points add to the table and replace nothing.
        Assert.Equal(userTemperatures, points.Where(Function(p) Not (p.IsBubblePoint Or p.IsDewPoint)).Select(Function(p) Math.Round(CDbl(p.Temperature), 2)))
        ' The sorted order is 300, 310, bubble near 318, 330, dew near 340, 350, 400, which puts
        ' the bubble point at index 2 and the dew point at index 4.
        Assert.InRange(CDbl(points(2).Temperature), 310.0, 330.0)
        Assert.True(points(2).IsBubblePoint)
        Assert.True(points(4).IsDewPoint)
        ' A range that starts at the bubble point gets no second point there.
        Assert.True(generator.Calculate(2, {CDbl(points(2).Temperature), 330.0, 400.0}, 12, ATVCTMethods.eCalculationMethod.cmUser, True))
        ' The expected table is the bubble point, 330, the dew point near 340, then 400. That
        ' makes four points, not five.
        Assert.Equal(4, Table(generator, 0).Count)
    End Sub

    <Fact>
    Public Sub SinglePhaseRangeUsesTheRoundedGrid()
        Dim generator As PropertyGenerator = NewGenerator(400)
        ' At 400 kPa the bubble point is near 344 K, so the whole range from 250 to 290 K is
        ' liquid.
        Assert.True(generator.Calculate(1, {250.0, 290.0}, 6, ATVCTMethods.eCalculationMethod.cmAutomatic, True))
        Dim points As List(Of PropertyPoint) = Table(generator, 0)
        ' The step is (290 - 250) / 5 = 8 K. The interior values expected are whole Celsius
        ' degrees, for example 258 K is -15.15 °C, which rounds to -15 °C, or 258.15 K. Both ends
        ' stay exact.
        Assert.Equal({250.0, 258.15, 266.15, 274.15, 282.15, 290.0}, Temperatures(points).Select(Function(x) Math.Round(x, 2)))
        Assert.DoesNotContain(points, Function(p) p.IsBubblePoint Or p.IsDewPoint Or p.HasVapour)
    End Sub

    <Fact>
    Public Sub AFailedFlashLeavesOnlyItsPointOut()
        Dim generator As PropertyGenerator = NewGenerator(400)
        ' The engine finds no state at a negative temperature.
        Assert.True(generator.Calculate(2, {250.0, 260.0, -10.0, 270.0, 280.0}, 5, ATVCTMethods.eCalculationMethod.cmUser, False))
        ' Calculate still returns True, and the four good temperatures keep their order.
        Assert.Equal({250.0, 260.0, 270.0, 280.0}, Temperatures(Table(generator, 0)).Select(Function(x) Math.Round(x, 2)))
    End Sub

    <Fact>
    Public Sub PhaseCheckWidensTheRangeWhenAsked()
        Dim generator As PropertyGenerator = NewGenerator(200)
        Dim fMass() As Double, fMole() As Double, fMW() As Double, fStream As Double
        ' The fraction arrays and fStream are filled through ByRef arguments, and fMole feeds the
        ' phase check below.
        GetMoleFractions(2, generator.Components, 3, fMass, fMole, fMW, fStream)
        Dim iPhase As Short
        ' 290 to 310 K is all liquid at 200 kPa; widened by 5% its top passes the bubble point.
        CheckTemperatureRangeForPhase(generator.ThermoObject, fMole, 290.0, 310.0, generator.PressureLevels, iPhase, generator.Units, False)
        ' The range without widening gives a phase count of 1.
        Assert.Equal(1S, iPhase)
        CheckTemperatureRangeForPhase(generator.ThermoObject, fMole, 290.0, 310.0, generator.PressureLevels, iPhase, generator.Units, True)
        ' The same range with widening asked for gives 2.
        Assert.Equal(2S, iPhase)
    End Sub

    <Fact>
    Public Sub FrameCaptionNamesTheLevelOutOfAll()
        Dim generator As PropertyGenerator = NewGenerator(100, 200, 300)
        Dim frame As Control = New GroupBox
        ' Level 2 of three levels names both numbers in the caption, while 0 gives the bare
        ' caption.
        generator.SetPressureLevelCaption(frame, 2)
        Assert.Equal("Properties - Pressure Level 2 of 3", frame.Text)
        generator.SetPressureLevelCaption(frame, 0)
        Assert.Equal("Properties", frame.Text)
    End Sub

    <Fact>
    Public Sub UnitSetRaisesModifiedAndSetsTheDisplay()
        Dim generator As PropertyGenerator = NewGenerator()
        Dim raised As New List(Of UnitSystem.eUnitSet)
        ' The handler takes its argument ByRef, as the event's signature requires, and records
        ' each unit set raised.
        AddHandler generator.Units.Modified, Sub(ByRef UnitSet As UnitSystem.eUnitSet) raised.Add(UnitSet)
        generator.Units.UnitSet = UnitSystem.eUnitSet.eusBritish
        Assert.Equal(UnitSystem.eUnitSet.eusBritish, Assert.Single(raised))
        Assert.Equal("F", generator.Units.DisplayUnit(UnitSystem.eUnitMeasure.eumTemperature))
        ' (373.15 - 273.15) × 1.8 + 32 = 212, formatted with "0.0".
        Assert.Equal("212.0", generator.Units.DisplayText(373.15, UnitSystem.eUnitMeasure.eumTemperature, "0.0"))
        ' A missing value gives Nothing rather than an empty or zero text.
        Assert.Null(generator.Units.DisplayText(Nothing, UnitSystem.eUnitMeasure.eumTemperature, "0.0"))
    End Sub

    <Fact>
    Public Sub EngineFoldersFoundFromItsRegistration()
        ' A fresh GUID in the folder name keeps parallel or repeated runs from sharing a
        ' directory.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "brisafen-" & Guid.NewGuid().ToString("N"), "thermo")
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "models"))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "databases"))
        IO.File.WriteAllText(IO.Path.Combine(folder, "models", "model.dat"), "")
        ' The key is written under ClassesRoot, so the test needs rights to write there.
        Const sKey As String = "CLSID\{C1CA0895-41E2-11D2-B8CF-00A0C986F9F7}\InprocServer32"
        ' Only the path is registered; the DLL file itself is never created.
        Dim dll As String = folder.Replace("/", "\") & "\Thermo.dll"
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(sKey)
            key.SetValue("", dll)
        End Using
        Try
            Dim generator As PropertyGenerator = NewGenerator()
            Assert.True(generator.LoadRegistryInfo())
            ' Both folders are expected beside the registered DLL, with backslashes and a trailing
            ' separator.
            Assert.Equal(folder.Replace("/", "\") & "\models\", generator.ModelPath)
            Assert.Equal(folder.Replace("/", "\") & "\databases\", generator.DatabasePath)
        Finally
            ' The Finally block runs even when an assertion fails. It deletes the registry key and
            ' the unique parent folder, so nothing is left behind.
            Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{C1CA0895-41E2-11D2-B8CF-00A0C986F9F7}")
            IO.Directory.Delete(IO.Path.GetDirectoryName(folder), True)
        End Try
    End Sub

End Class
