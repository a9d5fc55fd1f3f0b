''' <summary>
''' COM-visible with an AutoDual class interface. Adding, removing or reordering public members
''' changes the layout that early-bound COM clients rely on.
''' </summary>
<System.Runtime.InteropServices.ProgId("BrisaFen.PressureLevel"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("AAB6D2C0-054E-4F41-A53A-3BF27D4B42F9")> _
Public Class PressureLevel

    Public Key As String

    Dim mvarValue As Object

    Private mvarSpecified As Boolean 'local copy
    Private mvarPropertyPoints As BrisaFen.PropertyPoints 'local copy
    Public Property Specified() As Boolean
        Get
            Specified = mvarSpecified
        End Get
        Set(ByVal Value As Boolean)
            mvarSpecified = Value 'value of set
        End Set
    End Property

    Public Property Value() As Double
        Get
            ' Reads as 0 until Value is first set, because Nothing converts to 0.
            Value = CType(mvarValue, Double)
        End Get
        Set(ByVal Value As Double)
            mvarValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Contains mvarPropertyPoints
    ''' </summary>
    ''' <remarks>Get/Set</remarks>
    Public Property PropertyPoints() As BrisaFen.PropertyPoints
        Get
            ' Created on first read, so this getter never returns Nothing. Assigning Nothing only
            ' makes the next read create an empty collection.
            If mvarPropertyPoints Is Nothing Then
                mvarPropertyPoints = New BrisaFen.PropertyPoints
            End If
            PropertyPoints = mvarPropertyPoints
        End Get
        Set(ByVal Value As BrisaFen.PropertyPoints)
            'used when assigning an object to the property, on the left side of a set statement.
            'Syntax: Set x.PropertyPoints = Form1
            mvarPropertyPoints = Value
        End Set
    End Property

    Friend Sub New()
        MyBase.New()
    End Sub
End Class
