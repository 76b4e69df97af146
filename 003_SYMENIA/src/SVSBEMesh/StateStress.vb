' Gets the values of two variables at a point y along a one-dimensional state, by linear
' interpolation between the two end nodes of the first element whose span contains y. Zones and
' their elements are scanned in order, with column 0 of each node's data used as the position.
Imports SYMENIA.CalroTec.Geometry

Namespace SVSBEMesh
Public Class StateStress
    ''' <summary>
    ''' An index of -1 skips that output and leaves its ByRef value unchanged. Returns False if both
    ''' are -1 or no element spans y; otherwise it returns True at the first element found.
    ''' </summary>
    Public Shared Function GetStresses_aState_1D_V(ByVal y As Double, ByRef sy As Double, ByRef uw As Double, ByVal theState As OneState, ByVal indexSy As Integer, ByVal indexUw As Integer) As Boolean

        If indexSy = -1 AndAlso indexUw = -1 Then Return False

        Dim elmt, zoneIndex As Integer

        Dim Y1, Y2, dy As Double
        For zoneIndex = 0 To theState.Count - 1
            Dim aZone As Zoned = theState(zoneIndex)
            For elmt = 0 To aZone.ElementCount - 1
                Y1 = aZone.Datum(aZone.Node(elmt, 0), 0)
                Y2 = aZone.Datum(aZone.Node(elmt, 1), 0)
                dy = System.Math.Abs(Y2 - Y1)


                'x within the element
                If y >= Math.Min(Y1, Y2) AndAlso y <= Math.Max(Y1, Y2) Then
                    If indexSy <> -1 Then
                        '*********************************************
                        '  interpolate the stresses
                        'elemental stress
                        sy = aZone.Datum(aZone.Node(elmt, 0), indexSy) * System.Math.Abs(y - Y2) / dy +
                             aZone.Datum(aZone.Node(elmt, 1), indexSy) * System.Math.Abs(y - Y1) / dy
                    End If
                    If indexUw <> -1 Then
                        'elemental uw
                        uw = aZone.Datum(aZone.Node(elmt, 0), indexUw) * System.Math.Abs(y - Y2) / dy +
                             aZone.Datum(aZone.Node(elmt, 1), indexUw) * System.Math.Abs(y - Y1) / dy
                    End If


                    Return True
                End If
            Next
        Next

        Return False
    End Function


End Class
End Namespace
