' Stand-in for the thermo engine's ThContainersLib (phases, phase collection, compounds). It is not
' the engine: it holds only the members BrisaFen calls, so that the library builds and runs.
Namespace ThContainersLib

    Public Enum tagPhaseTypeEnum
        ePHTOverall
        ePHTVapor
        ePHTLiquid
    End Enum

    Public Enum tagFluidTypeEnum
        ePHTProduct
    End Enum

    Public Enum tagPropertyResetConstantsEnum
        eResetAll
    End Enum

    Public Enum tagPhaseStatusEnum
        ePHSInactive
        ePHSActive
    End Enum

    Public Interface IEnumeratedPropertyContainer
        ''' <summary>
        ''' The value stored by the last evaluation of that property, or -32767 when it has none.
        ''' </summary>
        Function GetPropertyValue(ByVal PropertyID As Integer) As Double
    End Interface

    ''' <summary>
    ''' A phase: the overall phase carries the flash specifications and results, an equilibrium
    ''' phase its own share of the feed. Units are K, kPa and kJ/kgmole.
    ''' </summary>
    Public Interface COTHPhase
        Inherits IEnumeratedPropertyContainer
        Property MolarComposition As ThUtilityLib.COTHRealArray
        Property Temperature As Double
        Property Pressure As Double
        Property Enthalpy As Double
        Property PhaseFraction As Double
        Property PhaseStatus As tagPhaseStatusEnum
        Property PhaseType As tagPhaseTypeEnum
        ReadOnly Property NumberOfCompounds As Integer
        Sub ResetProperties(ByVal ResetWhat As tagPropertyResetConstantsEnum)
    End Interface

    Public Class COTHPhaseClass
        Implements COTHPhase

        Friend Const EMPTY As Double = -32767
        Private ReadOnly mValues As New Dictionary(Of Integer, Double)

        Public Property MolarComposition As ThUtilityLib.COTHRealArray = New ThUtilityLib.COTHRealArrayClass Implements COTHPhase.MolarComposition
        Public Property Temperature As Double = EMPTY Implements COTHPhase.Temperature
        Public Property Pressure As Double = EMPTY Implements COTHPhase.Pressure
        Public Property Enthalpy As Double = EMPTY Implements COTHPhase.Enthalpy
        Public Property PhaseFraction As Double = EMPTY Implements COTHPhase.PhaseFraction
        Public Property PhaseStatus As tagPhaseStatusEnum Implements COTHPhase.PhaseStatus
        Public Property PhaseType As tagPhaseTypeEnum Implements COTHPhase.PhaseType

        Public ReadOnly Property NumberOfCompounds As Integer Implements COTHPhase.NumberOfCompounds
            Get
                Return MolarComposition.Size
            End Get
        End Property

        ''' <summary>
        ''' Clears the specifications and every stored property.
        ''' </summary>
        Public Sub ResetProperties(ByVal ResetWhat As tagPropertyResetConstantsEnum) Implements COTHPhase.ResetProperties
            Temperature = EMPTY
            Pressure = EMPTY
            Enthalpy = EMPTY
            PhaseFraction = EMPTY
            mValues.Clear()
        End Sub

        Public Function GetPropertyValue(ByVal PropertyID As Integer) As Double Implements IEnumeratedPropertyContainer.GetPropertyValue
            Dim value As Double
            If mValues.TryGetValue(PropertyID, value) Then Return value
            Return EMPTY
        End Function

        Friend Sub StoreValue(ByVal PropertyID As Integer, ByVal value As Double)
            mValues(PropertyID) = value
        End Sub
    End Class

    ''' <summary>
    ''' The overall phase and two equilibrium phases, vapour (0) and liquid (1), with the feed.
    ''' </summary>
    Public Class COTHPhaseCollection
        Private ReadOnly mOverall As New COTHPhaseClass With {.PhaseType = tagPhaseTypeEnum.ePHTOverall}
        Private ReadOnly mPhases As COTHPhaseClass() = {
            New COTHPhaseClass With {.PhaseType = tagPhaseTypeEnum.ePHTVapor},
            New COTHPhaseClass With {.PhaseType = tagPhaseTypeEnum.ePHTLiquid}}
        Friend Feed As Double() = {}

        Public Function LocatePhase(ByVal PhaseType As tagPhaseTypeEnum) As COTHPhase
            If PhaseType = tagPhaseTypeEnum.ePHTOverall Then Return mOverall
            Return Array.Find(mPhases, Function(p) p.PhaseType = PhaseType)
        End Function

        Public Sub PutFeedComposition(ByVal Composition As ThUtilityLib.COTHRealArray, ByVal FluidType As tagFluidTypeEnum)
            ReDim Feed(Composition.Size - 1)
            For i As Integer = 0 To Composition.Size - 1
                Feed(i) = Composition.IthValue(i)
            Next
        End Sub

        ''' <summary>
        ''' Makes every equilibrium phase inactive and clears its values.
        ''' </summary>
        Public Sub ResetCollection(ByVal PhaseType As tagPhaseTypeEnum)
            For Each p As COTHPhaseClass In mPhases
                p.ResetProperties(tagPropertyResetConstantsEnum.eResetAll)
                p.PhaseStatus = tagPhaseStatusEnum.ePHSInactive
            Next
        End Sub

        Public ReadOnly Property MaximumNumberOfEquilibriumPhases As Integer
            Get
                Return mPhases.Length
            End Get
        End Property

        Public Function GetEquilibriumPhase(ByVal Index As Integer) As COTHPhase
            Return mPhases(Index)
        End Function
    End Class

    ''' <summary>
    ''' One compound as the host gives it: molecular weight, Tc (K), Pc (kPa), acentric factor,
    ''' normal boiling point (K) and ideal-gas Cp (kJ/kgmole-K).
    ''' </summary>
    Friend Class Compound
        Friend Name As String
        Friend MolecularWeight As Double
        Friend Tc As Double
        Friend Pc As Double
        Friend Omega As Double
        Friend Tb As Double
        Friend Cp As Double
    End Class

    Public Class COTHCompoundCollection
        Friend ReadOnly Items As New List(Of Compound)

        Public ReadOnly Property NumberOfCompounds As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class

End Namespace
