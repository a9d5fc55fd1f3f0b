Imports System.Windows.Forms
Imports BrisaFen

''' <summary>
''' Does a host's part: creates the engine (here the stand-in in stubs/) and a PropertyGenerator,
''' gives them the same three compounds and two pressure levels, and prints each level's table.
''' </summary>
Module Program
    Sub Main()
        ' Compositions follow the order of the AddCompound calls, so the Components.Add calls
        ' below list the same compounds in the same order.
        Dim engine As New ThermoDLLs.ThermoEngine
        ' Name, molecular weight, Tc (K), Pc (kPa), acentric factor, normal boiling point (K),
        ' ideal-gas Cp (kJ/kgmole-K)
        engine.AddCompound("n-Butane", 58.12, 425.1, 3796, 0.2, 272.7, 98.5)
        engine.AddCompound("n-Pentane", 72.15, 469.7, 3370, 0.252, 309.2, 120.1)
        engine.AddCompound("n-Hexane", 86.18, 507.6, 3025, 0.301, 341.9, 143.1)

        Dim generator As New PropertyGenerator
        ' Calculate sends every flash to this object, so it has to be set before Calculate is
        ' called.
        generator.ThermoObject = engine
        ' The fractions 0.3, 0.4 and 0.3 sum to 1, and with CompositionBasis 2 in the Calculate
        ' call they are read as mole fractions.
        generator.Components.Add("n-Butane", 0.3, 1, 58.12)
        generator.Components.Add("n-Pentane", 0.4, 2, 72.15)
        generator.Components.Add("n-Hexane", 0.3, 3, 86.18)
        ' Add returns the new level, whose Value starts at 0; Calculate gives up when no level has
        ' a value.
        generator.PressureLevels.Add().Value = 200 ' kPa
        generator.PressureLevels.Add().Value = 400

        ' The arguments are: 2 for a molar basis, the first and last temperatures as the range,
        ' and 12 as the point count. On False a message box has already been shown, so the program
        ' only ends.
        If Not generator.Calculate(2, {300.0, 400.0}, 12, ATVCTMethods.eCalculationMethod.cmAutomatic, True) Then Return

        Dim units As UnitSystem = generator.Units
        ' Points keep internal SI values, so UnitSet only changes how DisplayText and DisplayUnit
        ' render them, and it can be chosen after Calculate.
        units.UnitSet = UnitSystem.eUnitSet.eusHtfsSI
        ' Captions count levels from 1, while the collection is indexed from 0, hence level - 1
        ' below.
        For level As Short = 1 To CShort(generator.PressureLevels.Count)
            ' The frame is never shown; it only receives the caption text printed on the next
            ' lines.
            Dim frame As New GroupBox
            generator.SetPressureLevelCaption(frame, level)
            Console.WriteLine()
            Console.WriteLine(frame.Text)
            Console.WriteLine("{0,9}{1,9}{2,11}{3,11}{4,11}  flags", _
                "T " & units.DisplayUnit(UnitSystem.eUnitMeasure.eumTemperature), "quality", _
                "H " & units.DisplayUnit(UnitSystem.eUnitMeasure.eumEnthalpy), _
                "rhoL " & units.DisplayUnit(UnitSystem.eUnitMeasure.eumDensity), _
                "rhoV " & units.DisplayUnit(UnitSystem.eUnitMeasure.eumDensity))
            For Each item As KeyValuePair(Of String, PropertyPoint) In generator.PressureLevels(level - 1).PropertyPoints
                Dim point As PropertyPoint = item.Value
                Console.WriteLine("{0,9}{1,9}{2,11}{3,11}{4,11}  {5}{6}{7}", _
                    units.DisplayText(point.Temperature, UnitSystem.eUnitMeasure.eumTemperature, "0.00"), _
                    units.DisplayText(point.Quality, UnitSystem.eUnitMeasure.eumQuality, "0.000"), _
                    units.DisplayText(point.SpecificEnthalpy, UnitSystem.eUnitMeasure.eumEnthalpy, "0.0"), _
                    units.DisplayText(point.LiquidDensity, UnitSystem.eUnitMeasure.eumDensity, "0.0"), _
                    units.DisplayText(point.VapourDensity, UnitSystem.eUnitMeasure.eumDensity, "0.00"), _
                    If(point.IsBubblePoint, "bubble ", ""), If(point.IsDewPoint, "dew ", ""), If(point.IsExtraPoint, "extra", ""))
            Next
        Next
    End Sub
End Module
