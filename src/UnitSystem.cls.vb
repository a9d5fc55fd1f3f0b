''' <summary>
''' Converts numeric values between an internal unit basis and a selected display unit set, formats
''' them as text, and supplies the unit label for each kind of measure. The chosen set lives in
''' mvarUnitSet, which is changed through UnitSet, and that setter raises Modified. Every method
''' that accepts eusCurrentDisplayUnits resolves it to that field first. The numeric work is handed
''' to sb_ConvertUnits with the set and the measure passed as Short codes, so the enum values must
''' stay in step with the codes it expects. getUnitString rebuilds a fixed table of labels on each
''' call and picks one cell by set row and measure column; the Kelvin sets (HtfsSIK, MetricK) report
''' temperature as "K" and reuse the labels of the set three positions lower for every other
''' measure.
''' </summary>
Public Class UnitSystem
    Private bInitOK As Boolean

    ''' <summary>
    ''' Each value is also the column index into the label table in getUnitString, and it is passed
    ''' as a Short measure code to sb_ConvertUnits. The numbers 8 and 25 are absent, so those
    ''' columns can only be reached by casting a raw number.
    ''' </summary>
    Enum eUnitMeasure As Short
        eumArea = 1
        eumClearance = 2
        eumDensity = 3
        eumDiameter = 4
        eumResistance = 5 ' Fouling
        eumGaugePressure = 6
        eumHeatTransferCoefficient = 7 ' Heat Coefficient
        eumEnthalpy = 9
        eumLength = 10
        eumFlowRate = 11
        eumAbsolutePressure = 12
        eumPressureDrop = 13
        eumQuality = 14
        eumSpecificHeat = 15
        eumTemperature = 16
        eumThermalConductivity = 17
        eumThickness = 18
        eumVapourPressure = 19
        eumVelocity = 20
        eumViscosity = 21
        eumYoungsModulus = 22
        eumPercent = 23
        eumSurfaceTension = 24
        eumWeight = 26
    End Enum

    ''' <summary>
    ''' Each value is passed as a Short set code to sb_ConvertUnits and picks a label row in
    ''' getUnitString after remapping: 0 to 3 map straight to rows 0 to 3, 4 and 6 drop by three to
    ''' rows 1 and 3, and 7 reads row 4. There is no value 5.
    ''' </summary>
    Enum eUnitSet As Short
        eusPureSI = 0
        ' The enumerators listed below are sequential series is referenced in the unit conversion DLL
        eusHtfsSI = 1
        eusBritish = 2
        eusMetric = 3
        eusHtfsSIK = 4
        eusMetricK = 6
        eusHyprotechSI = 7
        ''' <summary>
        ''' The thermo engine's own SI set, the same set as eusHyprotechSI.
        ''' </summary>
        eusZenrevikSI = 7
        ''' <summary>
        ''' Sentinel meaning "whatever mvarUnitSet holds"; each method that takes a set replaces it
        ''' with mvarUnitSet before any lookup or conversion.
        ''' </summary>
        eusCurrentDisplayUnits = -1
    End Enum


    ''' <summary>
    ''' Raised by the UnitSet setter with the newly stored set on every assignment.
    ''' </summary>
    Event Modified(ByRef UnitSet As eUnitSet)
    ''' <summary>
    ''' Active display set, used to resolve eusCurrentDisplayUnits everywhere; it starts at
    ''' eusPureSI (0) because nothing sets it during construction.
    ''' </summary>
    Private mvarUnitSet As eUnitSet
    Private mvarDisplayText As String
    ''' <summary>
    ''' Backing store for the InternalValue property only; the conversion functions take their value
    ''' as a parameter instead.
    ''' </summary>
    Private mvarInternalValue As Object
    ''' <summary>
    ''' Selects the branch taken in DisplayText, ConvertFromInternal and ConvertToInternal; it can
    ''' only be changed through the Friend HyprotechUnits property and is False after construction.
    ''' </summary>
    Private mbHyprotechUnits As Boolean


    ''' <summary>
    ''' Label for the measure in the current set; for example eumPressureDrop under eusBritish
    ''' returns "psi".
    ''' </summary>
    Public Function DisplayUnit(ByRef UnitMeasure As eUnitMeasure) As String
        Return getUnitString(eUnitSet.eusCurrentDisplayUnits, UnitMeasure)
    End Function

    ''' <summary>
    ''' Returns the value converted to the current set and formatted with sFormat. When the value is
    ''' Nothing, empty text, DBNull or non-numeric, the jump to Error_Found leaves the result as
    ''' Nothing rather than an empty string.
    ''' </summary>
    Public Function DisplayText(ByRef InternalValue As Object, ByRef UnitMeasure As eUnitMeasure, ByRef sFormat As String) As String

        Dim sSI_Unit As String
        Dim sDisp_Unit As String

        Dim dblValue As Double
        Dim dblInternalValue As Double
        Dim sngValue As Single
        Dim sSI_U As String
        Dim sDisp_U As String
        Dim eSI As Short
        Dim eDisp As Short
        Dim sgnDisplayText As Single

        ' Use dll for htfs units but not for SI
        If mbHyprotechUnits Then
            ' Loading of the conversion sets is deferred to the first call on this branch and
            ' repeated on every call until it reports True.
            If Not bInitOK Then bInitOK = Load_ConversionSets()

            sSI_Unit = Me.getUnitString(eUnitSet.eusHtfsSIK, UnitMeasure)
            sDisp_Unit = Me.getUnitString(mvarUnitSet, UnitMeasure)

            ' The guards run in this order so that ToString is never called on Nothing and CDbl
            ' only sees values that IsNumeric accepts.
            If InternalValue Is Nothing OrElse String.IsNullOrEmpty(InternalValue.ToString()) Then GoTo Error_Found
            If IsDBNull(InternalValue) Then GoTo Error_Found
            If Not IsNumeric(InternalValue) Then GoTo Error_Found
            dblValue = CDbl(InternalValue)

            ' Take care of the special case:
            ' Decimal places specified for the format function
            ' must be in the range of 0..250, otherwise we trap the error
            Try
                DisplayText = dblInternalValue.ToString(sFormat)
            Catch
                DisplayText = "<-!*!->"
            End Try

        Else
            ' Same guards as the other branch; they are needed here because CSng below would throw
            ' on Nothing or on non-numeric text.
            If InternalValue Is Nothing OrElse String.IsNullOrEmpty(InternalValue.ToString()) Then GoTo Error_Found
            If IsDBNull(InternalValue) Then GoTo Error_Found
            If Not IsNumeric(InternalValue) Then GoTo Error_Found

            ' The measure's numeric code becomes the measure argument of sb_ConvertUnits, so
            ' eUnitMeasure values must match the codes it expects.
            eSI = CShort(UnitMeasure)
            ' Single keeps about seven significant digits, so large or very precise values are
            ' rounded before conversion.
            sngValue = CSng(InternalValue)
            eDisp = CShort(mvarUnitSet)

            ' A first argument of 1 is the direction used here and in ConvertFromInternal, while
            ' ConvertToInternal passes 0. The converted number is read back from sgnDisplayText
            ' after the call.
            sb_ConvertUnits(1, eDisp, eSI, sngValue, sgnDisplayText, sDisp_U, sSI_U)
            ' In this branch a format string that ToString rejects is not caught, so the exception
            ' reaches the caller.
            DisplayText = sgnDisplayText.ToString(sFormat)

        End If

' Shared exit for invalid input: nothing has been assigned to DisplayText on that path, so the
' function returns Nothing.
Error_Found:

    End Function

    ''' <summary>
    ''' Converts from the internal basis into UnitSystem, which defaults to the current set, and
    ''' returns a Single boxed as Object. Invalid input returns Nothing.
    ''' </summary>
    Public Function ConvertFromInternal(ByRef InternalValue As Object, ByRef UnitMeasure As eUnitMeasure, Optional ByRef UnitSystem As eUnitSet = eUnitSet.eusCurrentDisplayUnits) As Object

        Dim sngValue As Single
        Dim sSI_U As String
        Dim sDisp_U As String
        Dim eSI As Short
        Dim eDisp As Short
        Dim sgnDisplayText As Single
        Dim result As Object
        Dim uSet As eUnitSet
        Dim uiSet As Short

        ' uiSet carries the resolved set code into sb_ConvertUnits; uSet is what the Kelvin-set
        ' test below checks.
        If UnitSystem = eUnitSet.eusCurrentDisplayUnits Then
            uSet = mvarUnitSet
            uiSet = CShort(mvarUnitSet)
        Else
            uSet = UnitSystem
            uiSet = CShort(UnitSystem)
        End If

        ' Handle new Metric K option for now the same as Htfs SIK
        If uSet = eUnitSet.eusHtfsSIK Or uSet = eUnitSet.eusMetricK Then
            ' Temperatures in the Kelvin sets are returned exactly as given, before any numeric
            ' check, so even non-numeric input passes straight through.
            If UnitMeasure = eUnitMeasure.eumTemperature Then
                result = InternalValue
                GoTo Error_Found
            End If
            ' Internal value in Metric K is the same as the display (low grade heat apps, so no need to convert with COM
            ' The internal conversion {value in eusHtfsSIK, display unit in Metric K}
            ' is replaced with {value in Hysim metric unit (eusHyprotechSI), display unit in Metric K}
            ' internal eUnitSet starts from 0 (SI unit) but the enumerated list starts from 1
            uSet = uSet - 3
        End If

        ' Use dll for htfs units but not for SI
        If mbHyprotechUnits Then

        Else
            ' A failing guard jumps to Error_Found with result still unassigned, so the caller
            ' gets Nothing.
            If InternalValue Is Nothing OrElse String.IsNullOrEmpty(InternalValue.ToString()) Then GoTo Error_Found
            If IsDBNull(InternalValue) Then GoTo Error_Found
            If Not IsNumeric(InternalValue) Then GoTo Error_Found
            eSI = CShort(UnitMeasure)
            sngValue = CSng(InternalValue)
            eDisp = uiSet
            ' Example: eusBritish (2) with eumTemperature (16) calls sb_ConvertUnits(1, 2, 16,
            ' value, ...), and the Single it writes to sgnDisplayText becomes the return value.
            sb_ConvertUnits(1, eDisp, eSI, sngValue, sgnDisplayText, sDisp_U, sSI_U)
            result = sgnDisplayText
        End If
' Every path ends here, and result holds one of three things: the converted Single, the
' passed-through temperature, or Nothing.
Error_Found:
        Return result
    End Function

    ''' <summary>
    ''' Inverse of ConvertFromInternal: takes a value expressed in UnitSystem, which defaults to the
    ''' current set, and returns it on the internal basis as a boxed Single.
    ''' </summary>
    Public Function ConvertToInternal(ByRef InternalValue As Object, ByRef UnitMeasure As eUnitMeasure, Optional ByRef UnitSystem As eUnitSet = eUnitSet.eusCurrentDisplayUnits) As Object

        Dim sngValue As Single
        Dim sSI_U As String
        Dim sDisp_U As String
        Dim eSI As Short
        Dim eDisp As Short
        Dim sgnDisplayText As Single
        Dim uSet As eUnitSet
        Dim uiSet As Short

        ' Same set resolution as ConvertFromInternal; uiSet is the code that is passed to
        ' sb_ConvertUnits.
        If UnitSystem = eUnitSet.eusCurrentDisplayUnits Then
            uSet = mvarUnitSet
            uiSet = CShort(mvarUnitSet)
        Else
            uSet = UnitSystem
            uiSet = CShort(UnitSystem)
        End If

        ' Handle new Metric K option for now the same as Htfs SIK
        If uSet = eUnitSet.eusHtfsSIK Or uSet = eUnitSet.eusMetricK Then
            ' Kelvin-set temperatures are returned unchanged, matching ConvertFromInternal, so a
            ' round trip leaves them as they were.
            If UnitMeasure = eUnitMeasure.eumTemperature Then
                ConvertToInternal = InternalValue
                Exit Function
            End If
            ' Internal value in Metric K is the same as the display (low grade heat apps, so no need to convert with COM
            ' The internal conversion {value in eusHtfsSIK, display unit in Metric K}
            ' is replaced with {value in Hysim metric unit (eusHyprotechSI), display unit in Metric K}
            ' internal eUnitSet starts from 0 (SI unit) but the enumerated list starts from 1
            uSet = uSet - 3
        End If

        ' Use dll for htfs units but not for SI
        If mbHyprotechUnits Then

        Else
            eSI = CShort(UnitMeasure)

            ' Invalid input leaves through Exit Function and returns Nothing, whereas a conversion
            ' that throws returns DBNull, so callers must test for both.
            If InternalValue Is Nothing OrElse String.IsNullOrEmpty(InternalValue.ToString()) Then Exit Function
            If IsDBNull(InternalValue) Then Exit Function
            If Not IsNumeric(InternalValue) Then Exit Function

            ' The Try also covers CSng, so an exception from converting the value or from
            ' sb_ConvertUnits becomes DBNull.Value through Error_Found.
            Try
                sngValue = CSng(InternalValue)
                eDisp = uiSet
                ' 0 is the direction code this method uses, the reverse of the 1 passed by
                ' DisplayText and ConvertFromInternal; the result arrives in sgnDisplayText.
                sb_ConvertUnits(0, eDisp, eSI, sngValue, sgnDisplayText, sDisp_U, sSI_U)
                ConvertToInternal = sgnDisplayText
            Catch
                GoTo Error_Found
            End Try

        End If

        ' Leaving here keeps a successful result from falling through into the DBNull assignment
        ' below.
        Exit Function

' Reached only from the Catch, so DBNull.Value signals a conversion that threw.
Error_Found:

        ConvertToInternal = DBNull.Value

    End Function

    ''' <summary>
    ''' Both the getter and the setter keep or return the object exactly as assigned in either
    ''' branch; the IsReference tests do not change what is stored.
    ''' </summary>
    Public Property InternalValue() As Object
        Get
            If IsReference(mvarInternalValue) Then
                InternalValue = mvarInternalValue
            Else
                InternalValue = mvarInternalValue
            End If
        End Get

        Set(ByVal value As Object)
            ' if the assignment goes into a Object, we check to see if the
            ' assigned value needs to be passed by ref, or if it simply
            ' should be copied (for value types)
            ' => check to see if we are a reference type, and Not a string
            If IsReference(value) And Not (TypeOf value Is String) Then
                mvarInternalValue = value
            Else
                mvarInternalValue = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain string slot that is independent of the DisplayText function; no other member of this
    ''' class reads or writes mvarDisplayText.
    ''' </summary>
    Public Property DisplayText2() As String
        Get
            DisplayText2 = mvarDisplayText
        End Get
        Set(ByVal value As String)
            mvarDisplayText = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes what eusCurrentDisplayUnits resolves to in every method, and then
    ''' raises Modified.
    ''' </summary>
    Public Property UnitSet() As eUnitSet
        Get
            ' Standard Property Code
            UnitSet = mvarUnitSet
        End Get
        Set(ByVal value As eUnitSet)
            ' Standard Property Code
            mvarUnitSet = value
            ' Raised even when the new value equals the old one.
            RaiseEvent Modified(mvarUnitSet)
        End Set
    End Property

    ''' <summary>
    ''' Write-only switch for mbHyprotechUnits that is visible only within the same assembly.
    ''' </summary>
    Friend WriteOnly Property HyprotechUnits() As Boolean
        Set(ByVal value As Boolean)
            mbHyprotechUnits = value
        End Set
    End Property

    ''' <summary>
    ''' Puts both flags in their start state: conversion sets not loaded, and the non-Hyprotech
    ''' branch selected.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Class Constructor
        ' Same as Visual Basic 6 Class_Initialize

        bInitOK = False
        mbHyprotechUnits = False
    End Sub

    ''' <summary>
    ''' Runs the initializer, so every instance starts with bInitOK and mbHyprotechUnits set to
    ''' False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Releases the conversion sets loaded by Load_ConversionSets.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Unload_ConversionSets()
    End Sub

    ''' <summary>
    ''' Returns the label for one measure in one set by filling a 6 x 51 string table and reading a
    ''' single cell; the table is rebuilt on every call. Example: eusMetricK (6) with eumFlowRate
    ''' (11) maps to row 3 and returns "kg/h", while eusMetricK with eumTemperature returns "K"
    ''' before the table is built.
    ''' </summary>
    Friend Function getUnitString(ByRef iUnitSystem As eUnitSet, ByRef iUnitMeasure As eUnitMeasure) As String

        ' Dim statement must be at the Top of the Function !!!!
        Dim sUnitMeasureTypes(0 To 50) As String
        ' Only rows 0 to 4 and columns 1 to 48 are filled; row 5 and columns 0, 49 and 50 stay
        ' Nothing, so a set or measure that lands there yields Nothing.
        Dim sUnits(0 To 5, 0 To 50) As String

        Dim eCurUnitSet As eUnitSet
        Dim uiUnit As Short
        Dim uiUnitOfUnits As Short


        ' Resolve the sentinel so that the Kelvin-set test below sees the real set.
        If iUnitSystem = eUnitSet.eusCurrentDisplayUnits Then
            eCurUnitSet = mvarUnitSet
            uiUnit = CShort(mvarUnitSet)
        Else
            eCurUnitSet = iUnitSystem
            uiUnit = CShort(iUnitSystem)
        End If
        ' uiUnitOfUnits is the row actually read at the end; it starts equal to the set code and
        ' is adjusted below.
        uiUnitOfUnits = uiUnit

        ' Hyprotech SI uses the unit strings stored in row 4
        If uiUnitOfUnits = eUnitSet.eusHyprotechSI Then uiUnitOfUnits = eUnitSet.eusHtfsSIK

        ' eusHyprotechSI (7) is not caught by this test because eCurUnitSet still holds 7, so it
        ' keeps reading row 4.
        If eCurUnitSet = eUnitSet.eusHtfsSIK Or eCurUnitSet = eUnitSet.eusMetricK Then
            If iUnitMeasure = eUnitMeasure.eumTemperature Then
                getUnitString = "K"
                Exit Function
            End If
            eCurUnitSet = eCurUnitSet - 3
            uiUnit = CShort(eCurUnitSet)
            ' Example: HtfsSIK gives 4 - 3 = 1, the Htfs SI row, and MetricK gives 6 - 3 = 3, the
            ' Metric row.
            uiUnitOfUnits = uiUnitOfUnits - 3
        End If

        ' Set Unit of Measure Types and their unit strings
        ' sUnits(unit set rows, unit measure columns)

        sUnitMeasureTypes(eUnitMeasure.eumArea) = "Area"
        sUnits(0, 1) = "m2"
        sUnits(1, 1) = "m2"
        sUnits(2, 1) = "ft2"
        sUnits(3, 1) = "m2"
        sUnits(4, 1) = "m2"
        sUnitMeasureTypes(eUnitMeasure.eumClearance) = "Clearance"
        sUnits(0, 2) = "m"
        sUnits(1, 2) = "mm"
        sUnits(2, 2) = "in"
        sUnits(3, 2) = "mm"
        sUnits(4, 2) = "mm"
        sUnitMeasureTypes(eUnitMeasure.eumDensity) = "Density"
        sUnits(0, 3) = "kg/m3"
        sUnits(1, 3) = "kg/m3"
        sUnits(2, 3) = "lb/ft3"
        sUnits(3, 3) = "kg/m3"
        sUnits(4, 3) = "kg/m3"
        sUnitMeasureTypes(eUnitMeasure.eumDiameter) = "Diameter"
        sUnits(0, 4) = "m"
        sUnits(1, 4) = "mm"
        sUnits(2, 4) = "in"
        sUnits(3, 4) = "mm"
        sUnits(4, 4) = "m"
        sUnitMeasureTypes(eUnitMeasure.eumResistance) = "Fouling"
        sUnits(0, 5) = "m2-K/W"
        sUnits(1, 5) = "m2-K/W"
        sUnits(2, 5) = "h-ft2-F/Btu"
        sUnits(3, 5) = "h-m2-C/kcal"
        sUnits(4, 5) = "m2-C/kW"
        sUnitMeasureTypes(eUnitMeasure.eumGaugePressure) = "Design Press."
        sUnits(0, 6) = "Pa"
        sUnits(1, 6) = "bar"
        sUnits(2, 6) = "psi"
        sUnits(3, 6) = "kgf/cm2"
        sUnits(4, 6) = "kPa"
        sUnitMeasureTypes(eUnitMeasure.eumHeatTransferCoefficient) = "Heat Coeff."
        sUnits(0, 7) = "W/m2-K"
        sUnits(1, 7) = "W/m2-K"
        sUnits(2, 7) = "Btu/h-ft2-F"
        sUnits(3, 7) = "kcal/h-m2-C"
        sUnits(4, 7) = "kW/m2-K"
        ' Column 8 has no eUnitMeasure member, so this label is reached only by passing 8 cast to
        ' the enum.
        sUnitMeasureTypes(8) = "Heat Load"
        sUnits(0, 8) = "W"
        sUnits(1, 8) = "kW"
        sUnits(2, 8) = "Btu/h"
        sUnits(3, 8) = "kcal/h"
        sUnits(4, 8) = "kW"
        sUnitMeasureTypes(eUnitMeasure.eumEnthalpy) = "Latent Heat"
        sUnits(0, 9) = "J/kg"
        sUnits(1, 9) = "kJ/kg"
        sUnits(2, 9) = "Btu/lb"
        sUnits(3, 9) = "kcal/kg"
        sUnits(4, 9) = "kJ/kg"
        sUnitMeasureTypes(eUnitMeasure.eumLength) = "Length"
        sUnits(0, 10) = "m"
        sUnits(1, 10) = "mm"
        sUnits(2, 10) = "in"
        sUnits(3, 10) = "mm"
        sUnits(4, 10) = "m"
        sUnitMeasureTypes(eUnitMeasure.eumFlowRate) = "Flow Rate"
        sUnits(0, 11) = "kg/s"
        sUnits(1, 11) = "kg/h"
        sUnits(2, 11) = "lb/h"
        sUnits(3, 11) = "kg/h"
        sUnits(4, 11) = "kg/s"
        sUnitMeasureTypes(eUnitMeasure.eumAbsolutePressure) = "Pressure"
        sUnits(0, 12) = "Pa"
        sUnits(1, 12) = "bar"
        sUnits(2, 12) = "psi"
        sUnits(3, 12) = "kgf/cm2"
        sUnits(4, 12) = "kPa"
        sUnitMeasureTypes(eUnitMeasure.eumPressureDrop) = "Press. Drop"
        sUnits(0, 13) = "Pa"
        sUnits(1, 13) = "bar"
        sUnits(2, 13) = "psi"
        sUnits(3, 13) = "kgf/cm2"
        sUnits(4, 13) = "kPa"
        sUnitMeasureTypes(eUnitMeasure.eumQuality) = "Quality"
        sUnits(0, 14) = ""
        sUnits(1, 14) = ""
        sUnits(2, 14) = ""
        sUnits(3, 14) = ""
        sUnits(4, 14) = ""
        sUnitMeasureTypes(eUnitMeasure.eumSpecificHeat) = "Spec. Heat"
        sUnits(0, 15) = "J/kg-K"
        sUnits(1, 15) = "kJ/kg-K"
        sUnits(2, 15) = "Btu/lb-F"
        sUnits(3, 15) = "kcal/kg-C"
        sUnits(4, 15) = "kJ/kg-K"
        sUnitMeasureTypes(eUnitMeasure.eumTemperature) = "Temperature"
        sUnits(0, 16) = "K"
        sUnits(1, 16) = "C"
        sUnits(2, 16) = "F"
        sUnits(3, 16) = "C"
        sUnits(4, 16) = "K"
        sUnitMeasureTypes(eUnitMeasure.eumThermalConductivity) = "Therm. Cond."
        sUnits(0, 17) = "W/m-K"
        sUnits(1, 17) = "W/m-K"
        sUnits(2, 17) = "Btu/h-ft-F"
        sUnits(3, 17) = "kcal/h-m-C"
        sUnits(4, 17) = "W/m-K"
        sUnitMeasureTypes(eUnitMeasure.eumThickness) = "Thickness"
        sUnits(0, 18) = "mm"
        sUnits(1, 18) = "mm"
        sUnits(2, 18) = "in"
        sUnits(3, 18) = "mm"
        sUnits(4, 18) = "m"
        sUnitMeasureTypes(eUnitMeasure.eumVapourPressure) = "Vapour Pres."
        sUnits(0, 19) = "Pa"
        sUnits(1, 19) = "bar"
        sUnits(2, 19) = "psi"
        sUnits(3, 19) = "kgf/cm2"
        sUnits(4, 19) = "kPa"
        sUnitMeasureTypes(eUnitMeasure.eumVelocity) = "Velocity"
        sUnits(0, 20) = "m/s"
        sUnits(1, 20) = "m/s"
        sUnits(2, 20) = "ft/s"
        sUnits(3, 20) = "m/s"
        sUnits(4, 20) = "m/s"
        sUnitMeasureTypes(eUnitMeasure.eumViscosity) = "Viscosity"
        sUnits(0, 21) = "kg/m-s"
        sUnits(1, 21) = "cP"
        sUnits(2, 21) = "cP"
        sUnits(3, 21) = "cP"
        sUnits(4, 21) = "cP"
        sUnitMeasureTypes(eUnitMeasure.eumYoungsModulus) = "Youngs  Mod."
        sUnits(0, 22) = "N/m2"
        sUnits(1, 22) = "MN/m2"
        sUnits(2, 22) = "Mpsi"
        sUnits(3, 22) = "Mkgf/cm2"
        sUnits(4, 22) = "kPa"
        sUnitMeasureTypes(eUnitMeasure.eumPercent) = "Percent"
        sUnits(0, 23) = "%"
        sUnits(1, 23) = "%"
        sUnits(2, 23) = "%"
        sUnits(3, 23) = "%"
        sUnits(4, 23) = "%"
        sUnitMeasureTypes(eUnitMeasure.eumSurfaceTension) = "Surf. Tens."
        sUnits(0, 24) = "N/m"
        sUnits(1, 24) = "dyne/cm"
        sUnits(2, 24) = "dyne/cm"
        sUnits(3, 24) = "dyne/cm"
        sUnits(4, 24) = "dyne/cm"
        ' Column 25 is a blank placeholder that keeps the columns aligned with the measure codes;
        ' eUnitMeasure has no 25.
        sUnitMeasureTypes(25) = ""
        sUnits(0, 25) = ""
        sUnits(1, 25) = ""
        sUnits(2, 25) = ""
        sUnits(3, 25) = ""
        sUnits(4, 25) = ""
        sUnitMeasureTypes(eUnitMeasure.eumWeight) = "Weight"
        sUnits(0, 26) = "kg"
        sUnits(1, 26) = "kg"
        sUnits(2, 26) = "lb"
        sUnits(3, 26) = "kg"
        sUnits(4, 26) = "kg"
        ' Columns 27 to 48 have no eUnitMeasure member and are reached only by casting their
        ' numbers to the enum.
        sUnitMeasureTypes(27) = "Fin frequency"
        sUnits(0, 27) = "/m"
        sUnits(1, 27) = "/m"
        sUnits(2, 27) = "/in"
        sUnits(3, 27) = "/m"
        sUnits(4, 27) = "/m"
        sUnitMeasureTypes(28) = "Height"
        sUnits(0, 28) = "m"
        sUnits(1, 28) = "m"
        sUnits(2, 28) = "ft"
        sUnits(3, 28) = "m"
        sUnits(4, 28) = "m"
        sUnitMeasureTypes(29) = "Calorific Val."
        sUnits(0, 29) = "J/kg"
        sUnits(1, 29) = "MJ/kg"
        sUnits(2, 29) = "MBtu/lb"
        sUnits(3, 29) = "Mcal/kg"
        sUnits(4, 29) = "kJ/kg"
        sUnitMeasureTypes(30) = "Gas Abs.Coeff"
        sUnits(0, 30) = "/m"
        sUnits(1, 30) = "/m"
        sUnits(2, 30) = "/ft"
        sUnits(3, 30) = "/m"
        sUnits(4, 30) = "/m"
        sUnitMeasureTypes(31) = "Heat Flux"
        sUnits(0, 31) = "W/m2"
        sUnits(1, 31) = "kW/m2"
        sUnits(2, 31) = "Btu/h-ft2"
        sUnits(3, 31) = "kcal/h-m2"
        sUnits(4, 31) = "kW/m2"
        sUnitMeasureTypes(32) = "Temp.Diff."
        sUnits(0, 32) = "K"
        sUnits(1, 32) = "K"
        sUnits(2, 32) = "F"
        sUnits(3, 32) = "C"
        sUnits(4, 32) = "K"
        sUnitMeasureTypes(33) = "Fin Freq.(FIHR)"
        sUnits(0, 33) = "/m"
        sUnits(1, 33) = "/mm"
        sUnits(2, 33) = "/in"
        sUnits(3, 33) = "/mm"
        sUnits(4, 33) = "/m"
        sUnitMeasureTypes(34) = "Mass Flux"
        sUnits(0, 34) = "kg/s-m2"
        sUnits(1, 34) = "kg/s-m2"
        sUnits(2, 34) = "lb/h-ft2"
        sUnits(3, 34) = "kg/s-m2"
        sUnits(4, 34) = "kg/s-m2"
        sUnitMeasureTypes(35) = "Air Pressure"
        sUnits(0, 35) = "Pa"
        sUnits(1, 35) = "Pa"
        sUnits(2, 35) = "in H20"
        sUnits(3, 35) = "mm H20"
        sUnits(4, 35) = "kPa"
        sUnitMeasureTypes(36) = "Fan speed"
        sUnits(0, 36) = "rev/min"
        sUnits(1, 36) = "rev/min"
        sUnits(2, 36) = "rev/min"
        sUnits(3, 36) = "rev/min"
        sUnits(4, 36) = "rev/min"
        sUnitMeasureTypes(37) = "rho-v-squared"
        sUnits(0, 37) = "kg/m-s2"
        sUnits(1, 37) = "kg/m-s2"
        sUnits(2, 37) = "lb/ft-s2"
        sUnits(3, 37) = "kg/m-s2"
        sUnits(4, 37) = "kg/m-s2"
        sUnitMeasureTypes(38) = "Volume"
        sUnits(0, 38) = "m3"
        sUnits(1, 38) = "m3"
        sUnits(2, 38) = "ft3"
        sUnits(3, 38) = "m3"
        sUnits(4, 38) = "m3"
        sUnitMeasureTypes(39) = "Volume Flow"
        sUnits(0, 39) = "m3/s"
        sUnits(1, 39) = "m3/s"
        sUnits(2, 39) = "ft3/min"
        sUnits(3, 39) = "m3/s"
        sUnits(4, 39) = "m3/s"
        sUnitMeasureTypes(40) = "Power"
        sUnits(0, 40) = "W"
        sUnits(1, 40) = "kW"
        sUnits(2, 40) = "hp"
        sUnits(3, 40) = "kW"
        sUnits(4, 40) = "kW"
        sUnitMeasureTypes(41) = "Diffusion coeff"
        sUnits(0, 41) = "m2/s"
        sUnits(1, 41) = "m2/s"
        sUnits(2, 41) = "ft2/h"
        sUnits(3, 41) = "m2/s"
        sUnits(4, 41) = "m2/s"
        sUnitMeasureTypes(42) = "Bolt Area"
        sUnits(0, 42) = "m2"
        sUnits(1, 42) = "mm2"
        sUnits(2, 42) = "in2"
        sUnits(3, 42) = "mm2"
        sUnits(4, 42) = "m2"
        sUnitMeasureTypes(43) = "Design Stress"
        sUnits(0, 43) = "Pa"
        sUnits(1, 43) = "MPa"
        sUnits(2, 43) = "psi"
        sUnits(3, 43) = "N/mm2"
        sUnits(4, 43) = "kPa"
        sUnitMeasureTypes(44) = "Coefficient of Expansion"
        sUnits(0, 44) = "m/m-K"
        sUnits(1, 44) = "mm/mm-C"
        sUnits(2, 44) = "in/in-F"
        sUnits(3, 44) = "mm/mm-C"
        sUnits(4, 44) = "m/m-K"
        sUnitMeasureTypes(45) = "Force"
        sUnits(0, 45) = "N"
        sUnits(1, 45) = "N"
        sUnits(2, 45) = "lbf"
        sUnits(3, 45) = "N"
        sUnits(4, 45) = "N"
        sUnitMeasureTypes(46) = "Moment/Torque"
        sUnits(0, 46) = "N-m"
        sUnits(1, 46) = "N-m"
        sUnits(2, 46) = "ft-lbf"
        sUnits(3, 46) = "N-m"
        sUnits(4, 46) = "N-m"
        sUnitMeasureTypes(47) = "Angular"
        sUnits(0, 47) = "degrees"
        sUnits(1, 47) = "degrees"
        sUnits(2, 47) = "degrees"
        sUnits(3, 47) = "degrees"
        sUnits(4, 47) = "degrees"
        sUnitMeasureTypes(48) = "Spring Rate"
        sUnits(0, 48) = "N/m"
        sUnits(1, 48) = "N/mm"
        sUnits(2, 48) = "lbf/in"
        sUnits(3, 48) = "N/mm"
        sUnits(4, 48) = "N/m"

        ' A row outside 0 to 5 or a column outside 0 to 50 throws IndexOutOfRangeException. For
        ' example, if mvarUnitSet itself holds eusCurrentDisplayUnits, the row is -1.
        Return sUnits(uiUnitOfUnits, CShort(iUnitMeasure))

    End Function
    ''' <summary>
    ''' Reports whether the conversion sets are loaded; DisplayText stores the result in bInitOK and
    ''' calls this again while that flag is False.
    ''' </summary>
    Public Function Load_ConversionSets() As Boolean
    End Function
    ''' <summary>
    ''' Counterpart to Load_ConversionSets, called from Class_Terminate_Renamed.
    ''' </summary>
    Public Sub Unload_ConversionSets()

    End Sub

End Class
