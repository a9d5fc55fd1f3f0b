''' <summary>
''' Holds the property values computed at one point for up to three phases: liquid, vapour and a
''' second liquid. It also holds per-component mass-fraction arrays for each phase. Most values are
''' untyped Objects stored exactly as given. Several phase-specific setters also raise the
''' HasLiquid, HasVapour or HasSecondLiquidPhase flag when given a non-null value whose text is
''' non-empty. No setter ever lowers a flag; only the flag properties themselves or construction do
''' that. Instances are created through PropertyPoints.Add because the constructor is Friend.
''' </summary>
<System.Runtime.InteropServices.ProgId("BrisaFen.PropertyPoint"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("DCE8EF5D-D456-4A33-9C58-BE461FF4B25F")> _
Public Class PropertyPoint

    ''' <summary>
    ''' A public field set directly by callers; PropertyPoints.Add does not fill it from the
    ''' collection key.
    ''' </summary>
    Public Key As String
    ''' <summary>
    ''' Untyped, so a number, a string or Nothing is stored with no conversion or range check.
    ''' </summary>
    Dim mvarTemperature As Object

    ''' <summary>
    ''' First-liquid values; setting any of these four or SurfaceTension raises HasLiquid.
    ''' </summary>
    Dim mvarLiquidDensity As Object
    Dim mvarLiquidSpecificHeat As Object
    Dim mvarLiquidViscosity As Object
    Dim mvarLiquidThermalConductivity As Object

    Dim mvarSurfaceTension As Object
    Dim mvarSpecificEnthalpy As Object
    Dim mvarQuality As Object
    Dim mvarLiquidPhaseEnthalpy As Object
    Dim mvarVapourPhaseEnthalpy As Object
    Dim mvarLiquidPhaseMolecularWeight As Object
    Dim mvarVapourPhaseMolecularWeight As Object
    Dim mvarVapourDensity As Object
    Dim mvarVapourSpecificHeat As Object
    Dim mvarVapourViscosity As Object
    Dim mvarVapourThermalConductivity As Object

    ''' <summary>
    ''' Backs LiquidPhaseFraction; unlike Liquid2PhaseFraction, setting it raises no phase flag.
    ''' </summary>
    Dim mvarPhaseFraction As Object
    ''' <summary>
    ''' These five flags are plain storage; nothing in this class computes them from the other
    ''' values.
    ''' </summary>
    Private mvarIsPropertiesComplete As Boolean
    Private mvarIsExtraPoint As Boolean
    Private mvarIsDewPoint As Boolean
    Private mvarIsBubblePoint As Boolean
    Private mvarIsValid As Boolean

    ' THESE ARE USED TO INDICATE A PROPERTY POINT
    ' HAS BOTH LIQUID AND VAPOUR PHASES
    Private mvarHasLiquid As Boolean
    ''' <summary>
    ''' Raised by the VapourViscosity, VapourSpecificHeat, VapourDensity and
    ''' VapourThermalConductivity setters.
    ''' </summary>
    Private mvarHasVapour As Boolean
    ''' <summary>
    ''' Raised by every Liquid2 value setter and by Liquid2PhaseFraction.
    ''' </summary>
    Private mvarHasSecondLiquidPhase As Boolean

    ''' <summary>
    ''' Second-liquid counterparts of the liquid values, kept separately so a three-phase point can
    ''' carry both liquids.
    ''' </summary>
    Dim mvarLiquid2Density As Object
    Dim mvarLiquid2SpecificHeat As Object
    Dim mvarLiquid2Viscosity As Object
    Dim mvarLiquid2ThermalConductivity As Object
    Dim mvarLiquidPhase2Enthalpy As Object
    Dim mvarLiquidPhase2MolecularWeight As Object
    Dim mvarLiquid2SurfaceTension As Object
    Dim mvarLiquid2PhaseFraction As Object

    ''' <summary>
    ''' Upper bound 50 gives 51 slots, indices 0 to 50. ReadOnly fixes the array reference only; the
    ''' setters overwrite its elements in place.
    ''' </summary>
    Private ReadOnly mvarCompVapMassFraction(50) As Object
    Private ReadOnly mvarCompLiqMassFraction(50) As Object
    Private ReadOnly mvarCompLiq2MassFraction(50) As Object
    Dim mvarNoOfComponents As Object


    ''' <summary>
    ''' Not derived from which values are filled; callers must set it themselves.
    ''' </summary>
    Public Property IsPropertiesComplete() As Boolean
        Get
            IsPropertiesComplete = mvarIsPropertiesComplete
        End Get
        Set(ByVal Value As Boolean)
            mvarIsPropertiesComplete = Value
        End Set
    End Property

    Public Property IsExtraPoint() As Boolean
        Get
            IsExtraPoint = mvarIsExtraPoint
        End Get
        Set(ByVal Value As Boolean)
            mvarIsExtraPoint = Value
        End Set
    End Property

    Public Property IsDewPoint() As Boolean
        Get
            IsDewPoint = mvarIsDewPoint
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDewPoint = Value
        End Set
    End Property

    Public Property IsBubblePoint() As Boolean
        Get
            IsBubblePoint = mvarIsBubblePoint
        End Get
        Set(ByVal Value As Boolean)
            mvarIsBubblePoint = Value
        End Set
    End Property

    Public Property IsValid() As Boolean
        Get
            IsValid = mvarIsValid
        End Get
        Set(ByVal Value As Boolean)
            mvarIsValid = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting False here is the only way to clear the flag once a vapour setter has raised it.
    ''' </summary>
    Public Property HasVapour() As Boolean
        Get
            HasVapour = mvarHasVapour
        End Get
        Set(ByVal Value As Boolean)
            mvarHasVapour = Value
        End Set
    End Property

    ''' <summary>
    ''' Like HasVapour, the liquid setters only ever raise this; clearing it needs an explicit
    ''' assignment.
    ''' </summary>
    Public Property HasLiquid() As Boolean
        Get
            HasLiquid = mvarHasLiquid
        End Get
        Set(ByVal Value As Boolean)
            mvarHasLiquid = Value
        End Set
    End Property

    Public Property HasSecondLiquidPhase() As Boolean
        Get
            HasSecondLiquidPhase = mvarHasSecondLiquidPhase
        End Get
        Set(ByVal Value As Boolean)
            mvarHasSecondLiquidPhase = Value
        End Set
    End Property

    Public Property VapourViscosity() As Object
        ' VALUE 1 (C)
        Get
            VapourViscosity = mvarVapourViscosity
        End Get
        Set(ByVal Value As Object)
            mvarVapourViscosity = Value
            ' The Nothing test must come first, since calling ToString on Nothing would throw. An
            ' empty string is stored but leaves the flag unchanged. Zero still counts: 0 gives the
            ' text "0", which is non-empty, so HasVapour becomes True.
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasVapour = True
                End If
            End If
        End Set
    End Property

    Public Property VapourSpecificHeat() As Object
        ' VALUE 2 (C)
        Get
            VapourSpecificHeat = mvarVapourSpecificHeat
        End Get
        Set(ByVal Value As Object)
            mvarVapourSpecificHeat = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasVapour = True
                End If
            End If
        End Set
    End Property

    Public Property VapourDensity() As Object
        ' VALUE 3 (C)
        Get
            VapourDensity = mvarVapourDensity
        End Get
        Set(ByVal Value As Object)
            mvarVapourDensity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasVapour = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Molecular weights, enthalpies, Quality and SpecificEnthalpy never touch the phase flags. A
    ''' point given only VapourPhaseEnthalpy therefore still reports HasVapour False.
    ''' </summary>
    Public Property VapourPhaseMolecularWeight() As Object
        ' VALUE 4 (C)
        Get
            VapourPhaseMolecularWeight = mvarVapourPhaseMolecularWeight
        End Get
        Set(ByVal Value As Object)
            mvarVapourPhaseMolecularWeight = Value
        End Set
    End Property

    Public Property LiquidPhaseMolecularWeight() As Object
        ' VALUE 4 (C)
        Get
            LiquidPhaseMolecularWeight = mvarLiquidPhaseMolecularWeight
        End Get
        Set(ByVal Value As Object)
            mvarLiquidPhaseMolecularWeight = Value
        End Set
    End Property

    Public Property LiquidPhase2MolecularWeight() As Object
        ' VALUE 4 (C)
        Get
            LiquidPhase2MolecularWeight = mvarLiquidPhase2MolecularWeight
        End Get
        Set(ByVal Value As Object)
            mvarLiquidPhase2MolecularWeight = Value
        End Set
    End Property


    Public Property VapourPhaseEnthalpy() As Object
        ' VALUE 5 (C)
        Get
            VapourPhaseEnthalpy = mvarVapourPhaseEnthalpy
        End Get
        Set(ByVal Value As Object)
            mvarVapourPhaseEnthalpy = Value
        End Set
    End Property

    Public Property LiquidPhaseEnthalpy() As Object
        ' VALUE 6 (C)
        Get
            LiquidPhaseEnthalpy = mvarLiquidPhaseEnthalpy
        End Get
        Set(ByVal Value As Object)
            mvarLiquidPhaseEnthalpy = Value
        End Set
    End Property


    Public Property LiquidPhase2Enthalpy() As Object
        ' VALUE 6 (C)
        Get
            LiquidPhase2Enthalpy = mvarLiquidPhase2Enthalpy
        End Get
        Set(ByVal Value As Object)
            mvarLiquidPhase2Enthalpy = Value
        End Set
    End Property

    Public Property Quality() As Object
        ' VALUE 7 (C)
        Get
            Quality = mvarQuality
        End Get
        Set(ByVal Value As Object)
            mvarQuality = Value
        End Set
    End Property

    Public Property SpecificEnthalpy() As Object
        ' VALUE 8 (C)
        Get
            SpecificEnthalpy = mvarSpecificEnthalpy
        End Get
        Set(ByVal Value As Object)
            mvarSpecificEnthalpy = Value
        End Set
    End Property


    Public Property VapourThermalConductivity() As Object
        ' VALUE 8 (C)
        Get
            VapourThermalConductivity = mvarVapourThermalConductivity
        End Get
        Set(ByVal Value As Object)
            mvarVapourThermalConductivity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasVapour = True
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Counts as a first-liquid value, so a non-empty surface tension marks the point as having
    ''' liquid.
    ''' </summary>
    Public Property SurfaceTension() As Object
        ' VALUE 9 (C)
        Get
            SurfaceTension = mvarSurfaceTension
        End Get
        Set(ByVal Value As Object)
            mvarSurfaceTension = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasLiquid = True
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Any non-empty second-liquid value is enough to mark the second liquid phase present.
    ''' </summary>
    Public Property Liquid2SurfaceTension() As Object
        ' VALUE 9 (C)
        Get
            Liquid2SurfaceTension = mvarLiquid2SurfaceTension
        End Get
        Set(ByVal Value As Object)
            mvarLiquid2SurfaceTension = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasSecondLiquidPhase = True
                End If
            End If
        End Set
    End Property


    Public Property LiquidThermalConductivity() As Object
        ' VALUE 10 (C)
        Get
            LiquidThermalConductivity = mvarLiquidThermalConductivity
        End Get
        Set(ByVal Value As Object)
            mvarLiquidThermalConductivity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasLiquid = True
                End If
            End If
        End Set
    End Property

    Public Property Liquid2ThermalConductivity() As Object
        ' VALUE 10 (C)
        Get
            Liquid2ThermalConductivity = mvarLiquid2ThermalConductivity
        End Get
        Set(ByVal Value As Object)
            mvarLiquid2ThermalConductivity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasSecondLiquidPhase = True
                End If
            End If
        End Set
    End Property

    Public Property LiquidViscosity() As Object
        ' VALUE 11 (C)
        Get
            LiquidViscosity = mvarLiquidViscosity
        End Get
        Set(ByVal Value As Object)
            mvarLiquidViscosity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasLiquid = True
                End If
            End If
        End Set
    End Property
    Public Property Liquid2Viscosity() As Object
        ' VALUE 11 (C)
        Get
            Liquid2Viscosity = mvarLiquid2Viscosity
        End Get
        Set(ByVal Value As Object)
            mvarLiquid2Viscosity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasSecondLiquidPhase = True
                End If
            End If
        End Set
    End Property

    Public Property LiquidSpecificHeat() As Object
        ' VALUE 12 (C)
        Get
            LiquidSpecificHeat = mvarLiquidSpecificHeat
        End Get
        Set(ByVal Value As Object)
            mvarLiquidSpecificHeat = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasLiquid = True
                End If
            End If
        End Set
    End Property
    Public Property Liquid2SpecificHeat() As Object
        ' VALUE 12 (C)
        Get
            Liquid2SpecificHeat = mvarLiquid2SpecificHeat
        End Get
        Set(ByVal Value As Object)
            mvarLiquid2SpecificHeat = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasSecondLiquidPhase = True
                End If
            End If
        End Set
    End Property

    Public Property LiquidDensity() As Object
        ' VALUE 13 (C)
        Get
            LiquidDensity = mvarLiquidDensity
        End Get
        Set(ByVal Value As Object)
            mvarLiquidDensity = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasLiquid = True
                End If
            End If
        End Set
    End Property
    Public Property Liquid2Density() As Object
        ' VALUE 13 (C)
        Get
            Liquid2Density = mvarLiquid2Density
        End Get
        Set(ByVal Value As Object)
            mvarLiquid2Density = Value
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasSecondLiquidPhase = True
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' The getter declares targetArray with upper bound Length, which is 51, so it returns a new
    ''' 52-element array. Elements 0 to 50 are copied and element 51 is left Nothing. Because the
    ''' result is a copy, changing it does not affect the stored fractions.
    ''' </summary>
    Public Property CompVaporMassFraction() As Object

        ' VALUE 14 (D)

        Get
            ' Setup target array
            Dim targetArray(mvarCompVapMassFraction.Length) As Object
            ' Copy
            Array.Copy(mvarCompVapMassFraction, targetArray, mvarCompVapMassFraction.Length)
            ' Set Return Value
            Return targetArray
        End Get
        Set(ByVal Value As Object)
            Dim i As Short

            ' Reads Value(i) by late binding for i from 0 to 50. The argument must therefore be
            ' indexable up to index 50, or the read throws. Each element is copied into the
            ' existing array, so the stored array keeps its identity.
            For i = LBound(mvarCompVapMassFraction) To UBound(mvarCompVapMassFraction)
                mvarCompVapMassFraction(i) = Value(i)
            Next i
        End Set

    End Property

    Public Property CompLiquidMassFraction() As Object

        ' VALUE 15 (D)

        Get
            ' Setup target array
            Dim targetArray(mvarCompLiqMassFraction.Length) As Object
            ' Copy
            Array.Copy(mvarCompLiqMassFraction, targetArray, mvarCompLiqMassFraction.Length)
            ' Set Return Value
            Return targetArray
        End Get
        Set(ByVal Value As Object)
            Dim i As Short

            For i = LBound(mvarCompLiqMassFraction) To UBound(mvarCompLiqMassFraction)
                ' Same copy rule as the vapour fractions: a shorter source array throws partway
                ' through, leaving the earlier elements already overwritten.
                mvarCompLiqMassFraction(i) = Value(i)
            Next i
        End Set
    End Property

    ''' <summary>
    ''' Stored untyped and unvalidated; no unit conversion happens here.
    ''' </summary>
    Public Property Temperature() As Object
        ' VALUE 16 (A)
        Get
            Temperature = mvarTemperature
        End Get
        Set(ByVal Value As Object)
            mvarTemperature = Value
        End Set
    End Property

    Public Property LiquidPhaseFraction() As Object
        ' VALUE 17 (E)
        Get
            LiquidPhaseFraction = mvarPhaseFraction
        End Get
        Set(ByVal Value As Object)
            mvarPhaseFraction = Value
        End Set
    End Property

    Public Property Liquid2PhaseFraction() As Object
        ' VALUE 17 (E)
        Get
            Liquid2PhaseFraction = mvarLiquid2PhaseFraction
        End Get
        Set(ByVal Value As Object)
            mvarLiquid2PhaseFraction = Value
            ' Same non-null, non-empty test as the other second-liquid setters.
            If Not Value Is Nothing Then
                If Not String.IsNullOrEmpty(Value.ToString) Then
                    mvarHasSecondLiquidPhase = True
                End If
            End If
        End Set
    End Property

    Public Property CompLiquid2MassFraction() As Object

        ' VALUE 14 (D)

        Get
            ' Setup target array
            Dim targetArray(mvarCompLiq2MassFraction.Length) As Object
            ' Copy
            Array.Copy(mvarCompLiq2MassFraction, targetArray, mvarCompLiq2MassFraction.Length)
            ' Set Return Value
            Return targetArray
        End Get
        Set(ByVal Value As Object)
            Dim i As Short

            For i = LBound(mvarCompLiq2MassFraction) To UBound(mvarCompLiq2MassFraction)
                ' Uses the same 0-to-50 element copy, with the same rule on the source length, as
                ' the other fraction setters.
                mvarCompLiq2MassFraction(i) = Value(i)
            Next i
        End Set

    End Property


    ''' <summary>
    ''' Starts every point with no phase present; the setters then raise flags as values arrive.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarHasLiquid = False
        mvarHasVapour = False
        mvarHasSecondLiquidPhase = False
    End Sub
    ''' <summary>
    ''' Friend, so code outside the assembly obtains points only through PropertyPoints.Add.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
