' Keeps an ordered, COM-visible list of Component objects. Add builds a component from a name,
' composition, ID and molecular weight, then appends it and returns it. Item reads by zero-based
' position, For Each runs through GetEnumerator, and Remove takes out a given instance. The list
' is created in the constructor.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("BrisaFen.Components"), System.Runtime.InteropServices.Guid("3E06B5C6-38B2-4A5E-8678-CB5643D1B040"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class Components
	Implements System.Collections.IEnumerable
	
	Private mCol As List(Of Component)
	
	''' <summary>
	''' The ByRef parameters are only read, so the caller's variables are unchanged. Duplicate names
	''' or IDs are accepted, and each call appends a new entry.
	''' </summary>
	Public Function Add(ByRef DisplayName As String, ByRef Composition As Object, ByRef ComponentID As Object, ByRef ComponentMW As Object) As Component
		
		'create a new object
		Dim objNewMember As Component
		objNewMember = New Component
		
		'set the properties passed into the method
		objNewMember.DisplayName = DisplayName
		If IsReference(Composition) Then
			objNewMember.Composition = Composition
		Else
			objNewMember.Composition = Composition
		End If
		If IsReference(ComponentID) Then
			objNewMember.ComponentID = ComponentID
		Else
			objNewMember.ComponentID = ComponentID
		End If
		If IsReference(ComponentMW) Then
			objNewMember.ComponentMW = ComponentMW
		Else
			objNewMember.ComponentMW = ComponentMW
		End If
		mCol.Add(objNewMember)
		
		'return the object created
		Add = objNewMember
		objNewMember = Nothing
		
	End Function
	
	''' <summary>
	''' The index is zero-based, as in List(Of T), so an index outside 0 to Count minus 1 throws
	''' ArgumentOutOfRangeException.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndex As Integer) As Component
		Get
			Item = mCol(vntIndex)
		End Get
	End Property
	
	Public ReadOnly Property Count() As Integer
		Get
			'return count of members in the collection
			Count = mCol.Count
		End Get
	End Property

    ''' <summary>
    ''' Adding or removing items while a For Each is running makes the List enumerator throw
    ''' InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function


    ''' <summary>
    ''' Component does not override Equals, so only the first entry that is this same instance is
    ''' removed. If it is not in the list, nothing happens.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Component)
		mCol.Remove(vntIndexKey)
	End Sub

	Private Sub Class_Initialize_Renamed()
		mCol = New List(Of Component)
	End Sub
	''' <summary>
	''' The list must exist before Add, Item, Count or Remove is called, which is why it is created
	''' here.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	Private Sub Class_Terminate_Renamed()
		'destroy collection when this class is terminated
		mCol = Nothing
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
End Class
