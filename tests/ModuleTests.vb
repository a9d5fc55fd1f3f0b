Imports System.Globalization
Imports System.Threading
Imports Xunit

' The modules keep their separators and unit tables in shared fields, so no two tests run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ModuleTests

    <Fact>
    Public Sub GetMoleFractionsOnMassAndMolarBasis()
        Dim comps As New Components
        comps.Add("Water", 50, 1, 18)
        comps.Add("CO2", 50, 2, 44)
        comps.Add("Unknown", 10, 3, 0)
        Dim fMass() As Double, fMole() As Double, fMW() As Double, fStream As Double
        ' On mass basis 1, 50/18 and 50/44 normalise to mole fractions 0.7097 and 0.2903, and the
        ' zero-weight entry gets 0. The stream weight is 0.7097×18 + 0.2903×44 = 25.55, of which
        ' water is 12.77, giving a water mass fraction of 0.5.
        GetMoleFractions(1, comps, 3, fMass, fMole, fMW, fStream)
        Assert.Equal(0.71, fMole(0), 3)
        Assert.Equal(0.29, fMole(1), 3)
        Assert.Equal(0.0, fMole(2))
        Assert.Equal(0.5, fMass(0), 6)
        Assert.Equal(25.55, fStream, 2)
        ' On molar basis with a count of 2, only the first two entries count: 0.5 and 0.5 give
        ' 9/31 = 18/62 water by mass and a stream weight of 31.
        GetMoleFractions(2, comps, 2, fMass, fMole, fMW, fStream)
        Assert.Equal(0.5, fMole(0), 6)
        Assert.Equal(18.0 / 62.0, fMass(0), 6)
        Assert.Equal(31.0, fStream, 6)
    End Sub

    <Fact>
    Public Sub ConvertUnitsBothWaysAndKSets()
        ' The unit tables have to be built before any conversion.
        sb_InitUnits()
        Dim fOut As Single, sText As String = "", sName As String = ""
        ' Direction 0 converts into internal units and 1 converts out of them: 212 °F goes in as
        ' 373.15 K, and 100000 Pa comes out as 14.5038 psia.
        sb_ConvertUnits(0, 2, 16, 212, fOut, sText, sName)
        Assert.Equal(373.15, fOut, 2)
        Assert.Equal("Temperature", sName.Trim())
        sb_ConvertUnits(1, 2, 12, 100000, fOut, sText, sName)
        Assert.Equal(14.5038, fOut, 4)
        Assert.Equal("psia", sText.Trim())
        ' The K sets and the engine's own set keep kelvin; their other quantities use a gauge column.
        sb_ConvertUnits(0, 6, 16, 300, fOut, sText, sName)
        Assert.Equal(300.0F, fOut)
        ' In set 7, measure 9 is labelled J/kg, and 2.5 goes in as 2500, a factor of 1000.
        sb_ConvertUnits(0, 7, 9, 2.5, fOut, sText, sName)
        Assert.Equal(2500.0F, fOut)
        sb_ConvertUnits(1, 5, 12, 98066.5, fOut, sText, sName)
        Assert.Equal(1.0F, fOut)
        ' 10 mm of water is 98.07 Pa and 100 ft3 is 2.83 m3.
        sb_ConvertUnits(0, 3, 35, 10, fOut, sText, sName)
        Assert.Equal(98.07, fOut, 2)
        sb_ConvertUnits(0, 2, 38, 100, fOut, sText, sName)
        Assert.Equal(2.83, fOut, 2)
        ' Unit text is looked up by set and measure: set 4 shows K and bar(abs), while set 7 shows
        ' kPa and J/kg.
        Assert.Equal("K", fn_sGetUnitsText(4, 16))
        Assert.Equal("bar(abs)", fn_sGetUnitsText(4, 12))
        Assert.Equal("kPa", fn_sGetUnitsText(7, 12))
        Assert.Equal("J/kg", fn_sGetUnitsText(7, 9))
    End Sub

    <Fact>
    Public Sub UnitSystemStringsAndConversions()
        sb_InitUnits()
        Dim units As New UnitSystem
        Assert.Equal("in", units.getUnitString(UnitSystem.eUnitSet.eusBritish, UnitSystem.eUnitMeasure.eumDiameter))
        Assert.Equal("kgf/cm2", units.getUnitString(UnitSystem.eUnitSet.eusMetricK, UnitSystem.eUnitMeasure.eumGaugePressure))
        Assert.Equal("K", units.getUnitString(UnitSystem.eUnitSet.eusMetricK, UnitSystem.eUnitMeasure.eumTemperature))
        Assert.Equal("kPa", units.getUnitString(UnitSystem.eUnitSet.eusHyprotechSI, UnitSystem.eUnitMeasure.eumGaugePressure))
        ' An empty string converts to Nothing rather than to zero or an error.
        Assert.Null(units.ConvertToInternal("", UnitSystem.eUnitMeasure.eumDensity, UnitSystem.eUnitSet.eusBritish))
        Assert.Equal(300.0, units.ConvertToInternal(300.0, UnitSystem.eUnitMeasure.eumTemperature, UnitSystem.eUnitSet.eusHtfsSIK))
        ' 1 lb/ft3 is 16.0185 kg/m3, and the next line converts that back to 1.
        Assert.Equal(16.0185F, units.ConvertToInternal(1, UnitSystem.eUnitMeasure.eumDensity, UnitSystem.eUnitSet.eusBritish))
        Assert.Equal(1.0F, units.ConvertFromInternal(16.0185, UnitSystem.eUnitMeasure.eumDensity, UnitSystem.eUnitSet.eusBritish))
        ' In ZenrevikSI, a viscosity of 1 becomes 0.001 internally.
        Assert.Equal(0.001F, units.ConvertToInternal(1, UnitSystem.eUnitMeasure.eumViscosity, UnitSystem.eUnitSet.eusZenrevikSI))
    End Sub

    <Fact>
    Public Sub NumbersReadUnderACommaDecimalCulture()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' The shared separators are filled by InitGlobals, so it runs after the switch; under
            ' de-DE the dot groups thousands and the comma marks the decimals.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            InitGlobals()
            Assert.Equal(1234.5, CIntlSafeDbl("1.234,5"))
            Assert.Equal(2.5F, CIntlSafeSng("2,5"))
        Finally
            ' The culture is restored and InitGlobals runs again, so later tests see the original
            ' separators whatever the assertions did.
            Thread.CurrentThread.CurrentCulture = saved
            InitGlobals()
        End Try
    End Sub

    <Fact>
    Public Sub StripBlankMaxValAndMinVal()
        ' Every blank is removed, inner ones included, not only those at the ends.
        Assert.Equal("ab", fn_sStripBlank(" a b "))
        Assert.Equal(3.0, MaxVal(2, 3))
        Assert.Equal(2.0, MinVal(2, 3))
        ' MinVal takes an optional third value and returns the least of all the values given.
        Assert.Equal(1.0, MinVal(2, 3, 1))
        Assert.Equal(2.0, MinVal(2, 3, 5))
    End Sub

End Class
