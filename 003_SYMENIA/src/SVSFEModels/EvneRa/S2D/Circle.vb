Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SVSFEModels.EvneRa.S2D
''' <summary>
''' This class calculates/processes a circle with three given points
''' </summary>
Public Class Circle
    ''' <summary>
    ''' A radius of -1 means no circle was formed.
    ''' </summary>
    Private m_dRadius As Double
    Private m_Center As SIMPLE_2D_POINT_D

    ''' <summary>
    ''' Empty constructor use Getting/Setting methods
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        m_dRadius = -1

    End Sub
    ''' <summary>
    ''' Overloaded constructor 
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <remarks>This constructor calls GetOneCircleWithThreePoints method.</remarks>
    Sub New(ByVal pt1 As SIMPLE_2D_POINT_D, ByVal pt2 As SIMPLE_2D_POINT_D, ByVal pt3 As SIMPLE_2D_POINT_D)
        Me.GetOneCircleWithThreePoints(pt1, pt2, pt3)
    End Sub
    ''' <summary>
    ''' check if 3 points are not on the same straight line
    ''' if a circle cannot be formed under the above conditions, get the one circle
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <remarks></remarks>
    Public Sub GetOneCircleWithThreePoints(ByVal pt1 As SIMPLE_2D_POINT_D, ByVal pt2 As SIMPLE_2D_POINT_D, ByVal pt3 As SIMPLE_2D_POINT_D)
        ' The circle through three points does not depend on their order, so orderings are tried
        ' until IsPerpendicular returns False. Example: (0,0),(1,0),(1,1) fails the first four
        ' orders. The order (1,1),(1,0),(0,0) is accepted and gives center (0.5,0.5), radius
        ' 0.707.
        If IsPerpendicular(pt1, pt2, pt3) = False Then
            CalcCircle(pt1, pt2, pt3)
            Return
        End If
        If IsPerpendicular(pt1, pt3, pt2) = False Then
            CalcCircle(pt1, pt3, pt2)
            Return
        End If
        If IsPerpendicular(pt2, pt1, pt3) = False Then
            CalcCircle(pt2, pt1, pt3)
            Return
        End If
        If IsPerpendicular(pt2, pt3, pt1) = False Then
            CalcCircle(pt2, pt3, pt1)
            Return
        End If
        If IsPerpendicular(pt3, pt2, pt1) = False Then
            CalcCircle(pt3, pt2, pt1)
            Return
        End If
        If IsPerpendicular(pt3, pt1, pt2) = False Then
            CalcCircle(pt3, pt1, pt2)
            Return
        End If

        ' none of the this space forms a circle
        m_dRadius = -1

    End Sub
    ''' <summary>
    ''' Check if 3 points are not on the same stright line in Autocad way
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPerpendicular(ByVal pt1 As SIMPLE_2D_POINT_D, ByVal pt2 As SIMPLE_2D_POINT_D, ByVal pt3 As SIMPLE_2D_POINT_D) As Boolean
        'Unit: meter
        ' even if the three point are on the straight line but within the EqualLimit deviation
        ' we assume it can be in the same circle
        Dim dy1 As Double = pt2.Y - pt1.Y
        Dim dx1 As Double = pt2.X - pt1.X
        Dim dy2 As Double = pt3.Y - pt2.Y
        Dim dx2 As Double = pt3.X - pt2.X
        ' True means this order has a horizontal or vertical segment. CalcCircle divides by dx1,
        ' dx2 and k1, so it cannot use that order. The exception is vertical followed by
        ' horizontal, which CalcCircle handles as a right angle.
        If Math.Abs(dx1) <= Constant.EqualLimit AndAlso Math.Abs(dy2) <= Constant.EqualLimit Then
            Return False 'Vertical then horizontal segment: a circle can be formed
        ElseIf Math.Abs(dy1) <= Constant.EqualLimit Then
            Return True
        ElseIf Math.Abs(dy2) <= Constant.EqualLimit Then
            Return True
        ElseIf Math.Abs(dx1) <= Constant.EqualLimit Then
            Return True
        ElseIf Math.Abs(dx2) <= Constant.EqualLimit Then
            Return True
        Else : Return False
        End If
    End Function
    ''' <summary>
    ''' given the 3 points , calculate the center and radius
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <returns></returns>
    Public Function CalcCircle(ByVal pt1 As SIMPLE_2D_POINT_D _
                               , ByVal pt2 As SIMPLE_2D_POINT_D _
                               , ByVal pt3 As SIMPLE_2D_POINT_D) As Double
        Dim dy1 As Double = pt2.Y - pt1.Y
        Dim dx1 As Double = pt2.X - pt1.X
        Dim dy2 As Double = pt3.Y - pt2.Y
        Dim dx2 As Double = pt3.X - pt2.X
        ' The right angle is at pt2, so pt1-pt3 is a diameter. The center is its midpoint, built
        ' from pt2's coordinates, which match within EqualLimit.
        If Math.Abs(dx1) <= Constant.EqualLimit AndAlso Math.Abs(dy2) <= Constant.EqualLimit Then
            'If pt1-pt2 is vertical and pt2-pt3 is horizontal, the center is the middle of pt1 and pt3
            m_Center.X = 0.5 * (pt2.X + pt3.X)
            m_Center.Y = 0.5 * (pt1.Y + pt2.Y)
            m_dRadius = SYMENIAUtilities.Geometry.DistanceBetween2Points(m_Center, pt1)
            Return m_dRadius
        Else
            Dim k1 As Double = dy1 / dx1
            Dim k2 As Double = dy2 / dx2
            ' Equal slopes mean the points are collinear. m_dRadius is set to -1 and returned,
            ' and m_Center is left as it was.
            If Math.Abs(k1 - k2) <= Constant.EqualLimit Then
                m_dRadius = -1
                Return -1
            Else
                ' The center point of the circle 
                m_Center.X = (k1 * k2 * (pt1.Y - pt3.Y) + k2 * (pt1.X + pt2.X) - k1 * (pt2.X + pt3.X)) / (2.0# * (k2 - k1))
                m_Center.Y = -1.0# * (m_Center.X - (pt1.X + pt2.X) / 2.0#) / k1 + (pt1.Y + pt2.Y) / 2.0#
                ' The radius is the distance between center point to the first point
                m_dRadius = SYMENIAUtilities.Geometry.DistanceBetween2Points(m_Center, pt1)
                Return m_dRadius
            End If
        End If
    End Function

    Public Function GetCenter() As SIMPLE_2D_POINT_D
        Return Me.m_Center
    End Function

    Public Function GetRadius() As Double
        Return m_dRadius
    End Function

    Public Shared Sub CalculateCircleLineIntersectedAngles(ByVal cx As Double _
                                              , ByVal cy As Double _
                                              , ByVal LeftPoint As SIMPLE_2D_POINT_D _
                                              , ByVal RightPoint As SIMPLE_2D_POINT_D _
                                              , ByRef AngleLeft As Double _
                                              , ByRef AngleRight As Double)
        Dim DX As Double
        Dim DY As Double
        ' Each angle is measured around (cx,cy) and mapped into its quadrant using 1.57, 3.14,
        ' 4.71 and 6.28 in place of multiples of Math.PI. AngleRight is then raised by 6.28 where
        ' needed so that it is never below AngleLeft. Example: center (0,0), left (-1,1) gives
        ' 2.355, and right (1,1) gives 0.785 + 6.28 = 7.065.
        DX = LeftPoint.X - cx
        DY = LeftPoint.Y - cy

        If DX <> 0 Then
            AngleLeft = CSng(Math.Atan(Math.Abs(DY) / Math.Abs(DX)))
        ElseIf DY > 0 Then
            AngleLeft = 1.57
        ElseIf DY < 0 Then
            AngleLeft = 1.57
        End If

        If DY >= 0 And DX >= 0 Then
            AngleLeft = AngleLeft
        ElseIf DY < 0 And DX >= 0 Then
            AngleLeft = 6.28 - AngleLeft
        ElseIf DY < 0 And DX < 0 Then
            AngleLeft = 3.14 + AngleLeft
        ElseIf DY >= 0 And DX < 0 Then
            AngleLeft = 3.14 - AngleLeft
        End If

        DX = RightPoint.X - cx
        DY = RightPoint.Y - cy
        If DX <> 0 Then
            AngleRight = Math.Atan(Math.Abs(DY) / Math.Abs(DX))
        ElseIf DY > 0 Then
            AngleRight = 1.57
        ElseIf DY < 0 Then
            AngleRight = 1.57
        End If

        If DY >= 0 And DX >= 0 Then
            AngleRight = AngleRight
        ElseIf DY < 0 And DX >= 0 Then
            AngleRight = 6.28 - AngleRight
        ElseIf DY < 0 And DX < 0 Then
            AngleRight = 3.14 + AngleRight
        ElseIf DY >= 0 And DX < 0 Then
            AngleRight = 3.14 - AngleRight
        End If

        If AngleRight < AngleLeft Then
            AngleRight = 6.28F + AngleRight
        End If

    End Sub

End Class
End Namespace
