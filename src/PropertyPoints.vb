''' <summary>
''' Stores PropertyPoint objects in insertion order, each paired with a string key, in a list of
''' key/value pairs rather than a dictionary. As a result, duplicate and empty keys are accepted,
''' and a lookup by key scans for the first match. Item and Remove take either a string key or an
''' integer position. Enumeration yields the pairs themselves, not bare points.
''' </summary>
<System.Runtime.InteropServices.ProgId("BrisaFen.PropertyPoints"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.Guid("ABD24C5B-2D4C-40BF-AB01-42390AC523C5")> _
Public Class PropertyPoints
    Implements System.Collections.IEnumerable


    ''' <summary>
    ''' A list of pairs keeps insertion order and allows repeated keys, at the cost of linear key
    ''' searches.
    ''' </summary>
    Private mCol As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint))

    ''' <summary>
    ''' Add
    ''' </summary>
    ''' <param name="sKey">Key of the new point</param>
    Public Function Add(Optional ByRef sKey As String = "") As BrisaFen.PropertyPoint
        'create a new object
        Dim objNewMember As BrisaFen.PropertyPoint
        objNewMember = New BrisaFen.PropertyPoint

        Dim p As System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)
        p = New System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)(sKey, objNewMember)
        mCol.Add(p)

        'return the object created
        Add = objNewMember
        objNewMember = Nothing
    End Function

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As BrisaFen.PropertyPoint
        Get
            Dim i As Integer
            'Return fromIndex for compatibility with c# 
            Try
                ' A String is always treated as a key, so "3" looks up key "3" rather than
                ' position 3. An Integer 3 fails this test and becomes position 3 through
                ' TryParse.
                If vntIndexKey.GetType Is GetType(String) Then
                    'construct a keyvalue pair for me
                    Dim p As System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)
                    ' When no key matches, GetKeyValuePair returns the default pair, so p.Value is
                    ' Nothing.
                    p = GetKeyValuePair(CStr(vntIndexKey))
                    Return p.Value
                ElseIf Integer.TryParse(CStr(vntIndexKey), i) Then
                    Dim p As System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)

                    p = mCol.Item(i)
                    Return p.Value
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' Any failure, such as an out-of-range position, yields Nothing instead of an
                ' exception.
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Each item is a KeyValuePair(Of String, PropertyPoint), so For Each callers must read
        ' .Value to get the point.
        Return mCol.GetEnumerator
    End Function

    Public Sub Remove(ByRef vntIndexKey As Object)
        Dim i As Integer
        If vntIndexKey.GetType Is GetType(String) Then
            'construct a keyvalue pair for me
            Dim p As System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)
            p = GetKeyValuePair(CStr(vntIndexKey))
            ' If the key is missing, no stored pair equals the default pair, so nothing is
            ' removed.
            mCol.Remove(p)
        ElseIf Integer.TryParse(CStr(vntIndexKey), i) Then
            ' Unlike Item, an out-of-range position here throws. An argument that is neither a
            ' String nor parses as an integer is silently ignored.
            mCol.RemoveAt(i)
        End If
    End Sub
    Private Sub Class_Initialize_Renamed()
        mCol = New System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint))
    End Sub
    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'destroy collection when class is terminated
        mCol = Nothing
    End Sub

    ''' <summary>
    ''' Bands a count into groups of six. For example, 5 gives " ", 7 gives "A", 13 gives "B" and 19
    ''' gives "C". Exactly 6, 12 and 18 fall into the lower band.
    ''' </summary>
    Private Function ContinuationCharacter(ByRef PointCount As Short) As String

        If PointCount > 18 Then

            ContinuationCharacter = "C"

        ElseIf PointCount > 12 Then

            ContinuationCharacter = "B"

        ElseIf PointCount > 6 Then

            ContinuationCharacter = "A"
        Else
            ContinuationCharacter = " "

        End If
    End Function
    Private Function GetKeyValuePair(ByRef key As String) As System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)
        Dim p As System.Collections.Generic.KeyValuePair(Of String, BrisaFen.PropertyPoint)
        ' Linear scan; with duplicate keys the earliest-added pair wins.
        For Each p In mCol
            If p.Key = key Then
                Return p
            End If
        Next p
        ' Nothing here converts to the default pair, whose Key and Value are both Nothing.
        Return Nothing
    End Function
End Class
