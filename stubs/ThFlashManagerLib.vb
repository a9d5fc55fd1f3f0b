' Stand-in for the thermo engine's ThFlashManagerLib: a flash on Wilson K-values and Rachford-Rice
' with a vapour and one liquid phase. It is not the engine.
Imports ThContainersLib

Namespace ThFlashManagerLib

    Public Class COTHFlashManager
        Private ReadOnly mCompounds As COTHCompoundCollection
        Private ReadOnly mPM As ThPropertyManagerLib.COTHPropertyManager
        Private ReadOnly mPER As ThPropertyManagerLib.COTHPropertyEnumerationRegistry

        Friend Sub New(ByVal Compounds As COTHCompoundCollection, ByVal PM As ThPropertyManagerLib.COTHPropertyManager, ByVal PER As ThPropertyManagerLib.COTHPropertyEnumerationRegistry)
            mCompounds = Compounds
            mPM = PM
            mPER = PER
        End Sub

        ''' <summary>
        ''' Flashes the feed with the overall phase's temperature and pressure, or its pressure and
        ''' vapour fraction (0 bubble point, 1 dew point), and fills the equilibrium phases. Throws
        ''' when the specifications have no solution.
        ''' </summary>
        Public Sub Flash(ByVal Collection As COTHPhaseCollection)
            Dim overall As COTHPhase = Collection.LocatePhase(tagPhaseTypeEnum.ePHTOverall)
            Dim z As Double() = Collection.Feed
            Dim T As Double = overall.Temperature
            Dim P As Double = overall.Pressure
            Dim V As Double = overall.PhaseFraction
            Dim bVapourFractionGiven As Boolean = False
            If P <= 0 Then Throw New InvalidOperationException("The flash needs a positive pressure.")
            If T <> COTHPhaseClass.EMPTY Then
                If T <= 0 Then Throw New InvalidOperationException("The flash needs a positive temperature.")
                If RachfordRice(z, T, P, 0) <= 0 Then
                    V = 0
                ElseIf RachfordRice(z, T, P, 1) >= 0 Then
                    V = 1
                Else
                    V = Bisect(0, 1, Function(v1) -RachfordRice(z, T, P, v1))
                End If
            ElseIf V >= 0 And V <= 1 Then
                bVapourFractionGiven = True
                If RachfordRice(z, 10000, P, V) <= 0 Then Throw New InvalidOperationException("No temperature gives this vapour fraction.")
                T = Bisect(1, 10000, Function(t1) RachfordRice(z, t1, P, V))
            Else
                Throw New InvalidOperationException("The flash needs temperature or vapour fraction with the pressure.")
            End If
            overall.Temperature = T
            overall.Pressure = P
            overall.PhaseFraction = V

            Dim vapour As COTHPhase = Collection.GetEquilibriumPhase(0)
            Dim liquid As COTHPhase = Collection.GetEquilibriumPhase(1)
            Dim x As New ThUtilityLib.COTHRealArrayClass With {.Size = z.Length}
            Dim y As New ThUtilityLib.COTHRealArrayClass With {.Size = z.Length}
            For i As Integer = 0 To z.Length - 1
                Dim K As Double = KValue(i, T, P)
                x.IthValue(i) = z(i) / (1 + V * (K - 1))
                y.IthValue(i) = K * x.IthValue(i)
            Next
            SetPhase(vapour, T, P, y, V, bVapourFractionGiven Or V > 0)
            SetPhase(liquid, T, P, x, 1 - V, bVapourFractionGiven Or V < 1)
            mPM.EvaluatePhaseProperty(mPER.GetPropertyIDByName("MolecularWeight"), overall)
        End Sub

        Private Sub SetPhase(ByVal Phase As COTHPhase, ByVal T As Double, ByVal P As Double, ByVal Composition As ThUtilityLib.COTHRealArray, ByVal Fraction As Double, ByVal bActive As Boolean)
            Phase.ResetProperties(tagPropertyResetConstantsEnum.eResetAll)
            Phase.Temperature = T
            Phase.Pressure = P
            Phase.MolarComposition = Composition
            Phase.PhaseFraction = Fraction
            Phase.PhaseStatus = If(bActive, tagPhaseStatusEnum.ePHSActive, tagPhaseStatusEnum.ePHSInactive)
            If bActive Then
                For Each name As String In {"MolecularWeight", "Enthalpy"}
                    mPM.EvaluatePhaseProperty(mPER.GetPropertyIDByName(name), Phase)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Wilson: Ki = Pci/P exp(5.373(1+wi)(1-Tci/T)).
        ''' </summary>
        Private Function KValue(ByVal i As Integer, ByVal T As Double, ByVal P As Double) As Double
            Dim c As Compound = mCompounds.Items(i)
            Return c.Pc / P * Math.Exp(5.373 * (1 + c.Omega) * (1 - c.Tc / T))
        End Function

        ''' <summary>
        ''' Sum of zi(Ki-1)/(1+V(Ki-1)): falls as V rises and rises with T; zero at equilibrium.
        ''' </summary>
        Private Function RachfordRice(ByVal z As Double(), ByVal T As Double, ByVal P As Double, ByVal V As Double) As Double
            Dim f As Double = 0
            For i As Integer = 0 To z.Length - 1
                Dim K As Double = KValue(i, T, P)
                f += z(i) * (K - 1) / (1 + V * (K - 1))
            Next
            Return f
        End Function

        ''' <summary>
        ''' The root of a function that rises from below zero at a to above zero at b.
        ''' </summary>
        Private Shared Function Bisect(ByVal a As Double, ByVal b As Double, ByVal f As Func(Of Double, Double)) As Double
            For n As Integer = 1 To 100
                Dim m As Double = (a + b) / 2
                If f(m) > 0 Then b = m Else a = m
            Next
            Return (a + b) / 2
        End Function
    End Class

End Namespace
