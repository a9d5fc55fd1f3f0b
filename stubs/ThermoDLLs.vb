' Stand-in for the thermo engine object that the host program creates and hands to BrisaFen as
' ThermoObject. It is not the engine: the host gives it its compounds with AddCompound.
Namespace ThermoDLLs

    Public Class ThermoEngine
        Public ReadOnly Property CCD As New ThContainersLib.COTHCompoundCollection
        Public ReadOnly Property ActivePhaseColl As New ThContainersLib.COTHPhaseCollection
        Public ReadOnly Property PER As New ThPropertyManagerLib.COTHPropertyEnumerationRegistry
        Public ReadOnly Property PM As ThPropertyManagerLib.COTHPropertyManager
        Public ReadOnly Property FM As ThFlashManagerLib.COTHFlashManager

        Public Sub New()
            PM = New ThPropertyManagerLib.COTHPropertyManager(CCD)
            FM = New ThFlashManagerLib.COTHFlashManager(CCD, PM, PER)
        End Sub

        ''' <summary>
        ''' Adds a compound: molecular weight, Tc (K), Pc (kPa), acentric factor, normal boiling point
        ''' (K) and ideal-gas Cp (kJ/kgmole-K). Compositions follow the order of these calls.
        ''' </summary>
        Public Sub AddCompound(ByVal Name As String, ByVal MolecularWeight As Double, ByVal CriticalTemperature As Double, ByVal CriticalPressure As Double, ByVal AcentricFactor As Double, ByVal NormalBoilingPoint As Double, ByVal IdealGasCp As Double)
            CCD.Items.Add(New ThContainersLib.Compound With {.Name = Name, .MolecularWeight = MolecularWeight, .Tc = CriticalTemperature,
                          .Pc = CriticalPressure, .Omega = AcentricFactor, .Tb = NormalBoilingPoint, .Cp = IdealGasCp})
        End Sub
    End Class

End Namespace
