' Holds the data for one chemical component: its display name, composition, ID and molecular
' weight, plus critical temperature and pressure, dipole moment, molecular volume, molecular
' weight, acentric factor and normal boiling point. Every value except the name is stored as a
' late-bound Object and returned exactly as it was set. Nothing is checked or converted. Instances
' are created by Components.Add, which fills the name, composition, ID and molecular weight, while
' the remaining physical properties are set afterwards by the caller.
Option Strict Off
Option Explicit On
''' <summary>
''' ProgId and Guid identify the class to COM clients. AutoDual generates a dual interface from the
''' public members, so adding, removing or reordering public members changes the layout that
''' early-bound clients rely on.
''' </summary>
<System.Runtime.InteropServices.ProgId("BrisaFen.Component"), System.Runtime.InteropServices.Guid("A460086A-9B5A-45F7-BDB5-DABCFF4678E6"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class Component
	
	'local copy
	Private mvarDisplayName As String
	'local copy
	Private mvarComposition As Object
	'local copy
	Private mvarComponentID As Object
	''' <summary>
	''' Object fields accept numbers, strings or objects without conversion and stay Nothing until
	''' they are assigned.
	''' </summary>
	Private mvarComponentMW As Object
	Private mvarAccentricFactor As Object
	Private mvarCriticalPressure As Object
	Private mvarCriticalTemperature As Object
	Private mvarDipoleMoment As Object
	Private mvarMolecularVolume As Object
	Private mvarMolecularWeight As Object
	Private mvarNormalBoilingPointTemp As Object
	
	Public Property ComponentMW() As Object
		Get
			' Both branches return the stored value unchanged, so reference values and plain
			' values come back identically.
			If IsReference(mvarComponentMW) Then
				ComponentMW = mvarComponentMW
			Else
				ComponentMW = mvarComponentMW
			End If
		End Get
		Set(Value As Object)
			' IsReference is True for strings, so the TypeOf test sends strings to the second
			' branch. Both branches store Value as given.
			If IsReference(Value) And Not TypeOf Value Is String Then
				mvarComponentMW = Value
			Else
				mvarComponentMW = Value
			End If
		End Set
	End Property
	
	
	Public Property ComponentID() As Object
		Get
			If IsReference(mvarComponentID) Then
				ComponentID = mvarComponentID
			Else
				ComponentID = mvarComponentID
			End If
		End Get
		Set(Value As Object)
			If IsReference(Value) And Not TypeOf Value Is String Then
				mvarComponentID = Value
			Else
				mvarComponentID = Value
			End If
		End Set
	End Property
	
	
	Public Property Composition() As Object
		Get
			If IsReference(mvarComposition) Then
				Composition = mvarComposition
			Else
				Composition = mvarComposition
			End If
		End Get
		Set(Value As Object)
			If IsReference(Value) And Not TypeOf Value Is String Then
				mvarComposition = Value
			Else
				mvarComposition = Value
			End If
		End Set
	End Property
	
	
	Public Property DisplayName() As String
		Get
			DisplayName = mvarDisplayName
		End Get
		Set(Value As String)
			mvarDisplayName = Value
		End Set
	End Property
	
	''' <summary>
	''' This property and the physical properties after it store whatever is passed, with no range,
	''' unit or type check.
	''' </summary>
	Public Property CriticalTemperature() As Object
		Get
			CriticalTemperature = mvarCriticalTemperature
		End Get
		Set(Value As Object)
			mvarCriticalTemperature = Value
		End Set
	End Property
	
	Public Property CriticalPressure() As Object
		Get
			CriticalPressure = mvarCriticalPressure
		End Get
		Set(Value As Object)
			mvarCriticalPressure = Value
		End Set
	End Property
	
	Public Property DipoleMoment() As Object
		Get
			DipoleMoment = mvarDipoleMoment
		End Get
		Set(Value As Object)
			mvarDipoleMoment = Value
		End Set
	End Property
	
	Public Property MolecularVolume() As Object
		Get
			MolecularVolume = mvarMolecularVolume
		End Get
		Set(Value As Object)
			mvarMolecularVolume = Value
		End Set
	End Property
	
	Public Property MolecularWeight() As Object
		Get
			MolecularWeight = mvarMolecularWeight
		End Get
		Set(Value As Object)
			mvarMolecularWeight = Value
		End Set
	End Property
	
	Public Property AccentricFactor() As Object
		Get
			AccentricFactor = mvarAccentricFactor
		End Get
		Set(Value As Object)
			mvarAccentricFactor = Value
		End Set
	End Property
	
	Public Property NormalBoilingPointTemp() As Object
		Get
			NormalBoilingPointTemp = mvarNormalBoilingPointTemp
		End Get
		Set(Value As Object)
			mvarNormalBoilingPointTemp = Value
		End Set
	End Property

	''' <summary>
	''' Friend keeps code outside this assembly from constructing a Component directly.
	''' Components.Add is the shown way one is created.
	''' </summary>
	Friend Sub New()
	End Sub

End Class
