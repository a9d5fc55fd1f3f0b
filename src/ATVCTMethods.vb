''' <summary>
''' The ways FlashRange spaces the points of a property table.
''' </summary>
Public Class ATVCTMethods
    Public Enum eCalculationMethod
        ''' <summary>
        ''' Points spread over the range, with bubble and dew points found.
        ''' </summary>
        cmAutomatic
        ''' <summary>
        ''' Points at the user's temperatures.
        ''' </summary>
        cmUser
    End Enum
End Class
