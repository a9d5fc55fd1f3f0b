' Stand-in for the thermo engine's ThPropertyManagerLib: the property id registry and a property
' manager that computes phase properties from simple textbook correlations. It is not the engine.
Imports ThContainersLib

Namespace ThPropertyManagerLib

    Public Class COTHPropertyEnumerationRegistry
        Friend Shared ReadOnly Names As String() = {"MolecularWeight", "MolarVolume", "Cp", "Viscosity", "ThermalConductivity", "SurfaceTension", "Enthalpy"}

        Public Function GetPropertyIDByName(ByVal Name As String) As Integer
            Dim id As Integer = Array.IndexOf(Names, Name)
            If id < 0 Then Throw New ArgumentException("Unknown property " & Name)
            Return id
        End Function
    End Class

    Public Interface IThermoProperty
        Sub EvaluatePhaseProperty(ByVal PropertyID As Integer, ByVal Phase As COTHPhase)
    End Interface

    ''' <summary>
    ''' Evaluates a property at the phase's temperature, pressure and composition and stores it in
    ''' the phase. Units: K, kPa, kJ/kgmole, m3/kgmole, kJ/kgmole-K, cP, W/m-K, dyne/cm.
    ''' </summary>
    Public Class COTHPropertyManager
        Implements IThermoProperty

        Private Const R As Double = 8.314
        Private Const TREF As Double = 298.15
        Private ReadOnly mCompounds As COTHCompoundCollection

        Friend Sub New(ByVal Compounds As COTHCompoundCollection)
            mCompounds = Compounds
        End Sub

        Public Sub EvaluatePhaseProperty(ByVal PropertyID As Integer, ByVal Phase As COTHPhase) Implements IThermoProperty.EvaluatePhaseProperty
            Dim name As String = COTHPropertyEnumerationRegistry.Names(PropertyID)
            Dim value As Double = Evaluate(name, Phase)
            If name = "Enthalpy" Then Phase.Enthalpy = value
            DirectCast(Phase, COTHPhaseClass).StoreValue(PropertyID, value)
        End Sub

        Private Function Evaluate(ByVal name As String, ByVal Phase As COTHPhase) As Double
            Dim T As Double = Phase.Temperature
            Dim vapour As Boolean = Phase.PhaseType = tagPhaseTypeEnum.ePHTVapor
            ' Mixture values are mole-fraction averages (Kay's rule). The liquid enthalpy takes off
            ' the latent heat 5.373(1+w)R Tc that the slope of the Wilson K-values implies.
            Dim M, Tc, Pc, w, Tb, Cp, H As Double
            For i As Integer = 0 To Phase.NumberOfCompounds - 1
                Dim c As Compound = mCompounds.Items(i)
                Dim x As Double = Phase.MolarComposition.IthValue(i)
                M += x * c.MolecularWeight
                Tc += x * c.Tc
                Pc += x * c.Pc
                w += x * c.Omega
                Tb += x * c.Tb
                Cp += x * c.Cp
                H += x * c.Cp * (T - TREF)
                If Not vapour Then H -= x * 5.373 * (1 + c.Omega) * R * c.Tc
            Next
            Dim Tr As Double = Math.Min(T / Tc, 1)
            ' The reducing factor of the Thodos and Letsou-Stiel viscosity correlations, Pc in atm.
            Dim xi As Double = Tc ^ (1 / 6) / (Math.Sqrt(M) * (Pc / 101.325) ^ (2 / 3))
            Dim TrVapour As Double = T / Tc
            Dim vapourViscosity As Double = 0.0001 * (4.61 * TrVapour ^ 0.618 - 2.04 * Math.Exp(-0.449 * TrVapour) + 1.94 * Math.Exp(-4.058 * TrVapour) + 0.1) / xi
            Select Case name
                Case "MolecularWeight"
                    Return M
                Case "Enthalpy"
                    Return H
                Case "Cp"
                    Return Cp
                Case "MolarVolume"
                    If vapour Then Return R * T / Phase.Pressure
                    ' Rackett
                    Return R * Tc / Pc * (0.29056 - 0.08775 * w) ^ (1 + (1 - Tr) ^ (2 / 7))
                Case "Viscosity"
                    If vapour Then Return vapourViscosity
                    ' Letsou-Stiel
                    Return (0.015174 - 0.02135 * Tr + 0.0075 * Tr ^ 2 + w * (0.042552 - 0.07674 * Tr + 0.034 * Tr ^ 2)) / xi
                Case "ThermalConductivity"
                    ' Eucken for the vapour, Sato-Riedel for the liquid
                    If vapour Then Return vapourViscosity * (Cp + 1.25 * R) / M
                    Return 1.11 / Math.Sqrt(M) * (3 + 20 * (1 - Tr) ^ (2 / 3)) / (3 + 20 * (1 - Tb / Tc) ^ (2 / 3))
                Case Else
                    ' SurfaceTension, Brock-Bird with Pc in bar
                    Dim Tbr As Double = Tb / Tc
                    Dim Q As Double = 0.1196 * (1 + Tbr * Math.Log(Pc / 101.325) / (1 - Tbr)) - 0.279
                    Return (Pc / 100) ^ (2 / 3) * Tc ^ (1 / 3) * Q * (1 - Tr) ^ (11 / 9)
            End Select
        End Function
    End Class

End Namespace
