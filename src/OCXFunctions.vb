' Produces tables of fluid property points at one pressure over a temperature range by driving a
' late-bound thermodynamic engine, reached through ThermoObject and its CCD, ActivePhaseColl, PM,
' PER and FM members. FlashRange is the main entry: it flashes both range bounds, locates bubble
' and dew points, classifies the range into a phase case, places interior points through
' FlashTmethod, FlashXmethod and FlashPT, then sorts them with PutPointsInOrder and checks them
' with CheckPointsForConsistency. Every flash goes through FlashComThermo, which loads the mole
' fractions, runs the engine, validates the phases and, when given a collection, adds a point
' filled by EvaluateProperties and converted by ConvertPropertyFromZenrevikToInternalUnits. A
' molecular-weight object is threaded ByRef through these calls, so the second-liquid choice made
' at one point carries over to the next. GetMoleFractions builds the fMole array the flashes
' expect.
Imports System.Windows.Forms
Imports ThContainersLib
Imports ThUtilityLib
Imports ThPropertyManagerLib
Imports ThFlashManagerLib
Imports BrisaFen.Utility
Imports ThermoDLLs

Module OCXFunctions
    ''' <summary>
    ''' Marker for a missing property value: GetProp returns it both for this raw engine value and
    ''' for readings within 1e-6 of zero, and GetProperty turns it into Nothing.
    ''' </summary>
    Public Const FEMPTY As Double = -32767
    ''' <summary>
    ''' Caption for every message box raised in this module.
    ''' </summary>
    Public Const sTitle As String = "Thermal Designer"

    ''' <summary>
    ''' Returns True only when the collection holds at least one level whose Value passes IsNumeric;
    ''' an empty collection, or one with no numeric value, shows a message box and returns False.
    ''' The collection is read, not changed.
    ''' </summary>
    Public Function CheckPressureLevels(ByRef colPressureLevels As PressureLevels) As Boolean
        Dim bOK As Boolean
        Dim sMsg As String
        Dim bValue As Boolean
        Dim I As Short
        If colPressureLevels.Count = 0 Then
            bOK = False
            MsgBox("No Pressure Levels", MsgBoxStyle.OkOnly, sTitle)
        Else
            'From Plant data, there could be zero or more than one pressure level reported.
            'Only the operating pressure level should appear. It is a good idea to
            'Force this when the service cannot recognize which line in the Hysys spreadsheet to report.
            'If there is more than one, data is changed only for the one that can be identified as a by quick scanning the values.
            'However, the calculation will work so long as there is at least one conditions line.
            For I = 0 To colPressureLevels.Count - 1
                ' One numeric value is enough; bValue starts False, so with three blank levels the
                ' message reads "No pressure information for any of 3 pressure level(s)".
                If IsNumeric(colPressureLevels.Item(I).Value) Then
                    bValue = True
                End If
            Next I
            If bValue Then
                bOK = True
            Else
                bOK = False
            End If
            If bOK = False Then
                sMsg = "No pressure information for any of " & colPressureLevels.Count & " pressure level(s)"
                sMsg = sMsg & vbCrLf & vbCrLf & "You need to enter at least one pressure level"
                MsgBox(sMsg, MsgBoxStyle.OkOnly, sTitle)
            End If
        End If
        CheckPressureLevels = bOK
    End Function

    ''' <summary>
    ''' Writes a frame caption such as "Properties - Pressure Level 2 of 5". Str puts a leading
    ''' space before a positive number, which supplies the spaces after "Level" and "of". A level of
    ''' zero or below gives plain "Properties", and the total is appended only when it is positive
    ''' and the level does not exceed it, so level 6 of 5 reads "Properties - Pressure Level 6".
    ''' </summary>
    Public Sub SetPressureLevelCaption(ByRef fraControl As Control, _
                                              ByRef iPressureLevel As Short, _
                                              ByRef iPressureLevels As Short)
        If iPressureLevel <= 0 Then
            fraControl.Text = "Properties"
        Else
            fraControl.Text = "Properties - Pressure Level" & Str(iPressureLevel)
            If iPressureLevels > 0 And iPressureLevel <= iPressureLevels Then
                fraControl.Text = fraControl.Text & " of" & Str(iPressureLevels)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decides whether a second phase appears over T1..T2 at any pressure level and reports it
    ''' through the ByRef iPhase: 1 means one phase, 2 means a quality strictly between 0 and 1 at
    ''' either end, or end qualities differing by more than 1e-6. Each level is flashed twice as a
    ''' PT flash with no collection, so no property points are stored and only the returned quality
    ''' is used. T1 and T2 are ByRef, so the caller sees them sorted.
    ''' </summary>
    Public Function CheckTemperatureRangeForPhase( _
           ByRef ThermoObject As Object, _
           ByRef fMole() As Double, _
           ByRef T1 As Double, _
           ByRef T2 As Double, _
           ByRef PressureLevels As PressureLevels, _
           ByRef iPhase As Short, _
           ByRef Units As BrisaFen.UnitSystem, _
           ByRef bCheckPhaseBeyondRange As Boolean) As Boolean
        Dim T As Double
        Dim TLow As Double
        Dim THigh As Double
        Dim PL As Object
        Dim Err As String
        Dim Q1, P As Double
        Dim X1, X2, HE As Double
        Dim RetVal As Short
        Dim MolWt As Object
        'Make sure the temperature range is in the correct order
        If T2 < T1 Then
            T = T1
            T1 = T2
            T2 = T
        End If
        iPhase = 1
        If iPhase = 1 Then
            If bCheckPhaseBeyondRange Then
                ' --------------------------------------------------------------------------------
                'Need to ensure that the phase is really present i.e. the quality is between 0 and 1
                'Need to widen the range a bit to account for cases where quality is zero already
                'at the lowest temperature or is one at the highest temperature
                'I use 5% and it seems OK even with quick changes of temperature
                'No need to test all points since pressure drop and flow varies smoothly and maximum or minimum
                ' --------------------------------------------------------------------------------
                THigh = T2 * 1.05
                ' The widening is multiplicative, so with T1 = 300 and T2 = 400 the flashes run at
                ' 285 and 420.
                TLow = T1 * 0.95
            Else
                THigh = T2
                TLow = T1
            End If

            For Each PL In PressureLevels
                ' P and Q1 are reloaded before each flash because FlashComThermo takes temperature
                ' and pressure ByRef and writes the flashed values back into them.
                P = CIntlSafeDbl(PL.Value)
                Q1 = TLow
                RetVal = FlashComThermo(ThermoObject, fMole, "PT", Q1, P, X1, HE, Nothing, Err, Units, MolWt)
                ' A quality of exactly 0 or 1 at an end does not count as two-phase here; only the
                ' difference test below can still set iPhase to 2 in that case.
                If X1 > 0 And X1 < 1 Then iPhase = 2
                P = CIntlSafeDbl(PL.Value)
                Q1 = THigh
                RetVal = FlashComThermo(ThermoObject, fMole, "PT", Q1, P, X2, HE, Nothing, Err, Units, MolWt)
                If X2 > 0 And X2 < 1 Then iPhase = 2
                'For the final check, see if the qualities at both ends of the range differ
                If Math.Abs(X1 - X2) > 0.000001 Then iPhase = 2
            Next
        End If
        'Always return true since points with zero and 100% quality exist and should be treated
        'the same way as intermediate state points
        Return True
    End Function


    ''' <summary>
    ''' Runs one flash on the engine and returns a status: -1 on success, 4 when an active phase is
    ''' neither liquid nor vapour, 5 when active phase fractions miss 1 by more than 0.001 (5 wins
    ''' if both), 6, 7 or 8 when a bubble, dew or near-saturation check fails, and 101 when any
    ''' exception is thrown. Temperature, Pressure and Quality are overwritten with the flashed
    ''' state; Enthalpy is read only for PH flashes. Property points are added only after the phase
    ''' checks pass and only when a collection is passed.
    ''' </summary>
    Private Function FlashComThermo( _
                       ByRef ThermoObject As Object, _
                       ByRef fMole() As Double, _
                       ByRef sFlashType As String, _
                       ByRef Temperature As Object, _
                       ByRef Pressure As Object, _
                       ByRef Quality As Object, _
                       ByRef Enthalpy As Object, _
                       ByRef colProperties As PropertyPoints, _
                       ByRef sErr As String, _
                       ByRef Units As BrisaFen.UnitSystem, _
                       ByRef mMolWeight As Object) As Short

        Dim bOK As Boolean
        Dim I As Short
        Dim PhaseCollection As ThContainersLib.COTHPhaseCollection
        Dim gasPhase As ThContainersLib.COTHPhase = New ThContainersLib.COTHPhaseClass
        Dim RealArray As ThUtilityLib.COTHRealArray = New ThUtilityLib.COTHRealArrayClass
        Dim RetVal As Short
        Dim sFlashSinglePhase As String
        RetVal = 0
        sFlashSinglePhase = ""
        Try
            ' The compound count from CCD sets the composition length, so fMole must hold at least
            ' that many entries; fMole(0) to fMole(n-1) are copied in order.
            Dim compoundCollection As ThContainersLib.COTHCompoundCollection = ThermoObject.CCD
            PhaseCollection = ThermoObject.ActivePhaseColl
            ' Although named gasPhase, this is the overall phase of the collection; the flash
            ' specification is set on it and the flashed state is read back from it.
            gasPhase = PhaseCollection.LocatePhase(ThContainersLib.tagPhaseTypeEnum.ePHTOverall)
            Dim PM As ThPropertyManagerLib.COTHPropertyManager = ThermoObject.PM
            Dim m_PER As ThPropertyManagerLib.COTHPropertyEnumerationRegistry = ThermoObject.PER

            Dim nCompounds As Short = compoundCollection.NumberOfCompounds
            RealArray.Size = nCompounds
            For I = 0 To nCompounds - 1
                RealArray.IthValue(I) = fMole(I)
            Next I

            ' The composition goes both onto the overall phase and into the feed, and the overall
            ' phase is reset, before the flash specification below is set.
            gasPhase.MolarComposition = RealArray
            PhaseCollection.PutFeedComposition(RealArray, ThContainersLib.tagFluidTypeEnum.ePHTProduct)
            PhaseCollection.ResetCollection(ThContainersLib.tagPhaseTypeEnum.ePHTOverall)

            Dim fm As ThFlashManagerLib.COTHFlashManager = ThermoObject.FM

            bOK = True
            Dim PP As PropertyPoint = New PropertyPoint()

            gasPhase.ResetProperties(ThContainersLib.tagPropertyResetConstantsEnum.eResetAll)
            Select Case UCase(sFlashType)
                'Reset the phase properties in case this was used for a previous calculation
                Case "TP", "PT"
                    gasPhase.Temperature = Temperature
                    gasPhase.Pressure = Pressure
                Case "PH", "HP"
                    gasPhase.Enthalpy = Enthalpy
                    gasPhase.Pressure = Pressure
                ' For a quality flash the target quality also picks a label, used as the key of
                ' the stored point, and triggers a check after the flash: 0 gives BubblePoint, 1
                ' gives DewPoint, 0.05 gives NearBubblePoint, 0.95 gives NearDewPoint, while 0.5
                ' gets no label and no check.
                Case "PX", "XP"
                    gasPhase.PhaseFraction = Quality
                    gasPhase.Pressure = Pressure
                    If Quality = 0 Then
                        sFlashSinglePhase = "BubblePoint"
                    ElseIf Quality = 1 Then
                        sFlashSinglePhase = "DewPoint"
                    ElseIf Quality < 0.1 Then
                        sFlashSinglePhase = "NearBubblePoint"
                    ElseIf Quality > 0.9 Then
                        sFlashSinglePhase = "NearDewPoint"
                    End If
                Case Else
                    ' An unknown type only warns; the flash below still runs with nothing but the
                    ' composition set.
                    MsgBox(sFlashType & " - Invalid flash type - contact Support", MsgBoxStyle.Critical, sTitle)
            End Select

            fm.Flash(PhaseCollection)

            ' For a PX flash the engine computes the temperature, so this write-back is how
            ' FlashRange receives TBubble and TDew.
            Temperature = gasPhase.Temperature
            Pressure = gasPhase.Pressure
            Quality = gasPhase.PhaseFraction
            Dim q1 As Object
            Dim q2 As Object
            'Check for special case of bubble point etc.
            If sFlashSinglePhase = "BubblePoint" Or sFlashSinglePhase = "DewPoint" Or sFlashSinglePhase = "NearBubblePoint" Or sFlashSinglePhase = "NearDewPoint" Then
                'Need to make sure that the quality is in the expected range
                'One way is to check this at temperatures of 1 degree lower and one degree higher
                gasPhase.ResetProperties(ThContainersLib.tagPropertyResetConstantsEnum.eResetAll)
                ' Checks the label by flashing 1 degree either side of the found temperature. For
                ' a bubble point at 350 the quality must be 0 or less at 349 and above 0 at 351,
                ' else status 6; a dew point needs below 1 at T-1 and 1 or more at T+1, else 7; a
                ' near point needs its target quality bracketed by the two, else 8. A failed check
                ' leaves without storing a point.
                gasPhase.Temperature = Temperature - 1
                gasPhase.Pressure = Pressure
                fm.Flash(PhaseCollection)
                q1 = gasPhase.PhaseFraction
                gasPhase.ResetProperties(ThContainersLib.tagPropertyResetConstantsEnum.eResetAll)
                gasPhase.Temperature = Temperature + 1
                gasPhase.Pressure = Pressure
                fm.Flash(PhaseCollection)
                q2 = gasPhase.PhaseFraction
                'Check
                If sFlashSinglePhase = "BubblePoint" Then
                    If q1 > 0 Or q2 <= 0 Then
                        RetVal = 6
                        GoTo DoEpilog
                    End If
                ElseIf sFlashSinglePhase = "DewPoint" Then
                    If q1 >= 1 Or q2 < 1 Then
                        RetVal = 7
                        GoTo DoEpilog
                    End If
                Else
                    If q1 > Quality Or q2 < Quality Then
                        RetVal = 8
                        GoTo DoEpilog
                    End If
                End If
                ' The check flashes overwrote the phase state, so the original pressure-quality
                ' flash is repeated before phases are counted and properties evaluated.
                gasPhase.ResetProperties(ThContainersLib.tagPropertyResetConstantsEnum.eResetAll)
                gasPhase.Pressure = Pressure
                gasPhase.PhaseFraction = Quality
                fm.Flash(PhaseCollection)
            End If

            Dim eqPhase As ThContainersLib.COTHPhase
            eqPhase = New ThContainersLib.COTHPhaseClass
            Dim MaxNoEquilibriumPhases As Integer
            ' Counts and sums only active equilibrium phases. Fractions of 0.6 and 0.399 sum to
            ' 0.999 and pass, since the difference must exceed 0.001; 0.6 and 0.398 give status 5.
            MaxNoEquilibriumPhases = PhaseCollection.MaximumNumberOfEquilibriumPhases
            Dim nLiquidPhases As Short
            Dim nOtherPhases As Short
            Dim PhaseStatus As Integer
            Dim TotalPhaseFraction As Double
            Dim PhaseFraction As Double
            nLiquidPhases = 0
            nOtherPhases = 0
            TotalPhaseFraction = 0.0
            For I = 0 To MaxNoEquilibriumPhases - 1
                eqPhase = PhaseCollection.GetEquilibriumPhase(I)
                PhaseStatus = eqPhase.PhaseStatus
                If PhaseStatus = ThContainersLib.tagPhaseStatusEnum.ePHSActive Then
                    If eqPhase.PhaseType = ThContainersLib.tagPhaseTypeEnum.ePHTLiquid Then
                        nLiquidPhases = nLiquidPhases + 1
                    End If
                    If eqPhase.PhaseType <> ThContainersLib.tagPhaseTypeEnum.ePHTLiquid And eqPhase.PhaseType <> ThContainersLib.tagPhaseTypeEnum.ePHTVapor Then
                        nOtherPhases = nOtherPhases + 1
                    End If
                    PhaseFraction = eqPhase.PhaseFraction
                    TotalPhaseFraction = TotalPhaseFraction + PhaseFraction
                End If
            Next
            If nOtherPhases > 0 Or Math.Abs(TotalPhaseFraction - 1.0#) > 0.001 Then
                Dim sMsg As String
                sMsg = "Problem(s) with flash calculation"
                If nOtherPhases > 0 Then
                    sMsg = sMsg & vbCrLf & vbCrLf & "Phase types other than liquid or vapour identified as active."
                    ' sErr receives a short reason; when both problems occur, the phase-fraction
                    ' text and status 5 replace the earlier ones.
                    sErr = " - Phase types other than liquid or vapour present."
                    RetVal = 4
                End If
                If Math.Abs(TotalPhaseFraction - 1.0#) > 0.001 Then
                    sMsg = sMsg & vbCrLf & vbCrLf & "Phase fractions do not add up to 1."
                    sErr = " - Phase fractions do not add up to 1."
                    RetVal = 5
                End If
                GoTo DoEpilog
            End If
            ' With a label, a point is added only if none is stored under that label yet, so a
            ' repeated bubble or dew flash does not add a second one; an unlabelled flash adds a
            ' new point each time. bOK is already True from above, so properties are evaluated
            ' whenever a collection is given.
            If Not colProperties Is Nothing Then
                If Len(sFlashSinglePhase) > 0 Then
                    If colProperties(sFlashSinglePhase) Is Nothing Then
                        PP = colProperties.Add(sFlashSinglePhase)
                        If PP Is Nothing = False Then
                            bOK = True
                        End If
                    End If
                Else
                    'New point
                    PP = colProperties.Add(sFlashSinglePhase)
                    If PP Is Nothing = False Then
                        bOK = True
                    End If
                End If
                If bOK Then
                    PP = EvaluateProperties(PP, PhaseCollection, gasPhase, m_PER, PM, Units, mMolWeight)
                End If
            End If
            ' Conversion runs even when no collection was passed, on the unstored point. If
            ' EvaluateProperties failed and returned Nothing, this call throws and the Catch turns
            ' the status into 101.
            PP = ConvertPropertyFromZenrevikToInternalUnits(PP, Units)
            RetVal = -1
        Catch ex As Exception
            RetVal = 101
        End Try
' Early exits jump here with their status, skipping property storage and conversion.
DoEpilog:
        FlashComThermo = RetVal
    End Function
    ''' <summary>
    ''' Turns component compositions into normalised mass and mole fractions plus the stream
    ''' molecular weight. m_bMolarBasis = 2 reads compositions as moles, any other value as mass.
    ''' With mass compositions 16 and 18 and weights 16 and 18, each gives 1 mole, so mole fractions
    ''' are 0.5 and 0.5, mass fractions 16/34 and 18/34, and the stream weight 0.5*16 + 0.5*18 = 17.
    ''' A component of weight 0 contributes nothing.
    ''' </summary>
    Public Sub GetMoleFractions(ByRef m_bMolarBasis As Short, _
                                ByRef ssSelectedComponents As Components, ByRef NoOfComps As Short, _
                                ByRef fMass() As Double, ByRef fMole() As Double, ByRef fMolecularWeight() As Double, _
                                ByRef fStreamMolecularWeight As Double)
        Dim I As Short
        ' ReDim drops earlier contents and sizes each array 0 to NoOfComps, one slot more than the
        ' components; the extra last slot stays 0.
        ReDim fMass(0 To NoOfComps)
        ReDim fMole(0 To NoOfComps)
        ReDim fMolecularWeight(0 To NoOfComps)
        Dim fMaT As Double
        Dim fMoT As Double
        Dim fComposition As Double
        fMaT = 0
        fMoT = 0
        For I = 0 To NoOfComps - 1
            fComposition = ssSelectedComponents(I).Composition
            fMolecularWeight(I) = ssSelectedComponents(I).ComponentMW
            If fMolecularWeight(I) = 0 Then
                fMass(I) = 0
                fMole(I) = 0
            ElseIf m_bMolarBasis = 2 Then
                fMass(I) = fComposition * fMolecularWeight(I)
                fMole(I) = fComposition
            Else
                fMass(I) = fComposition
                fMole(I) = fComposition / fMolecularWeight(I)
            End If
            fMaT = fMaT + fMass(I)
            fMoT = fMoT + fMole(I)
        Next
        fStreamMolecularWeight = 0
        ' When either total is zero or negative the arrays keep their unnormalised values and the
        ' stream weight stays 0.
        If fMaT <= 0 Or fMoT <= 0 Then Exit Sub
        For I = 0 To NoOfComps - 1
            fMass(I) = fMass(I) / fMaT
            fMole(I) = fMole(I) / fMoT
            fStreamMolecularWeight = fStreamMolecularWeight + fMole(I) * fMolecularWeight(I)
        Next

    End Sub

    ''' <summary>
    ''' Fills a property point from the flashed phase collection: temperature, overall specific
    ''' enthalpy, and per-phase enthalpy, weight, density, specific heat, viscosity, conductivity
    ''' and surface tension for vapour and up to two liquids, plus compositions and mass-based phase
    ''' fractions. The property manager evaluates each property on each active equilibrium phase
    ''' before it is read. Values other than temperature stay in the engine unit set until
    ''' ConvertPropertyFromZenrevikToInternalUnits runs. On any exception the point is marked
    ''' incomplete and Nothing is returned.
    ''' </summary>
    Private Function EvaluateProperties(ByRef objProperty As PropertyPoint, _
                                 ByRef mPhaseC As ThContainersLib.COTHPhaseCollection, _
                                 ByRef mPhase As ThContainersLib.COTHPhase, _
                                 ByRef mPER As ThPropertyManagerLib.COTHPropertyEnumerationRegistry, _
                                 ByRef PM As ThPropertyManagerLib.COTHPropertyManager, _
                                 ByRef m_Units As BrisaFen.UnitSystem, _
                                 ByRef mMolWeight As Object) As PropertyPoint

        Dim dMolecularWeight As Double
        Dim lEnthalpyId As Integer
        Dim lMolVolId As Integer
        Dim eoProperty As ThPropertyManagerLib.IThermoProperty
        Dim ePhaseContainer As ThContainersLib.IEnumeratedPropertyContainer
        Dim nLiqPh As Integer
        Dim lMoWei As Integer
        Dim phases(-1) As ThContainersLib.COTHPhase
        Dim lSurfTensionId As Integer
        Dim phaseMolWt As Double
        Dim lThermCondId As Integer, lCpId As Integer
        Dim lViscosityId As Integer
        Dim pProperty As PropertyPoint
        Dim nVapEq As Short
        Dim nLiqEq As Short
        Dim dFrac As Double
        Try
            pProperty = objProperty
            pProperty.IsPropertiesComplete = True
            ' Property IDs are looked up by name in the registry on every call.
            lMoWei = mPER.GetPropertyIDByName("MolecularWeight")
            lMolVolId = mPER.GetPropertyIDByName("MolarVolume")
            lCpId = mPER.GetPropertyIDByName("Cp")
            lViscosityId = mPER.GetPropertyIDByName("Viscosity")
            lThermCondId = mPER.GetPropertyIDByName("ThermalConductivity")
            lSurfTensionId = mPER.GetPropertyIDByName("SurfaceTension")
            lEnthalpyId = mPER.GetPropertyIDByName("Enthalpy")

            ePhaseContainer = mPhase
            ' Overall molecular weight, used after the first pass to turn the mole-weighted molar
            ' enthalpy into a per-mass value.
            dMolecularWeight = ePhaseContainer.GetPropertyValue(mPER.GetPropertyIDByName("MolecularWeight"))

            With pProperty
                ' Temperature is converted here because the later unit conversion leaves
                ' temperature alone.
                .Temperature = m_Units.ConvertToInternal(mPhase.Temperature, UnitSystem.eUnitMeasure.eumTemperature, UnitSystem.eUnitSet.eusZenrevikSI)
                'Calculate quality
                Dim dSpVol As Double
                dSpVol = 0.0#
                .Quality = mPhase.PhaseFraction
                Dim numPhases As Short
                numPhases = mPhaseC.MaximumNumberOfEquilibriumPhases()
                Dim dVapourFlow As Double, dLiquidFlow As Double, dLiquid2Flow As Double
                dVapourFlow = 0
                dLiquidFlow = 0
                dLiquid2Flow = 0

                Dim comp1 As Object
                Dim comp2 As Object
                Dim liq1phases As Short
                Dim liq2phases As Short
                Dim vapphases As Short

                ' The point's existing composition arrays are filled in place and written back, so
                ' they must already be at least as long as the compound count.
                comp1 = .CompLiquidMassFraction
                comp2 = .CompLiquid2MassFraction
                liq1phases = 0
                liq2phases = 0
                vapphases = 0
                Dim iIndex As Short
                Dim compVap As Object
                ' First pass: each active equilibrium slot is classed as liquid, which fills the
                ' first or second liquid slot, or as anything else, which fills the vapour slot.
                ' Inactive slots are skipped.
                For nVapEq = 0 To numPhases - 1
                    Dim ePhaseTypeS As Object
                    ReDim Preserve phases(nVapEq)
                    eoProperty = PM
                    phases(nVapEq) = mPhaseC.GetEquilibriumPhase(nVapEq)
                    ePhaseTypeS = phases(nVapEq).PhaseType
                    If phases(nVapEq).PhaseStatus = ThContainersLib.tagPhaseStatusEnum.ePHSActive Then
                        ePhaseContainer = phases(nVapEq)
                        eoProperty.EvaluatePhaseProperty(lMolVolId, phases(nVapEq))
                        eoProperty.EvaluatePhaseProperty(lViscosityId, phases(nVapEq))
                        eoProperty.EvaluatePhaseProperty(lThermCondId, phases(nVapEq))
                        If ePhaseTypeS = ThContainersLib.tagPhaseTypeEnum.ePHTLiquid Then
                            eoProperty.EvaluatePhaseProperty(lSurfTensionId, phases(nVapEq))
                        End If
                        eoProperty.EvaluatePhaseProperty(lCpId, phases(nVapEq))
                        eoProperty.EvaluatePhaseProperty(lEnthalpyId, phases(nVapEq))
                        ' Sums molar enthalpy times phase fraction; after the loop this is divided
                        ' by the overall weight. Phases at -2000 and -1000 with fractions 0.4 and
                        ' 0.6 give -1400, and an overall weight of 20 gives -70 per unit mass.
                        pProperty.SpecificEnthalpy = pProperty.SpecificEnthalpy + phases(nVapEq).Enthalpy * phases(nVapEq).PhaseFraction
                        'Properties must be converted from Zenrevik to internal units before assignment
                        ePhaseContainer = phases(nVapEq)
                        ' The phase molecular weight is the divisor that turns the molar values
                        ' below into per-mass values.
                        phaseMolWt = ePhaseContainer.GetPropertyValue(lMoWei)
                        ' Chooses the liquid slot through mMolWeight, which is ByRef and shared
                        ' across flashes. A liquid goes to the first slot while mMolWeight is 0 or
                        ' more than 5% away from its own weight; otherwise it goes to the second
                        ' slot, which re-records mMolWeight. With mMolWeight 18, a liquid of
                        ' weight 18.5 lies within 17.1 to 18.9 and fills the second slot, while
                        ' one of weight 100 fills the first. The second liquid met in one flash
                        ' sets mMolWeight if it was still 0.
                        If ePhaseTypeS = ThContainersLib.tagPhaseTypeEnum.ePHTLiquid Then
                            liq1phases = liq1phases + 1
                            If liq1phases = 2 Then
                                If mMolWeight = 0 Then
                                    mMolWeight = phaseMolWt
                                End If
                            End If
                            If mMolWeight = 0 Or mMolWeight < 0.95 * phaseMolWt Or mMolWeight > 1.05 * phaseMolWt Then
                                .LiquidPhaseEnthalpy = phases(nVapEq).Enthalpy / phaseMolWt
                                .LiquidPhaseMolecularWeight = phaseMolWt
                                ' Density is molecular weight over molar volume: 18 over 0.018
                                ' gives 1000. Cp is divided by molecular weight in the same way.
                                ' Viscosity, conductivity and surface tension pass through
                                ' unscaled, and a missing value comes back as Nothing.
                                .LiquidDensity = GetProperty(lMolVolId, ePhaseContainer, PropertyType.Density, phaseMolWt)
                                .LiquidSpecificHeat = GetProperty(lCpId, ePhaseContainer, PropertyType.SpecificHeat, phaseMolWt)
                                .LiquidViscosity = GetProperty(lViscosityId, ePhaseContainer, , 0)
                                .LiquidThermalConductivity = GetProperty(lThermCondId, ePhaseContainer, PropertyType.Other, 0.0#)
                                .SurfaceTension = GetProperty(lSurfTensionId, ePhaseContainer)
                                dFrac = phases(nVapEq).PhaseFraction
                                Dim liquid As Double
                                ' Phase fraction times phase weight gives a mass-proportional
                                ' amount; the amounts are normalised after the loop, so the stored
                                ' fractions are by mass.
                                liquid = dFrac * phaseMolWt
                                'Initialise composition array the first time with the number of compounds
                                'read back from the hysys composition array then refill it each time
                                If liq1phases = 1 Then
                                    If phases(nVapEq).NumberOfCompounds > nLiqPh Then
                                        nLiqPh = phases(nVapEq).NumberOfCompounds
                                    End If

                                End If


                                dLiquidFlow = dLiquidFlow + liquid
                                For iIndex = 0 To phases(nVapEq).NumberOfCompounds - 1
                                    ' The molar composition of the phase is what is stored in this
                                    ' field.
                                    comp1(iIndex) = phases(nVapEq).MolarComposition.IthValue(iIndex)
                                Next iIndex
                                .CompLiquidMassFraction = comp1
                            Else
                                mMolWeight = phaseMolWt
                                .LiquidPhase2Enthalpy = phases(nVapEq).Enthalpy / phaseMolWt
                                .LiquidPhase2MolecularWeight = phaseMolWt
                                .Liquid2Density = GetProperty(lMolVolId, ePhaseContainer, PropertyType.Density, phaseMolWt)
                                .Liquid2SpecificHeat = GetProperty(lCpId, ePhaseContainer, PropertyType.SpecificHeat, phaseMolWt)
                                .Liquid2Viscosity = GetProperty(lViscosityId, ePhaseContainer, , 0)
                                .Liquid2ThermalConductivity = GetProperty(lThermCondId, ePhaseContainer, PropertyType.Other, 0.0#)
                                .Liquid2SurfaceTension = GetProperty(lSurfTensionId, ePhaseContainer)
                                dFrac = phases(nVapEq).PhaseFraction
                                Dim liquid2 As Double
                                liquid2 = dFrac * phaseMolWt
                                'Initialise composition array the first time with the number of compounds
                                'read back from the hysys composition array then refill it each time
                                If liq2phases = 1 Then
                                    nLiqPh = phases(nVapEq).NumberOfCompounds
                                Else
                                    If phases(nVapEq).NumberOfCompounds > nLiqPh Then
                                        nLiqPh = phases(nVapEq).NumberOfCompounds
                                    End If
                                End If

                                dLiquid2Flow = dLiquid2Flow + liquid2
                                For iIndex = 0 To phases(nVapEq).NumberOfCompounds - 1
                                    comp2(iIndex) = phases(nVapEq).MolarComposition.IthValue(iIndex)
                                Next iIndex
                                .CompLiquid2MassFraction = comp2
                            End If
                        Else
                            ' Any active phase that is not liquid lands in the vapour slot;
                            ' FlashComThermo has already stopped before this call when another
                            ' phase type was active.
                            .VapourPhaseEnthalpy = phases(nVapEq).Enthalpy / phaseMolWt
                            .VapourPhaseMolecularWeight = phaseMolWt
                            .VapourDensity = GetProperty(lMolVolId, ePhaseContainer, PropertyType.Density, phaseMolWt)
                            .VapourSpecificHeat = GetProperty(lCpId, ePhaseContainer, PropertyType.SpecificHeat, phaseMolWt)
                            .VapourViscosity = GetProperty(lViscosityId, ePhaseContainer, , 0)
                            .VapourThermalConductivity = GetProperty(lThermCondId, ePhaseContainer, PropertyType.Other, 0.0#)
                            dVapourFlow = phases(nVapEq).PhaseFraction * phaseMolWt

                            compVap = .CompVaporMassFraction
                            For iIndex = 0 To phases(nVapEq).NumberOfCompounds - 1
                                compVap(iIndex) = phases(nVapEq).MolarComposition.IthValue(iIndex)
                            Next
                            .CompVaporMassFraction = compVap
                        End If
                    Else
                        'Phase exists physically but is not active. Therefore liquid flow not relevant here
                    End If
                Next
                .SpecificEnthalpy = .SpecificEnthalpy / dMolecularWeight
                ' Worked case: vapour fraction 0.5 at weight 20 gives 10 and liquid 0.5 at weight
                ' 100 gives 50, so Quality = 10/60, about 0.167, and LiquidPhaseFraction about
                ' 0.833. If no active phase contributes, 0/0 yields NaN.
                .Quality = dVapourFlow / (dLiquidFlow + dVapourFlow + dLiquid2Flow)
                .Liquid2PhaseFraction = dLiquid2Flow / (dLiquidFlow + dVapourFlow + dLiquid2Flow)
                .LiquidPhaseFraction = dLiquidFlow / (dLiquidFlow + dVapourFlow + dLiquid2Flow)
                'Now repeat but this time consider the liquid phase(s)
                'Need to set upper limits of primary sums to accommodate two liquid phases
                Dim liquid1pointphases As Short
                liquid1pointphases = 0
                ' Second pass over the same slots re-evaluates the active phases and assigns
                ' liquid fractions by order met: the first liquid gets LiquidPhaseFraction and
                ' later liquids Liquid2PhaseFraction, from the totals of the first pass.
                For nLiqEq = 0 To numPhases - 1
                    Dim ePhaseTypeS As Object
                    ReDim Preserve phases(nLiqEq)
                    eoProperty = PM
                    phases(nLiqEq) = mPhaseC.GetEquilibriumPhase(nLiqEq)
                    ePhaseTypeS = phases(nLiqEq).PhaseType
                    If phases(nLiqEq).PhaseStatus = ThContainersLib.tagPhaseStatusEnum.ePHSActive Then
                        ePhaseContainer = phases(nLiqEq)
                        eoProperty.EvaluatePhaseProperty(lMolVolId, phases(nLiqEq))
                        eoProperty.EvaluatePhaseProperty(lViscosityId, phases(nLiqEq))
                        eoProperty.EvaluatePhaseProperty(lThermCondId, phases(nLiqEq))
                        If ePhaseTypeS = ThContainersLib.tagPhaseTypeEnum.ePHTLiquid Then
                            eoProperty.EvaluatePhaseProperty(lSurfTensionId, phases(nLiqEq))
                        End If
                        eoProperty.EvaluatePhaseProperty(lCpId, phases(nLiqEq))
                        eoProperty.EvaluatePhaseProperty(lEnthalpyId, phases(nLiqEq))
                        'Properties must be converted from Zenrevik to internal units before assignment
                        ePhaseContainer = phases(nLiqEq)
                        phaseMolWt = ePhaseContainer.GetPropertyValue(lMoWei)
                        If ePhaseTypeS = ThContainersLib.tagPhaseTypeEnum.ePHTLiquid Then
                            liquid1pointphases = liquid1pointphases + 1
                            If liquid1pointphases = 1 Then
                                pProperty.LiquidPhaseFraction = dLiquidFlow / (dLiquidFlow + dVapourFlow + dLiquid2Flow)
                            Else
                                pProperty.Liquid2PhaseFraction = dLiquid2Flow / (dLiquidFlow + dVapourFlow + dLiquid2Flow)
                            End If
                        End If
                    Else
                        'Phase exists physically but is not active. Therefore liquid flow not relevant here
                    End If
                Next
            End With
            EvaluateProperties = pProperty
            pProperty = Nothing
        Catch ex As Exception
            ' Failure marks the point incomplete and FlashComThermo receives Nothing.
            pProperty.IsPropertiesComplete = False
            EvaluateProperties = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Converts densities, specific heats, viscosities, conductivities, surface tensions and
    ''' enthalpies from the ZenrevikSI unit set to internal units on the same point object, which is
    ''' also returned. Temperature, molecular weights, fractions and compositions are not touched
    ''' here.
    ''' </summary>
    Private Function ConvertPropertyFromZenrevikToInternalUnits(ByRef objPropPoint As PropertyPoint, _
                                                         ByRef m_Units As BrisaFen.UnitSystem) As PropertyPoint
        Dim pProperty As PropertyPoint
        pProperty = objPropPoint
        With pProperty
            .LiquidDensity = m_Units.ConvertToInternal(objPropPoint.LiquidDensity, UnitSystem.eUnitMeasure.eumDensity, UnitSystem.eUnitSet.eusZenrevikSI)
            .Liquid2Density = m_Units.ConvertToInternal(objPropPoint.Liquid2Density, UnitSystem.eUnitMeasure.eumDensity, UnitSystem.eUnitSet.eusZenrevikSI)

            .LiquidSpecificHeat = m_Units.ConvertToInternal(objPropPoint.LiquidSpecificHeat, UnitSystem.eUnitMeasure.eumSpecificHeat, UnitSystem.eUnitSet.eusZenrevikSI)
            .Liquid2SpecificHeat = m_Units.ConvertToInternal(objPropPoint.Liquid2SpecificHeat, UnitSystem.eUnitMeasure.eumSpecificHeat, UnitSystem.eUnitSet.eusZenrevikSI)

            .LiquidViscosity = m_Units.ConvertToInternal(objPropPoint.LiquidViscosity, UnitSystem.eUnitMeasure.eumViscosity, UnitSystem.eUnitSet.eusZenrevikSI)
            .Liquid2Viscosity = m_Units.ConvertToInternal(objPropPoint.Liquid2Viscosity, UnitSystem.eUnitMeasure.eumViscosity, UnitSystem.eUnitSet.eusZenrevikSI)

            .LiquidThermalConductivity = m_Units.ConvertToInternal(objPropPoint.LiquidThermalConductivity, UnitSystem.eUnitMeasure.eumThermalConductivity, UnitSystem.eUnitSet.eusZenrevikSI)
            .Liquid2ThermalConductivity = m_Units.ConvertToInternal(objPropPoint.Liquid2ThermalConductivity, UnitSystem.eUnitMeasure.eumThermalConductivity, UnitSystem.eUnitSet.eusZenrevikSI)

            .SurfaceTension = m_Units.ConvertToInternal(objPropPoint.SurfaceTension, UnitSystem.eUnitMeasure.eumSurfaceTension, UnitSystem.eUnitSet.eusZenrevikSI)
            .Liquid2SurfaceTension = m_Units.ConvertToInternal(objPropPoint.Liquid2SurfaceTension, UnitSystem.eUnitMeasure.eumSurfaceTension, UnitSystem.eUnitSet.eusZenrevikSI)

            .SpecificEnthalpy = m_Units.ConvertToInternal(objPropPoint.SpecificEnthalpy, UnitSystem.eUnitMeasure.eumEnthalpy, UnitSystem.eUnitSet.eusZenrevikSI)
            .LiquidPhaseEnthalpy = m_Units.ConvertToInternal(objPropPoint.LiquidPhaseEnthalpy, UnitSystem.eUnitMeasure.eumEnthalpy, UnitSystem.eUnitSet.eusZenrevikSI)
            .LiquidPhase2Enthalpy = m_Units.ConvertToInternal(objPropPoint.LiquidPhase2Enthalpy, UnitSystem.eUnitMeasure.eumEnthalpy, UnitSystem.eUnitSet.eusZenrevikSI)
            .VapourPhaseEnthalpy = m_Units.ConvertToInternal(objPropPoint.VapourPhaseEnthalpy, UnitSystem.eUnitMeasure.eumEnthalpy, UnitSystem.eUnitSet.eusZenrevikSI)

            .VapourDensity = m_Units.ConvertToInternal(objPropPoint.VapourDensity, UnitSystem.eUnitMeasure.eumDensity, UnitSystem.eUnitSet.eusZenrevikSI)
            .VapourSpecificHeat = m_Units.ConvertToInternal(objPropPoint.VapourSpecificHeat, UnitSystem.eUnitMeasure.eumSpecificHeat, UnitSystem.eUnitSet.eusZenrevikSI)
            .VapourViscosity = m_Units.ConvertToInternal(objPropPoint.VapourViscosity, UnitSystem.eUnitMeasure.eumViscosity, UnitSystem.eUnitSet.eusZenrevikSI)
            .VapourThermalConductivity = m_Units.ConvertToInternal(objPropPoint.VapourThermalConductivity, UnitSystem.eUnitMeasure.eumThermalConductivity, UnitSystem.eUnitSet.eusZenrevikSI)

        End With
        ConvertPropertyFromZenrevikToInternalUnits = pProperty
        pProperty = Nothing
    End Function
    ''' <summary>
    ''' Reads a raw value and maps both the FEMPTY marker and any reading within 1e-6 of zero to
    ''' FEMPTY, so an exactly zero property is treated as missing.
    ''' </summary>
    Private Function GetProp(ByRef iProp As Integer, ByRef pEnumPropCtr As ThContainersLib.IEnumeratedPropertyContainer) As Double
        Dim fValue As Double
        fValue = pEnumPropCtr.GetPropertyValue(iProp)
        If Math.Abs(fValue - FEMPTY) < 1E-06 Then
            GetProp = FEMPTY
        ElseIf Math.Abs(fValue) < 0.000001 Then
            GetProp = FEMPTY
        Else
            GetProp = fValue
        End If

    End Function

    ''' <summary>
    ''' Selects how GetProperty scales a raw molar value by molecular weight.
    ''' </summary>
    Private Enum PropertyType
        SpecificHeat = 0
        Density = 1
        Other = 2
    End Enum
    ''' <summary>
    ''' Returns Nothing for a missing value, MolWt over the value for Density, the value over MolWt
    ''' for SpecificHeat, and the raw value otherwise. A molar Cp of 75.4 with MolWt 18 gives about
    ''' 4.19. The Object return type is what lets Nothing mark a missing property.
    ''' </summary>
    Private Function GetProperty(ByRef iProp As Integer, ByRef pEnumPropCtr As ThContainersLib.IEnumeratedPropertyContainer, _
                            Optional ByRef propType As PropertyType = PropertyType.Other, Optional ByRef MolWt As Double = 0.0#) As Object
        Dim fValue As Double
        fValue = GetProp(iProp, pEnumPropCtr)
        If Math.Abs(fValue - FEMPTY) < 0.000001 Then
            GetProperty = Nothing
        ElseIf propType = PropertyType.Density Then
            GetProperty = MolWt / fValue
        ElseIf propType = PropertyType.SpecificHeat Then
            GetProperty = fValue / MolWt
        Else
            GetProperty = fValue
        End If
    End Function

    ''' <summary>
    ''' Builds the sorted property table for one pressure level between T1 and T2, the first and
    ''' last entries of colDefinedTemperatures. Both bounds are flashed first; for a two-phase range
    ''' the bubble and dew points are found with quality flashes, a phase case in nStorePhase is
    ''' chosen from the end qualities, and interior points follow that case. cmAutomatic spreads
    ''' nPoints itself; other calculation types use the caller's temperatures. ThermoObject, fMole
    ''' and MolWt are handed to every flash.
    ''' </summary>
    Public Function FlashRange(ByVal nPoints As Short, ByRef CalculationType As ATVCTMethods.eCalculationMethod, _
                        ByRef ThermoObject As Object, _
                        ByRef fMole() As Double, _
                        ByRef PressureLevel As PressureLevel, _
                        ByRef colDefinedTemperatures As List(Of Double), _
                        ByRef iPhase As Short, _
                        ByRef Units As BrisaFen.UnitSystem) As PropertyPoints

        'Produce properties in a normal sequence of temperature decrease
        'Start with the maximum boundary temperature then produce properties for the range at
        'user defined pressure level
        Dim PP As PropertyPoint
        Dim P As Double
        Dim T As Double
        Dim T1 As Double
        Dim T2 As Double
        Dim T0 As Double
        Dim Q As Double
        'Maximum number of points must be 24
        Dim nMaxPoints As Short

        Dim RetVal As Short
        Dim QStart As Double
        Dim QEnd As Double
        Dim H As Double
        Dim TBubble As Double
        Dim TDew As Double
        Dim HBubble As Double
        Dim HDew As Double
        Dim bLowNotFound As Boolean
        Dim bDewPointNotFound As Boolean
        Dim bBubbleOrDewPointNotFound As Boolean
        Dim nStorePhase As Short

        Dim sErr As String

        Dim colProperties As PropertyPoints
        colProperties = New PropertyPoints
        PP = New PropertyPoint
        Dim MolWt As Object
        ' Working copy, so the Remove calls below do not alter the caller's list.
        Dim definedTemps As List(Of Double) = New List(Of Double)
        For Each T In colDefinedTemperatures
            definedTemps.Add(T)
        Next
        ' The list must hold at least one value; with one value both bounds are the same.
        T1 = definedTemps.Item(0)
        T2 = definedTemps(definedTemps.Count - 1)
        ' MolWt starts at 0 so EvaluateProperties makes a fresh liquid-slot choice for this range.
        MolWt = 0.0#
        Dim sMsg As String
        sMsg = " " & Units.getUnitString(UnitSystem.eUnitSet.eusZenrevikSI, UnitSystem.eUnitMeasure.eumAbsolutePressure)
        Dim strTC1 As String
        strTC1 = " " & Units.getUnitString(UnitSystem.eUnitSet.eusCurrentDisplayUnits, UnitSystem.eUnitMeasure.eumTemperature)
        'Find out what's happening at the important temperatures
        'First bound
        P = CIntlSafeDbl(PressureLevel.Value)
        ' P is reloaded and T0 used as scratch before every flash because FlashComThermo writes
        ' flashed values back into both; T1 and T2 stay intact.
        T0 = T1
        ' The bound is stored as an unlabelled point and its quality lands in QStart.
        RetVal = FlashComThermo(ThermoObject, fMole, "PT", T0, P, QStart, H, colProperties, sErr, Units, MolWt)
        Select Case RetVal
            Case -1
            Case Else
                ' Any failed bound flash sets bLowNotFound, which later sends the user mode down
                ' the plain PT path.
                bLowNotFound = True
        End Select
        'Second bound
        P = CIntlSafeDbl(PressureLevel.Value)
        T0 = T2
        RetVal = FlashComThermo(ThermoObject, fMole, "PT", T0, P, QEnd, H, colProperties, sErr, Units, MolWt)
        Select Case RetVal
            Case -1
            Case Else
                bLowNotFound = True
        End Select

        If CalculationType = ATVCTMethods.eCalculationMethod.cmAutomatic Then
            Dim iInclude As Object = Nothing
            ' With iInclude Nothing the list includes both bounds. For T1 = 300, T2 = 400 and
            ' nPoints 5 it is 300, 325.15, 350.15, 375.15, 400, the interior values snapped by
            ' TRound.
            definedTemps = SetDefinedConditions(T1, T2, nPoints, iInclude)
        End If

        ' Single-phase ranges, and user ranges with a failed bound, get plain PT flashes only; the
        ' bounds are removed first since they are already stored.
        If iPhase = 1 Or (CalculationType = ATVCTMethods.eCalculationMethod.cmUser And bLowNotFound) Then
            'No X defined points so just use pressure and temperature
            definedTemps.Remove(T2)
            definedTemps.Remove(T1)
            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
        Else
            ' --------------------------------------------------------------------------------
            ' Need to ensure that the phase is really present i.e. the quality is between 0 and 1
            ' Need to widen the range a bit to account for cases where quality is zero already at 
            ' the lowest temperature or is one at the highest temperature
            ' Use 0.01% and step back to take improved surface tension into account
            ' --------------------------------------------------------------------------------
            Dim Low As Single
            Dim High As Single
            ' Classifies the end qualities with 1e-4 tolerances: 1 means both ends strictly
            ' two-phase, 2 start at 0 and end at 1, 3 start at 0 and end two-phase, 4 start
            ' two-phase and end at 1, 5 both 0, 6 both 1. The tests are disjoint; any other
            ' pairing, such as start at 1 and end at 0, leaves nStorePhase at 0.
            Low = 0.0001
            High = 0.9999
            If QStart > Low And QStart < High Then
                If QEnd > Low And QEnd < High Then
                    'Neither end has zero or 100% 
                    nStorePhase = 1
                End If
            End If
            If Math.Abs(QStart) < 0.0001 Then
                If Math.Abs(QEnd - 1) < 0.0001 Then
                    'Bubble point at start of range (highest temperature)
                    '--------------------------------------------------------------------
                    'If initial temperature is at bubble point then special calculation
                    nStorePhase = 2
                End If
            End If
            If Math.Abs(QStart) < 0.0001 Then
                If QEnd > Low And QEnd < High Then
                    'Bubble point at start of range (highest temperature)
                    '-------------------------------------------------------------------
                    'If initial temperature is at bubble point then special calculation
                    nStorePhase = 3
                End If
            End If
            If QStart > Low And QStart < High Then
                If Math.Abs(QEnd - 1) < 0.0001 Then
                    'Dew point at end of range (lowest temperature)
                    '--------------------------------------------------------------------
                    'If final temperature is at dew point then special calculation
                    nStorePhase = 4
                End If
            End If
            If Math.Abs(QStart) < 0.0001 Then
                If Math.Abs(QEnd) < 0.0001 Then
                    'Liquid in this range only
                    '--------------------------------------------------------------------
                    nStorePhase = 5
                End If
            End If
            If Math.Abs(QStart - 1) < 0.0001 Then
                If Math.Abs(QEnd - 1) < 0.0001 Then
                    'Vapour in this range only
                    '--------------------------------------------------------------------
                    nStorePhase = 6
                End If
            End If
            P = CIntlSafeDbl(PressureLevel.Value)
            Q = 0 'Bubble point
            ' Quality 0 asks the engine for the bubble point; TBubble receives its temperature and
            ' the point is stored under the BubblePoint label. One more than 30 below T1 is
            ' dropped: with T1 = 300 and TBubble = 260 the last point is removed.
            RetVal = FlashComThermo(ThermoObject, fMole, "PX", TBubble, P, Q, H, colProperties, sErr, Units, MolWt)
            Select Case RetVal
                Case -1
                    If T1 - 30 > TBubble Then
                        'Bubble point is more than 30 K below start of range - must calculate in separate range
                        'Remove from current collection
                        colProperties.Remove(colProperties.Count - 1)
                    Else
                        colProperties(colProperties.Count - 1).IsBubblePoint = True
                        'Store enthalpy
                        HBubble = colProperties(colProperties.Count - 1).SpecificEnthalpy
                    End If
                Case Else
                    ' A failed bubble flash is retried only when one end quality is exactly 0 and
                    ' the other is positive.
                    If (QStart = 0 And QEnd > 0) Or (QEnd = 0 And QStart > 0) Then
                        bBubbleOrDewPointNotFound = True
                    End If
            End Select

            ' The retry at quality 0.001 is stored as a NearBubblePoint, then marked as the bubble
            ' point with quality 0 and its enthalpy set to the liquid phase enthalpy.
            If bBubbleOrDewPointNotFound Then
                'Add easy to test condition for not capturing rest of range near bubble point
                bBubbleOrDewPointNotFound = False
                'Check if the bubble point was identified
                If colProperties.Count > 0 Then
                    If colProperties(colProperties.Count - 1).IsBubblePoint Then 'Bubble point captured
                        colProperties.Remove(colProperties.Count - 1)
                    End If
                End If
                P = CIntlSafeDbl(PressureLevel.Value)
                Q = 0.001 'Not quite bubble point 
                RetVal = FlashComThermo(ThermoObject, fMole, "PX", TBubble, P, Q, H, colProperties, sErr, Units, MolWt)
                Select Case RetVal
                    Case -1
                        If T1 - 30 > TBubble Then
                            'Bubble point is more than 30 K below start of range - must calculate in separate range
                            'Remove from current collection
                            colProperties.Remove(colProperties.Count - 1)
                        Else
                            colProperties(colProperties.Count - 1).IsBubblePoint = True
                            colProperties(colProperties.Count - 1).Quality = 0.0#
                            colProperties(colProperties.Count - 1).SpecificEnthalpy = colProperties(colProperties.Count - 1).LiquidPhaseEnthalpy
                            'Store enthalpy
                            HBubble = colProperties(colProperties.Count - 1).SpecificEnthalpy
                        End If
                    Case Else
                        bBubbleOrDewPointNotFound = True
                End Select
            End If
            P = CIntlSafeDbl(PressureLevel.Value)
            Q = 1 'Dew point
            ' Quality 1 gives the dew point; one more than 30 above T2 is dropped, so T2 = 400
            ' with TDew = 435 removes it.
            RetVal = FlashComThermo(ThermoObject, fMole, "PX", TDew, P, Q, H, colProperties, sErr, Units, MolWt)
            Select Case RetVal
                Case -1
                    If TDew > T2 + 30 Then
                        'Dew point is more than 30 K above end of range - must calculate in separate range
                        'Remove from current collection
                        colProperties.Remove(colProperties.Count - 1)
                    Else
                        colProperties(colProperties.Count - 1).IsDewPoint = True
                        'Store enthalpy
                        HDew = colProperties(colProperties.Count - 1).SpecificEnthalpy
                    End If
                Case Else
                    bDewPointNotFound = True
            End Select
            ' When both saturation points were found, ones within 0.1 of each other and within 100
            ' internal enthalpy units are treated as coinciding, and up to two saturation points
            ' are dropped from the end of the collection. If TBubble lies within 10 below T1 or
            ' T2, PT points 0.5 either side are added as extra points: with T1 = 380 and TBubble =
            ' 373.1 they fall at 372.6 and 373.6. Otherwise nStorePhase becomes 7.
            If bBubbleOrDewPointNotFound Or bDewPointNotFound Then
                'No check 
            Else
                'Possible clash of liquid and dewpoints 
                If Math.Abs(TDew - TBubble) < 0.1 And Math.Abs(HDew - HBubble) < 100 Then
                    'Many cases where hysys hangs in primary check for consistency below dew point
                    If colProperties(colProperties.Count - 1).IsDewPoint Or colProperties(colProperties.Count - 1).IsBubblePoint Then 'Bubble point or dewpoint captured
                        'Dew point region isn't fully captured
                        'Remove; try again with more appropriate wider range of pressures
                        colProperties.Remove(colProperties.Count - 1)
                    End If
                    If colProperties(colProperties.Count - 1).IsDewPoint Or colProperties(colProperties.Count - 1).IsBubblePoint Then 'Bubble point or dewpoint captured
                        'Dew point region isn't fully captured
                        'Remove; try again with more appropriate wider range of pressures
                        colProperties.Remove(colProperties.Count - 1)
                    End If

                    'Only do these cases if the bubble point is within 10 degrees below either end of the range
                    If (T1 > TBubble And (Math.Abs(T1 - TBubble) < 10)) Or (T2 > TBubble And (Math.Abs(TBubble - T2) < 10)) Then
                        P = CIntlSafeDbl(PressureLevel.Value)
                        T0 = TBubble - 0.5
                        If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                            colProperties(colProperties.Count - 1).IsExtraPoint = True
                        End If
                        P = CIntlSafeDbl(PressureLevel.Value)
                        T0 = TBubble + 0.5
                        If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                            colProperties(colProperties.Count - 1).IsExtraPoint = True
                        End If
                    Else
                        'Dewpoint calculation is beyond start of range
                        nStorePhase = 7
                    End If
                End If
                ' Points at index 0 and 1 are compared with the saturation temperatures within
                ' 0.01 and removed on a match, so a saturation state is not held twice. Index 1 is
                ' tested before index 0 so removing one does not shift the other.
                If colProperties.Count > 1 Then
                    If Math.Abs(TDew - colProperties(1).Temperature) < 0.01 Or Math.Abs(TBubble - colProperties(1).Temperature) < 0.01 Then
                        'The above calculation may yield the dew point temperature value result
                        'in these cases perform the rest of the calculation including this point
                        colProperties.Remove(1)
                    End If
                End If
                If Math.Abs(TDew - colProperties(0).Temperature) < 0.01 Or Math.Abs(TBubble - colProperties(0).Temperature) < 0.01 Then
                    colProperties.Remove(0)
                End If
            End If
        End If
        ' Sorts by rising temperature, ties by rising quality; later steps, such as the interval
        ' search in FlashXmethod, rely on this order.
        PutPointsInOrder(colProperties)


        Select Case CalculationType
            Case ATVCTMethods.eCalculationMethod.cmAutomatic
                ' ----------------------------------------------------------
                'Set variable range flag for this case and dew and bubblepoints are not found
                ' ----------------------------------------------------------
                Dim Delt_T As Double
                Dim dRat As Double
                Dim deltPointTemps As Double
                Dim iPts As Short
                Dim i1 As Short
                Dim i2 As Short
                Dim nptsAdd As Short


                ' Works out i1, the points placed inside the two-phase span by FlashXmethod, and
                ' i2, the single-phase points. Cases whose needed saturation point was not found,
                ' and case 7, skip this and go straight to placement, where they use PT flashes
                ' only.
                If Not ((bBubbleOrDewPointNotFound Or bDewPointNotFound) And (nStorePhase = 2)) Then
                    If bBubbleOrDewPointNotFound And (nStorePhase = 3) Then
                        'Special calculation in one phase region (high and low temperature)
                        GoTo EndSel
                    End If
                    If bDewPointNotFound And (nStorePhase = 4) Then
                        'Special calculation in one phase region (high and low temperature)
                        GoTo EndSel
                    End If
                    If nStorePhase = 7 Then
                        'Special calculation in one phase region (high and low temperature)
                        GoTo EndSel
                    End If
                    Delt_T = T2 - T1
                    ' nPoints is capped at 23 for cases 3 and 4 and at 21 for cases 5 and 6. Case
                    ' 1 spans the full range, so dRat is 1 and iPts is nPoints - 2.
                    nMaxPoints = 24
                    Select Case nStorePhase
                        Case 1
                            deltPointTemps = Delt_T
                        Case 2
                            deltPointTemps = TDew - TBubble
                        Case 3
                            deltPointTemps = T2 - TBubble
                            If nPoints > nMaxPoints - 1 Then nPoints = nMaxPoints - 1
                        Case 4
                            deltPointTemps = TDew - T1
                            If nPoints > nMaxPoints - 1 Then nPoints = nMaxPoints - 1
                        Case 5, 6
                            'For the case of the liquid only or vapour only portion, special methods of
                            'finding bubble and dew points are needed. Otherwise, greater number of more probing
                            'tests will be needed
                            If nPoints > nMaxPoints - 3 Then nPoints = nMaxPoints - 3
                    End Select
                    'Automatic distribution
                    dRat = Math.Abs(deltPointTemps / Delt_T)
                    'Dependence on the amount of the temperature range within the 2-phase regime
                    Dim phasePower As Double
                    phasePower = 1 / 4
                    ' The quarter power gives the two-phase span more than its share. With nPoints
                    ' 12, T1 = 300, T2 = 400, TBubble = 330 and TDew = 350 in case 2, dRat is 0.2,
                    ' 0.2^0.25 is about 0.669, 10 * 0.669 = 6.69, so iPts = 7; then i1 = 7 and i2
                    ' = 12 - 2 - 7 = 3.
                    iPts = Int(0.5 + ((nPoints - 2) * (dRat ^ phasePower)))
                    ' A span under 0.01 gets no two-phase points, one under 0.5 takes iPts as it
                    ' is, and a wider one gets at least 1.
                    If Math.Abs(TDew - TBubble) < 0.01 Then
                        'Bubble point
                        i1 = 0
                    ElseIf Math.Abs(TDew - TBubble) < 0.5 Then
                        'Narrow two-phase temperature range
                        i1 = iPts
                    Else
                        i1 = MaxVal(1, iPts)
                    End If
                    i2 = MaxVal(0, nPoints - 2 - i1)
                End If
EndSel:
                Select Case nStorePhase

                    Case 1
                        'Two phases throughout range
                        definedTemps = SetDefinedConditions(T1, T2, nPoints, 0)
                        FlashXmethod(i1, ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                    Case 2
                        If bBubbleOrDewPointNotFound Or bDewPointNotFound Then
                            'One phase throughout range except near bubble or dew point. No X defined conditions. Use pressure, T
                            definedTemps = SetDefinedConditions(T1, T2, nPoints, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        Else
                            'Two phases. Use X defined conditions
                            nptsAdd = Int(0.49 + (((T2 - TDew) * i2) / ((T2 - TDew) + (TBubble - T1))))
                            definedTemps = SetDefinedConditions(T1, TBubble, i2 - nptsAdd - 1, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                            definedTemps = SetDefinedConditions(TBubble, TDew, 2)
                            FlashXmethod(i1, ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                            definedTemps = SetDefinedConditions(TDew, T2, nptsAdd - 1, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        End If
                        If bBubbleOrDewPointNotFound Then bLowNotFound = True
                        If bDewPointNotFound Then bLowNotFound = True
                    Case 3
                        If bBubbleOrDewPointNotFound Then
                            'Liquid and partly 2 phase (no X defined conditions)
                            bLowNotFound = True
                            definedTemps = SetDefinedConditions(T1, T2, nPoints, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        Else
                            definedTemps = SetDefinedConditions(T1, TBubble, i2 - 1, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                            definedTemps = SetDefinedConditions(TBubble, T2, 2)
                            FlashXmethod(i1, ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        End If
                    Case 4
                        If bDewPointNotFound Then
                            ' Vapour at top part of range and part 2 phases (Use T defined conditions)
                            bLowNotFound = True
                            definedTemps = SetDefinedConditions(T1, T2, nPoints, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        Else
                            definedTemps = SetDefinedConditions(T1, TDew, 2)
                            FlashXmethod(i1, ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                            definedTemps = SetDefinedConditions(TDew, T2, i2 - 1, 0)
                            FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        End If
                    ' Liquid-only range: nPoints - 2 interior points, then one extra PT point
                    ' toward the two-phase region when both saturation points were found, at the
                    ' lower of TBubble + 10 and their midpoint; TBubble = 420 and TDew = 440 give
                    ' 430.
                    Case 5
                        'Liquid only throughout range
                        definedTemps = SetDefinedConditions(T1, T2, nPoints - 2, 0)
                        FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        If Not bBubbleOrDewPointNotFound Then
                            T = TBubble + 10
                            If Not bDewPointNotFound Then
                                T = MinVal(T, (TDew + TBubble) / 2)
                                P = CIntlSafeDbl(PressureLevel.Value)
                                T0 = T
                                If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                                    colProperties(colProperties.Count - 1).IsExtraPoint = True
                                End If
                            End If
                        End If
                    ' Vapour-only mirror of case 5: the extra point sits at the higher of TDew -
                    ' 10 and the saturation midpoint.
                    Case 6
                        'Vapour only throughout range
                        definedTemps = SetDefinedConditions(T1, T2, nPoints - 2, 0)
                        FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                        If Not bDewPointNotFound Then
                            T = TDew - 10
                            If Not bBubbleOrDewPointNotFound Then
                                T = MaxVal(T, (TDew + TBubble) / 2)
                                P = CIntlSafeDbl(PressureLevel.Value)
                                T0 = T
                                If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                                    colProperties(colProperties.Count - 1).IsExtraPoint = True
                                End If
                            End If
                        End If
                    ' Case 7 flashes the list built from nPoints at the start of the automatic
                    ' path.
                    Case 7
                        'Liquid and 2-phase (Use T defined conditions)
                        'Assume that dewpoint cannot be found
                        FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                End Select

            Case Else
                '-----------------------------------------------------------------------------------
                'Manual case
                'Produce properties in a normal sequence of temperature decrease
                'Start with the maximum boundary temperature then produce properties for the range at
                'user defined pressure level
                'Specified range 
                'User only phase (liquid or vapour), can specify a reasonable fixed range different
                'the range measured in Hysys. TEMPERATURE 1 and Temperature 2 or temperature 1
                '1 and equal temperatures are ignored. All slightly high temperature rounded numbers
                'starting with degrees Kelvin are attempted. These will be used instead
                'so that 500 would give 500, 400, 300, 200 for instance.
                'Define case where two phases are present

                If iPhase <> 1 Then
                    ' User mode flashes the caller's interior temperatures, then, when both
                    ' saturation points are known but lie outside the range, adds one PT point
                    ' toward them: above T2 at the lower of TBubble + 10 and the midpoint, below
                    ' T1 at the higher of TDew - 10 and the midpoint.
                    definedTemps.Remove(T2)
                    definedTemps.Remove(T1)
                    FlashTmethod(ThermoObject, fMole, P, definedTemps, colProperties, Units, MolWt)
                    If Not bBubbleOrDewPointNotFound And Not bDewPointNotFound Then
                        If TBubble > T2 Then
                            T = TBubble + 10
                            T = MinVal(T, (TDew + TBubble) / 2)
                            P = CIntlSafeDbl(PressureLevel.Value)
                            T0 = T
                            If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                                colProperties(colProperties.Count - 1).IsExtraPoint = True
                            End If
                        ElseIf TDew < T1 Then
                            T = TDew - 10
                            T = MaxVal(T, (TDew + TBubble) / 2)
                            P = CIntlSafeDbl(PressureLevel.Value)
                            T0 = T
                            If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                                colProperties(colProperties.Count - 1).IsExtraPoint = True
                            End If
                        End If
                    End If
                    ' If exactly two stored points hold both liquid and vapour, a PT point is
                    ' added midway between them; points at 350 and 360 give 355.
                    Dim colPointTemps As List(Of Object) = New List(Of Object)()
                    For Each collItem As KeyValuePair(Of String, PropertyPoint) In colProperties
                        PP = collItem.Value
                        If PP.HasLiquid And PP.HasVapour Then
                            colPointTemps.Add(PP.Temperature)
                        End If
                    Next
                    If colPointTemps.Count = 2 Then
                        T = (colPointTemps.Item(0) + colPointTemps.Item(1)) / 2
                        P = CIntlSafeDbl(PressureLevel.Value)
                        T0 = T
                        If FlashPT(P, T0, ThermoObject, fMole, colProperties, Units, MolWt) Then
                            colProperties(colProperties.Count - 1).IsExtraPoint = True
                        End If
                        'Add extra point midway in 2-phase range except one phase at start and end if appropriate
                    End If
                End If

        End Select

        'Have to sort again
        PutPointsInOrder(colProperties)

        Dim bOK As Boolean
        Dim errMsg As String
        bOK = CheckPointsForConsistency(colProperties, errMsg)
        If Not bOK Then
            bLowNotFound = True
        End If
        FlashRange = colProperties
    End Function
    ''' <summary>
    ''' Rebuilds the collection in rising temperature, ties broken by rising quality, with a 0.001
    ''' tolerance. It finds the lowest point, then repeatedly scans for the smallest point strictly
    ''' after the last one placed, so the work grows with the square of the count. Each point is
    ''' copied into a fresh PropertyPoint added with an empty label. Points equal in both
    ''' temperature and quality are not strictly after one another, so only one survives: two points
    ''' at 350 with quality 0.4 become one.
    ''' </summary>
    Private Sub PutPointsInOrder(ByRef colProperties As PropertyPoints)
        Dim propertyPointItem As KeyValuePair(Of String, PropertyPoint)
        Dim PP As PropertyPoint
        Dim newColProperties As PropertyPoints = New PropertyPoints
        Dim nextProperty As PropertyPoint = Nothing
        Dim prevProperty As PropertyPoint = New PropertyPoint
        Dim tempProperty As PropertyPoint
        ' The first point seeds the minimum search, so the collection must not be empty.
        PropCopy(colProperties(0), prevProperty)
        For Each propertyPointItem In colProperties
            PP = propertyPointItem.Value
            If PP.Temperature < prevProperty.Temperature Then
                PropCopy(PP, prevProperty)
            ElseIf Math.Abs(PP.Temperature - prevProperty.Temperature) < 0.001 Then
                If PP.Quality < prevProperty.Quality Then
                    PropCopy(PP, prevProperty)
                End If
            End If
        Next
        ' The lowest point found above is placed first; each later one must come strictly after
        ' the one before.
        tempProperty = newColProperties.Add("")
        PropCopy(prevProperty, tempProperty)
        While True
            For Each propertyPointItem In colProperties
                PP = propertyPointItem.Value
                If (PP.Temperature > prevProperty.Temperature) Or _
                    (Math.Abs(PP.Temperature - prevProperty.Temperature) < 0.001 And PP.Quality > prevProperty.Quality) Then
                    If nextProperty Is Nothing Then
                        nextProperty = New PropertyPoint
                        PropCopy(PP, nextProperty)
                    Else
                        If PP.Temperature < nextProperty.Temperature Or _
                            Math.Abs(PP.Temperature - nextProperty.Temperature) < 0.001 And PP.Quality < nextProperty.Quality Then
                            PropCopy(PP, nextProperty)
                        End If
                    End If
                End If
            Next
            If nextProperty Is Nothing Then
                Exit While
            Else
                'Add this property to collection
                tempProperty = newColProperties.Add("")
                PropCopy(nextProperty, tempProperty)
                prevProperty = nextProperty
                nextProperty = Nothing
            End If
        End While
        ' The ByRef argument now refers to the rebuilt collection of copies.
        colProperties = newColProperties
    End Sub

    ''' <summary>
    ''' Copies every field of the source point onto the destination one by one; a Nothing source
    ''' leaves the destination unchanged.
    ''' </summary>
    Private Sub PropCopy(ByRef objS As PropertyPoint, _
                         ByRef objD As PropertyPoint)
        If objS Is Nothing Then Exit Sub
        objD.Temperature = objS.Temperature
        objD.LiquidDensity = objS.LiquidDensity
        objD.LiquidSpecificHeat = objS.LiquidSpecificHeat
        objD.LiquidViscosity = objS.LiquidViscosity
        objD.LiquidThermalConductivity = objS.LiquidThermalConductivity
        objD.SurfaceTension = objS.SurfaceTension
        objD.SpecificEnthalpy = objS.SpecificEnthalpy
        objD.Quality = objS.Quality
        objD.LiquidPhaseEnthalpy = objS.LiquidPhaseEnthalpy
        objD.VapourPhaseEnthalpy = objS.VapourPhaseEnthalpy
        objD.LiquidPhaseMolecularWeight = objS.LiquidPhaseMolecularWeight
        objD.VapourPhaseMolecularWeight = objS.VapourPhaseMolecularWeight
        objD.VapourDensity = objS.VapourDensity
        objD.VapourSpecificHeat = objS.VapourSpecificHeat
        objD.VapourViscosity = objS.VapourViscosity
        objD.VapourThermalConductivity = objS.VapourThermalConductivity
        objD.IsPropertiesComplete = objS.IsPropertiesComplete
        objD.IsValid = objS.IsValid
        objD.IsDewPoint = objS.IsDewPoint
        objD.IsBubblePoint = objS.IsBubblePoint
        objD.IsExtraPoint = objS.IsExtraPoint
        objD.Liquid2Density = objS.Liquid2Density
        objD.Liquid2SpecificHeat = objS.Liquid2SpecificHeat
        objD.Liquid2Viscosity = objS.Liquid2Viscosity
        objD.Liquid2ThermalConductivity = objS.Liquid2ThermalConductivity
        objD.Liquid2SurfaceTension = objS.Liquid2SurfaceTension
        objD.LiquidPhase2Enthalpy = objS.LiquidPhase2Enthalpy
        objD.LiquidPhase2MolecularWeight = objS.LiquidPhase2MolecularWeight
        objD.LiquidPhaseFraction = objS.LiquidPhaseFraction
        objD.Liquid2PhaseFraction = objS.Liquid2PhaseFraction
        objD.HasLiquid = objS.HasLiquid
        objD.HasVapour = objS.HasVapour
        objD.HasSecondLiquidPhase = objS.HasSecondLiquidPhase
        objD.CompLiquidMassFraction = objS.CompLiquidMassFraction
        objD.CompLiquid2MassFraction = objS.CompLiquid2MassFraction
        objD.CompVaporMassFraction = objS.CompVaporMassFraction
    End Sub


    ''' <summary>
    ''' PT-flashes each listed temperature at pressure P; each successful flash adds an unlabelled
    ''' point, and failed ones are skipped without stopping the loop.
    ''' </summary>
    Private Function FlashTmethod(ByRef ThermoObject As Object, _
                                ByRef fMole() As Double, _
                                ByRef P As Double, _
                                ByRef definedTemperatures As List(Of Double), _
                                 ByRef colProperties As PropertyPoints, _
                                 ByRef Units As BrisaFen.UnitSystem, _
                                 ByRef mMolWeight As Object)
        'Every point must be checked for dew and bubble points, since pressure is constant
        Dim T As Double
        Dim T1 As Object
        Dim HV1 As Double
        Dim HL1 As Double
        Dim RetVal As Short
        Dim bBubbleOrDewPointNotFound As Boolean
        Dim sMsg As String
        sMsg = " " & Units.getUnitString(UnitSystem.eUnitSet.eusCurrentDisplayUnits, UnitSystem.eUnitMeasure.eumTemperature)
        Dim sErr As String
        For Each T1 In definedTemperatures
            ' The value is copied into T because FlashComThermo writes the flashed temperature
            ' back into its ByRef argument; P is ByRef too and receives the flashed pressure after
            ' each call.
            T = T1
            RetVal = FlashComThermo( _
                    ThermoObject:=ThermoObject, _
                    fMole:=fMole, _
                    sFlashType:="PT", _
                    Temperature:=T, _
                    Pressure:=P, _
                    Quality:=HV1, _
                    Enthalpy:=HL1, _
                    colProperties:=colProperties, _
                    sErr:=sErr, _
                    Units:=Units, _
                    mMolWeight:=mMolWeight)
            Select Case RetVal
                Case -1
                Case Else
                    bBubbleOrDewPointNotFound = True
            End Select
        Next
    End Function
    ''' <summary>
    ''' Places nPointsToAdd points between the first and last entries of the list, taken as the
    ''' two-phase bounds. About half go at even spacing through FlashTmethod, and each remaining one
    ''' bisects the neighbouring pair inside the bounds with the largest quality jump. The list
    ''' argument is ByRef and is replaced by the evenly spaced list.
    ''' </summary>
    Private Function FlashXmethod( _
                        ByRef nPointsToAdd As Short, _
                        ByRef ThermoObject As Object, _
                        ByRef fMole() As Double, _
                        ByRef P As Double, _
                        ByRef definedTemperatures As List(Of Double), _
                         ByRef colProperties As PropertyPoints, _
                         ByRef Units As BrisaFen.UnitSystem, _
                         ByRef mMolWeight As Object)
        'In method number 1, start with 2 phases and check temperatures on either side
        Dim sMsg As String
        sMsg = " " & Units.getUnitString(UnitSystem.eUnitSet.eusCurrentDisplayUnits, UnitSystem.eUnitMeasure.eumTemperature)
        Dim T1 As Double
        Dim T2 As Double
        Dim T0 As Double
        Dim nAddedFirst As Short
        Dim ndex As Short
        Dim nAddedLast As Short
        Dim HL1 As Double
        Dim HV1 As Double
        Dim sErr As String
        Dim bBubbleOrDewPointNotFound As Boolean
        Dim RetVal As Short
        Dim nPointsMax As Short
        Dim I As Short
        Dim pctDiff As Double
        ' nPointsToAdd / 2 is a Double converted to Short with round-half-to-even: 7 points give 4
        ' first and 3 last, 5 give 2 and 3, and 1 gives 0 and 1 since MinVal picks nPointsToAdd -
        ' 1.
        nAddedFirst = MinVal(nPointsToAdd / 2, nPointsToAdd - 1)
        nAddedLast = nPointsToAdd - nAddedFirst
        If nPointsToAdd = 0 Then Exit Function
        T1 = definedTemperatures(0)
        T2 = definedTemperatures(definedTemperatures.Count - 1)
        ' With bounds 330 and 350 and 4 first points the interior values are 334, 338, 342 and
        ' 346, snapped by TRound to 334.15, 338.15, 342.15 and 346.15.
        definedTemperatures = SetDefinedConditions(T1, T2, nAddedFirst, 0)
        FlashTmethod(ThermoObject, fMole, P, definedTemperatures, colProperties, Units, mMolWeight)
        ' Sorting before the interval search makes neighbouring indexes mean neighbouring
        ' temperatures.
        PutPointsInOrder(colProperties)
        For ndex = 1 To nAddedLast
            'Calculate but see where the greatest quality change is with different temperatures
            pctDiff = 0.0#
            nPointsMax = -1
            ' Only pairs inside the bounds, with 0.001 tolerance, are compared, and a jump must
            ' exceed the best so far, starting from 0. Points at 330 (quality 0), 340 (0.2) and
            ' 350 (1) pick the 340 to 350 pair and add 345. With no pair showing any quality
            ' change the loop stops early.
            For I = 0 To colProperties.Count - 2
                If colProperties(I).Temperature > T1 - 0.001 And colProperties(I + 1).Temperature < T2 + 0.001 Then
                    If Math.Abs(colProperties(I + 1).Quality - colProperties(I).Quality) > pctDiff Then
                        'Add point in the middle of this difference
                        pctDiff = Math.Abs(colProperties(I + 1).Quality - colProperties(I).Quality)
                        nPointsMax = I
                    End If
                End If
            Next
            If nPointsMax > -1 Then
                T0 = 0.5 * (colProperties(nPointsMax + 1).Temperature + colProperties(nPointsMax).Temperature)
                RetVal = FlashComThermo( _
                        ThermoObject:=ThermoObject, _
                        fMole:=fMole, _
                        sFlashType:="PT", _
                        Temperature:=T0, _
                        Pressure:=P, _
                        Quality:=HV1, _
                        Enthalpy:=HL1, _
                        colProperties:=colProperties, _
                        sErr:=sErr, _
                        Units:=Units, _
                        mMolWeight:=mMolWeight)
                Select Case RetVal
                    Case -1
                    Case Else
                        bBubbleOrDewPointNotFound = True
                End Select
            Else
                Exit For
            End If
            ' Re-sorting places the new point between its neighbours for the next search.
            PutPointsInOrder(colProperties)
        Next
    End Function

    ''' <summary>
    ''' PT-flashes one point and returns True only for status -1; callers then mark the last stored
    ''' point as extra. T and P are ByRef and receive the flashed values, which is why callers
    ''' reload P first.
    ''' </summary>
    Private Function FlashPT( _
                    ByRef P As Double, _
                    ByRef T As Double, _
                    ByRef ThermoObject As Object, _
                    ByRef fMole() As Double, _
                     ByRef colProperties As PropertyPoints, _
                     ByRef Units As BrisaFen.UnitSystem, _
                     ByRef mMolWeight As Object) As Boolean

        Dim RetVal As Short
        Dim HL1 As Double
        Dim HV1 As Double
        Dim sErr As String
        Dim sMsg As String
        sMsg = " " & Units.getUnitString(UnitSystem.eUnitSet.eusCurrentDisplayUnits, UnitSystem.eUnitMeasure.eumTemperature)
        RetVal = FlashComThermo( _
                    ThermoObject:=ThermoObject, _
                    fMole:=fMole, _
                    sFlashType:="PT", _
                    Temperature:=T, _
                    Pressure:=P, _
                    Quality:=HV1, _
                    Enthalpy:=HL1, _
                    colProperties:=colProperties, _
                    sErr:=sErr, _
                    Units:=Units, _
                    mMolWeight:=mMolWeight)
        Select Case RetVal
            Case -1
            Case Else
                Return False
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Builds a temperature list from T1 to T2 in four modes chosen by iInclude, where Nothing
    ''' means -1. Mode 0 gives nPoints interior points spaced (T2 - T1)/(nPoints + 1) with neither
    ''' bound; mode 1 starts exactly at T1 and stops one step short of T2; mode 2 ends exactly at T2
    ''' and starts one step above T1; any other value spans both bounds exactly with spacing (T2 -
    ''' T1)/(nPoints - 1). Interior values pass through TRound. Mode 0 with nPoints 0 or less
    ''' returns an empty list.
    ''' </summary>
    Private Function SetDefinedConditions( _
                        ByRef T1 As Double, _
                        ByRef T2 As Double, _
                        ByRef nPoints As Short, _
                        Optional ByRef iInclude As Object = Nothing) As List(Of Double)

        Dim I As Short
        Dim N As Short
        Dim T As List(Of Double) = New List(Of Double)() 'Private set temperatures

        If IsNothing(iInclude) Then iInclude = -1
        Select Case iInclude
            Case 0 'Include bounding defined temperatures
                N = nPoints + 2
                For I = 2 To N - 1
                    Dim tempUserDefinedTemperature As Double
                    tempUserDefinedTemperature = T1 + (((I - 1) * (T2 - T1)) / (N - 1))
                    tempUserDefinedTemperature = TRound(tempUserDefinedTemperature, T1, T2, nPoints)
                    T.Add(tempUserDefinedTemperature)
                Next
            ' Mode 1 with T1 = 300, T2 = 400 and nPoints 4 gives 300, then 325, 350 and 375 before
            ' snapping.
            Case 1 'Include highest pressure level temperatures
                N = nPoints + 1
                For I = 1 To N - 1
                    Dim tempUserDefinedTemperature As Double
                    tempUserDefinedTemperature = T1 + (((I - 1) * (T2 - T1)) / (N - 1))
                    If I > 1 Then
                        tempUserDefinedTemperature = TRound(tempUserDefinedTemperature, T1, T2, nPoints)
                    End If
                    T.Add(tempUserDefinedTemperature)
                Next
            Case 2 'Include only lowest pressure level temperatures
                N = nPoints + 1
                For I = 2 To N
                    Dim tempUserDefinedTemperature As Double
                    tempUserDefinedTemperature = T1 + (((I - 1) * (T2 - T1)) / (N - 1))
                    If I < N Then
                        tempUserDefinedTemperature = TRound(tempUserDefinedTemperature, T1, T2, nPoints)
                    End If
                    T.Add(tempUserDefinedTemperature)
                Next
            Case Else
                N = nPoints
                For I = 1 To N
                    Dim tempUserDefinedTemperature As Double
                    tempUserDefinedTemperature = T1 + (((I - 1) * (T2 - T1)) / (N - 1))
                    If I > 1 And I < N Then
                        tempUserDefinedTemperature = TRound(tempUserDefinedTemperature, T1, T2, nPoints)
                    End If
                    T.Add(tempUserDefinedTemperature)
                Next
        End Select
        SetDefinedConditions = T
    End Function

    ''' <summary>
    ''' Compares with late binding and returns the larger as Double; on a tie b is returned.
    ''' </summary>
    Public Function MaxVal(ByRef a As Object, ByRef b As Object) As Double
        If a > b Then
            Return a
        Else
            Return b
        End If
    End Function

    ''' <summary>
    ''' Smaller of a and b, then of that and c when c is supplied; a missing c leaves the two-way
    ''' result.
    ''' </summary>
    Public Function MinVal(ByRef a As Object, ByRef b As Object, Optional ByRef c As Object = Nothing) As Double
        If a > b Then
            MinVal = b
        Else
            MinVal = a
        End If
        If IsNothing(c) Then
        Else
            If c < MinVal Then MinVal = c
        End If
    End Function

    ''' <summary>
    ''' Snaps a temperature to a grid offset by 0.15, with the step chosen from the spacing (dUpper
    ''' - dLower)/(nPoints + 1): over 5 gives step 1, over 2 gives 0.5, over 1 gives 0.2, over 0.5
    ''' gives 0.1, and anything smaller returns the value unchanged. With step 0.2, 341.03 becomes
    ''' 0.15 + 0.2 * Int(1704.9) = 340.95.
    ''' </summary>
    Private Function TRound(ByRef dTemperature As Double, _
                            ByRef dLower As Double, ByRef dUpper As Double, _
                                ByRef nPoints As Short) As Double
        Dim deltT As Double
        Dim facT As Double
        deltT = (dUpper - dLower) / (nPoints + 1)
        If deltT > 5 Then
            facT = 1
        ElseIf deltT > 2 Then
            facT = 0.5
        ElseIf deltT > 1 Then
            facT = 0.2
        ElseIf deltT > 0.5 Then
            facT = 0.1
        Else
            Return dTemperature
        End If
        TRound = 0.15 + (facT * Int(0.5 + (dTemperature - 0.15) / facT))
    End Function
    ''' <summary>
    ''' Walks the points in collection order and returns False when any specific enthalpy,
    ''' temperature or quality is lower than at the previous point, or when an exception occurs.
    ''' Enthalpies 100, 150, 140 fail at the third point. The walk stops once both an enthalpy drop
    ''' and a quality drop have been seen, and errMsg carries text lines built from the messages
    ''' found.
    ''' </summary>
    Private Function CheckPointsForConsistency(ByRef myPoints As PropertyPoints, ByRef errMsg As String) As Boolean
        errMsg = ""
        Dim ok As Boolean
        ok = True
        Dim collItem As KeyValuePair(Of String, PropertyPoint)
        Dim hvtemp1 As Double
        Dim t1 As Double
        Dim qty1 As Double
        Dim I As Short
        Dim errMsg1 As String
        Dim errMsg2 As String
        Dim errMsg3 As String
        Try
            If myPoints.Count > 0 Then
                hvtemp1 = myPoints(0).SpecificEnthalpy
                t1 = myPoints(0).Temperature
                qty1 = myPoints(0).Quality
                I = 0
                For Each collItem In myPoints
                    I = I + 1
                    If I > 1 Then
                        'This is where most errors are revealed
                        If collItem.Value.SpecificEnthalpy < hvtemp1 Then
                            errMsg1 = "Enthalpies do not increase with temperature."
                            ok = False
                        End If
                        hvtemp1 = collItem.Value.SpecificEnthalpy
                        If collItem.Value.Temperature < t1 Then
                            errMsg2 = "Enthalpies do not increase with temperature."
                            ok = False
                        End If
                        t1 = collItem.Value.Temperature
                        If collItem.Value.Quality < qty1 Then
                            errMsg3 = "Enthalpies do not increase with quality."
                            ok = False
                        End If
                        qty1 = collItem.Value.Quality
                        'but for big ranges, additional problems can occur and it is hard to identify one or two
                        'points
                        If Len(errMsg1) > 0 And Len(errMsg3) > 0 Then Exit For
                    End If
                Next
                If Len(errMsg1) > 0 Then
                    errMsg = vbCrLf & vbTab & errMsg1 & vbCrLf & vbTab & "Non-Lee-Kesler methods may be more robust for enthalpy calculations"
                End If
                If Len(errMsg2) > 0 Or Len(errMsg3) > 0 Then
                    errMsg = vbCrLf & vbTab & errMsg1 & vbCrLf & vbTab & errMsg3 & vbCrLf & vbTab & "Non-Lee-Kesler methods may be more robust for enthalpy calculations"
                End If
            End If
        Catch ex As Exception
            ok = False
            If Len(errMsg1) > 0 Then
                errMsg = vbCrLf & vbTab & errMsg1 & vbCrLf & vbTab & "Non-Lee-Kesler methods may be more robust for enthalpy calculations"
            End If
            If Len(errMsg2) > 0 Or Len(errMsg3) > 0 Then
                errMsg = vbCrLf & vbTab & errMsg1 & vbCrLf & vbTab & errMsg3 & vbCrLf & vbTab & "Non-Lee-Kesler methods may be more robust for enthalpy calculations"
            End If
        End Try
        Return ok
    End Function
End Module
