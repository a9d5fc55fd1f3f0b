' Stand-in for the thermo engine's ThUtilityLib: only the real array that BrisaFen uses to pass
' compositions. It is not the engine's code.
Namespace ThUtilityLib

    Public Interface COTHRealArray
        Property Size As Integer
        Property IthValue(ByVal i As Integer) As Double
    End Interface

    Public Class COTHRealArrayClass
        Implements COTHRealArray

        Private mValues As Double() = {}

        Public Property Size As Integer Implements COTHRealArray.Size
            Get
                Return mValues.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve mValues(value - 1)
            End Set
        End Property

        Public Property IthValue(ByVal i As Integer) As Double Implements COTHRealArray.IthValue
            Get
                Return mValues(i)
            End Get
            Set(ByVal value As Double)
                mValues(i) = value
            End Set
        End Property
    End Class

End Namespace
