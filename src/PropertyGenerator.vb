''' <summary>
''' The class a host creates. It holds the thermodynamics engine, the components, the pressure
''' levels and the display units, and builds the property table of each pressure level.
''' </summary>
<System.Runtime.InteropServices.ProgId("BrisaFen.PropertyGenerator"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("0CCB8248-1B12-47D2-AAA2-A15432D40D9B")> _
Public Class PropertyGenerator

    Private mvarThermoObject As Object 'local copy
    Private mvarComponents As BrisaFen.Components 'local copy
    Private mvarPressureLevels As BrisaFen.PressureLevels 'local copy
    Private mvarUnits As BrisaFen.UnitSystem 'local copy
    Private mvarModelPath As String 'local copy
    Private mvarDatabasePath As String 'local copy

    ''' <summary>
    ''' The thermodynamics engine, set by the host. Temperatures and pressures go to it in its own
    ''' units, K and kPa.
    ''' </summary>
    Public Property ThermoObject() As Object
        Get
            ThermoObject = mvarThermoObject
        End Get
        Set(ByVal Value As Object)
            mvarThermoObject = Value
        End Set
    End Property

    ''' <summary>
    ''' The composition, in the engine's compound order.
    ''' </summary>
    Public ReadOnly Property Components() As BrisaFen.Components
        Get
            Components = mvarComponents
        End Get
    End Property

    ''' <summary>
    ''' Each level receives its own PropertyPoints from Calculate.
    ''' </summary>
    Public ReadOnly Property PressureLevels() As BrisaFen.PressureLevels
        Get
            PressureLevels = mvarPressureLevels
        End Get
    End Property

    ''' <summary>
    ''' Property points hold internal SI values; UnitSet chooses the set they are shown in.
    ''' </summary>
    Public ReadOnly Property Units() As BrisaFen.UnitSystem
        Get
            Units = mvarUnits
        End Get
    End Property

    Public ReadOnly Property ModelPath() As String
        Get
            ModelPath = mvarModelPath
        End Get
    End Property

    Public ReadOnly Property DatabasePath() As String
        Get
            DatabasePath = mvarDatabasePath
        End Get
    End Property

    ''' <summary>
    ''' Fills ModelPath and DatabasePath from the engine's COM registration. On False a message box
    ''' has been shown and the paths are not to be trusted.
    ''' </summary>
    Public Function LoadRegistryInfo() As Boolean
        Return Utility.LoadRegistryInfo(mvarModelPath, mvarDatabasePath)
    End Function

    ''' <summary>
    ''' Builds the property table of every pressure level. CompositionBasis 2 reads the component
    ''' compositions as molar, any other value as mass. The first and last temperatures are the
    ''' range; for cmUser the list is also the user's temperatures. Returns False, after a message
    ''' box, when no pressure level has a value.
    ''' </summary>
    Public Function Calculate(ByVal CompositionBasis As Short, ByVal Temperatures() As Double, ByVal nPoints As Short, _
                              ByVal CalculationMethod As ATVCTMethods.eCalculationMethod, ByVal bCheckPhaseBeyondRange As Boolean) As Boolean
        Dim fMass() As Double
        Dim fMole() As Double
        Dim fMolecularWeight() As Double
        Dim fStreamMolecularWeight As Double
        Dim iPhase As Short
        Dim colTemperatures As List(Of Double) = New List(Of Double)(Temperatures)
        Dim PL As BrisaFen.PressureLevel

        GetMoleFractions(CompositionBasis, mvarComponents, mvarComponents.Count, fMass, fMole, fMolecularWeight, fStreamMolecularWeight)
        If Not CheckPressureLevels(mvarPressureLevels) Then Return False
        ' The range's ends are ordered in place, so FlashRange sees them rising.
        CheckTemperatureRangeForPhase(mvarThermoObject, fMole, colTemperatures(0), colTemperatures(colTemperatures.Count - 1), _
                                      mvarPressureLevels, iPhase, mvarUnits, bCheckPhaseBeyondRange)
        For Each PL In mvarPressureLevels
            PL.PropertyPoints = FlashRange(nPoints, CalculationMethod, mvarThermoObject, fMole, PL, colTemperatures, iPhase, mvarUnits)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Captions the properties frame of a pressure level, out of all the levels.
    ''' </summary>
    Public Sub SetPressureLevelCaption(ByRef fraControl As System.Windows.Forms.Control, ByVal iPressureLevel As Short)
        OCXFunctions.SetPressureLevelCaption(fraControl, iPressureLevel, mvarPressureLevels.Count)
    End Sub

    Private Sub Class_Initialize_Renamed()
        ' The separators and the unit tables must be ready before any flash or conversion.
        InitGlobals()
        sb_InitUnits()
        mvarUnits = New BrisaFen.UnitSystem
        mvarComponents = New BrisaFen.Components
        mvarPressureLevels = New BrisaFen.PressureLevels
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
