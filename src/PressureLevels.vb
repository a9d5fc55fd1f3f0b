''' <summary>
''' Keeps an ordered, in-memory list of PressureLevel objects and exposes it as a COM-visible
''' collection. Add is the way code outside this assembly gets a new PressureLevel, because that
''' class's constructor is Friend. Items are reached by zero-based position or by For Each. Remove
''' takes out a given instance.
''' </summary>
<System.Runtime.InteropServices.ProgId("BrisaFen.PressureLevels"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("5AFEE63D-07FD-4D46-977E-4EBCE2076B51")> _
Public Class PressureLevels
    Implements System.Collections.IEnumerable

    Private mCol As System.Collections.Generic.List(Of BrisaFen.PressureLevel)

    ''' <summary>
    ''' AddPressureLevel
    ''' </summary>
    Public Function Add() As BrisaFen.PressureLevel
        'create a new object
        Dim objNewMember As BrisaFen.PressureLevel
        objNewMember = New BrisaFen.PressureLevel

        ' The new member goes on the end, so its index equals the Count before the call.
        mCol.Add(objNewMember)


        'return the object created
        Add = objNewMember
        objNewMember = Nothing
    End Function

    Default Public ReadOnly Property Item(ByVal vntIndex As Integer) As BrisaFen.PressureLevel
        Get
            ' Positions are zero-based; an index below 0 or at or above Count throws from the
            ' List.
            Return mCol.Item(vntIndex)
        End Get
    End Property


    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumerates the PressureLevel objects directly, in insertion order.
        Return mCol.GetEnumerator
    End Function

    Public Sub Remove(ByRef presLvl As BrisaFen.PressureLevel)
        ' Takes out only the first matching entry; a level not in the list is ignored without
        ' error.
        mCol.Remove(presLvl)
    End Sub

    Private Sub Class_Initialize_Renamed()
        mCol = New System.Collections.Generic.List(Of BrisaFen.PressureLevel)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'destroy collection when class is terminated
        mCol = Nothing
    End Sub

End Class
