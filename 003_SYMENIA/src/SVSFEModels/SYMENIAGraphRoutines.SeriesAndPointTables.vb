' Holds fixed lookup tables for charts: graph records, the series drawn on each graph, and the X/Y
' points of each series, all kept in shared ArrayLists. Two private fill routines append
' hard-coded point and series records, which are linked through Series_ID and carry a Graph_ID.
' Get_GraphLabels finds one graph record by Graph_ID and copies its titles, label sizes, grid pen
' styles, legend and log-axis settings into ByRef outputs. Get_NumSeries counts the series records
' for a Graph_ID. The fill routines only append and never clear, so each should run once, and
' Get_NumSeries reflects the series table only after Add_aa_Graph_Series_list has run.
Imports System.Drawing.Printing
Imports System
Imports SYMENIA.Utilities

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines
    ''' <summary>
    ''' Returns the shared series ArrayList itself, not a copy, because ArrayList is a reference
    ''' type. ReadOnly only stops callers from replacing the list. They can still Add, Remove or
    ''' reorder entries, and that changes what Get_NumSeries counts for every later caller.
    ''' </summary>
    Public Shared ReadOnly Property aa_Graph_Series_list() As ArrayList
        Get
            Return (_aa_Graph_Series_list)
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared list of graph records that Get_GraphLabels scans. As with the other two
    ''' properties, callers get the live list, so any edit they make is seen by every later lookup.
    ''' </summary>
    Public Shared ReadOnly Property aa_Graph_list() As ArrayList
        Get
            Return (_aa_Graph_list)
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared point list that Add_aa_Graph_Points_list fills. A point belongs to a
    ''' series through its Series_ID. Its own Graph_ID holds only -1 or 0, so grouping points by
    ''' graph has to go through the series table instead.
    ''' </summary>
    Public Shared ReadOnly Property aa_Graph_Points_list() As ArrayList
        Get
            Return (_aa_Graph_points_list)
        End Get
    End Property
    ''' <summary>
    ''' Appends 85 fixed point records to the point list in two blocks: Point_ID 1–40 with Graph_ID
    ''' -1, then Point_ID 41–87 with Graph_ID 0. Nothing is cleared first, so a second call adds all
    ''' 85 again with the same IDs. The order of the Add calls sets the order of each series' points
    ''' in the list.
    ''' </summary>
    Private Shared Sub Add_aa_Graph_Points_list()
        ' One local buffer is reused for every record. Each block below sets all five fields
        ' (Point_ID, Series_ID, Graph_ID, X, Y) before its Add, so nothing from the previous point
        ' carries into the next. A field added to the point type later would need setting in every
        ' block for the same reason.
        Dim aa_Graph_points_buffer As aa_Graph_points
        'LLPI Liq Ind
        aa_Graph_points_buffer.Point_ID = 1
        ' Series 1 and 2 each have a single point on Y = 0, at X = 0.002 and X = 0.075. No record
        ' in the series table uses Series_ID 1, 2 or 3, so these points have no Graph_ID other
        ' than their own.
        aa_Graph_points_buffer.Series_ID = 1
        ' Every point from here through Point_ID 40 carries Graph_ID -1. The series records take
        ' Graph_ID values 2, 3 and 9, so a point's Graph_ID never equals the Graph_ID of its
        ' series.
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.002
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 2
        aa_Graph_points_buffer.Series_ID = 2
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.075
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'phip Liq Ind with Vert 17
        aa_Graph_points_buffer.Point_ID = 4
        ' Series 3 is another single point, at (2, 0), on the same Y = 0 baseline as series 1 and
        ' 2.
        aa_Graph_points_buffer.Series_ID = 3
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 2
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'J Clay Liq vs PI
        aa_Graph_points_buffer.Point_ID = 5
        ' Series 5 is a straight diagonal from (0, 100) to (100, 0), a slope of -1. Series 18 in
        ' the second block repeats these same two end points.
        aa_Graph_points_buffer.Series_ID = 5
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 100.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 6
        aa_Graph_points_buffer.Series_ID = 5
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 100.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Jc A-line
        aa_Graph_points_buffer.Point_ID = 7
        ' Series 6 rises from (0, 85) to (10, 90), a slope of 0.5 per unit of X. Series 19 in the
        ' second block repeats these coordinates exactly.
        aa_Graph_points_buffer.Series_ID = 6
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 85.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 8
        aa_Graph_points_buffer.Series_ID = 6
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 10.0
        aa_Graph_points_buffer.Y = 90.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'CL-ML 
        aa_Graph_points_buffer.Point_ID = 9
        ' Series 7 runs from (0, 69) to (15, 85), a rise of 16 over 15 units of X. Its end point
        ' (15, 85) shares its Y value with series 6's start point. Series 20 repeats it.
        aa_Graph_points_buffer.Series_ID = 7
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 69.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 10
        aa_Graph_points_buffer.Series_ID = 7
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 15.0
        aa_Graph_points_buffer.Y = 85.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'ML or OL 
        aa_Graph_points_buffer.Point_ID = 11
        ' Series 8 has three points. It slopes from (0, 49) down to (28, 22), then drops straight
        ' down along X = 28 to the baseline at (28, 0). Series 21 repeats all three points.
        aa_Graph_points_buffer.Series_ID = 8
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 49.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 12
        aa_Graph_points_buffer.Series_ID = 8
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 22.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 13
        aa_Graph_points_buffer.Series_ID = 8
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'CL
        aa_Graph_points_buffer.Point_ID = 14
        ' Series 9 climbs steeply from (9, 41) to (9.6, 51) and then runs flat along Y = 51 to
        ' (20, 51). That end point is also the second point of series 11. Series 22 repeats it.
        aa_Graph_points_buffer.Series_ID = 9
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 9.0
        aa_Graph_points_buffer.Y = 41.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 15
        aa_Graph_points_buffer.Series_ID = 9
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 9.6
        aa_Graph_points_buffer.Y = 51.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 16
        aa_Graph_points_buffer.Series_ID = 9
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 51.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'CH 
        aa_Graph_points_buffer.Point_ID = 17
        ' Series 10 falls from (0, 20) to (12, 8), then drops vertically along X = 12 to (12, 0),
        ' matching the corner-then-baseline shape of series 8. Series 23 repeats it.
        aa_Graph_points_buffer.Series_ID = 10
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 20.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 18
        aa_Graph_points_buffer.Series_ID = 10
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 12.0
        aa_Graph_points_buffer.Y = 8.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 19
        aa_Graph_points_buffer.Series_ID = 10
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 12.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Elastic Silt H
        aa_Graph_points_buffer.Point_ID = 20
        ' Series 11 is a five-point path: down X = 20 from Y 80 to 51, a diagonal to (28, 45),
        ' flat to (40, 45), then up X = 40 to Y 59. Series 24 repeats it point for point.
        aa_Graph_points_buffer.Series_ID = 11
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 80.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 21
        aa_Graph_points_buffer.Series_ID = 11
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 51.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 22
        aa_Graph_points_buffer.Series_ID = 11
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 23
        aa_Graph_points_buffer.Series_ID = 11
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 24
        aa_Graph_points_buffer.Series_ID = 11
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 59.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Inorganic Silt M
        aa_Graph_points_buffer.Point_ID = 25
        ' Series 12 starts at (28, 45), which is also a point of series 11. It runs down to (28,
        ' 19), across to (40, 19), back up to (40, 45) and on to (55, 45). With series 11's
        ' segment from (28, 45) to (40, 45), it encloses the rectangle X 28–40, Y 19–45. Series 25
        ' repeats it.
        aa_Graph_points_buffer.Series_ID = 12
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 26
        aa_Graph_points_buffer.Series_ID = 12
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 19.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 27
        aa_Graph_points_buffer.Series_ID = 12
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 19.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 28
        aa_Graph_points_buffer.Series_ID = 12
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 29
        aa_Graph_points_buffer.Series_ID = 12
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 55.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Organic OH|MH
        aa_Graph_points_buffer.Point_ID = 30
        ' Series 13 is one straight segment from (20, 0) to (100, 59), a slope of about 0.74.
        ' Neither block repeats these coordinates anywhere else.
        aa_Graph_points_buffer.Series_ID = 13
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 31
        aa_Graph_points_buffer.Series_ID = 13
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 100.0
        aa_Graph_points_buffer.Y = 59.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'A-line
        aa_Graph_points_buffer.Point_ID = 32
        ' Series 14 is a vertical segment along X = 50 from Y 0 to Y 60.
        aa_Graph_points_buffer.Series_ID = 14
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 50.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 33
        aa_Graph_points_buffer.Series_ID = 14
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 50.0
        aa_Graph_points_buffer.Y = 60.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        '"CL-ML"
        aa_Graph_points_buffer.Point_ID = 34
        ' Series 15 is an open four-point path: left along Y = 4 from X 25 to 10, up to Y 7, then
        ' right along Y = 7 to X 30. It does not return to its start, so the shape is not a closed
        ' box.
        aa_Graph_points_buffer.Series_ID = 15
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 25.0
        aa_Graph_points_buffer.Y = 4.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 35
        aa_Graph_points_buffer.Series_ID = 15
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 10.0
        aa_Graph_points_buffer.Y = 4.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 36
        aa_Graph_points_buffer.Series_ID = 15
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 10.0
        aa_Graph_points_buffer.Y = 7.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 37
        aa_Graph_points_buffer.Series_ID = 15
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 30.0
        aa_Graph_points_buffer.Y = 7.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Action line
        aa_Graph_points_buffer.Point_ID = 38
        ' Series 17 forms a peak: up X = 40 from (40, 0) to (40, 19), then down to (59, 0). The
        ' point (40, 19) is also a corner of series 12. Series ID 16 is not used by any point or
        ' series record.
        aa_Graph_points_buffer.Series_ID = 17
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 39
        aa_Graph_points_buffer.Series_ID = 17
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 19.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 40
        aa_Graph_points_buffer.Series_ID = 17
        aa_Graph_points_buffer.Graph_ID = -1
        aa_Graph_points_buffer.X = 59.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)

        'Logarithmic with % on left axis
        aa_Graph_points_buffer.Point_ID = 41
        ' The second block starts here, and every point in it has Graph_ID 0. Series 18 gets only
        ' its first point here. Its second point is appended at Point_ID 68, after 26 other
        ' points, so one series' points need not sit next to each other in the list.
        aa_Graph_points_buffer.Series_ID = 18
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 100.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Clay L 
        aa_Graph_points_buffer.Point_ID = 42
        ' Series 19 through 25 copy the coordinates of series 6 through 12, in that order. An edit
        ' to a shape in one block does not reach its copy in the other block.
        aa_Graph_points_buffer.Series_ID = 19
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 85.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 43
        aa_Graph_points_buffer.Series_ID = 19
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 10.0
        aa_Graph_points_buffer.Y = 90.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'CL-ML
        aa_Graph_points_buffer.Point_ID = 44
        ' Same two points as series 7: (0, 69) to (15, 85).
        aa_Graph_points_buffer.Series_ID = 20
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 69.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 45
        aa_Graph_points_buffer.Series_ID = 20
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 15.0
        aa_Graph_points_buffer.Y = 85.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'ML|OL 
        aa_Graph_points_buffer.Point_ID = 46
        ' Same three points as series 8, including the vertical drop along X = 28 to the baseline.
        aa_Graph_points_buffer.Series_ID = 21
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 49.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 47
        aa_Graph_points_buffer.Series_ID = 21
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 22.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 48
        aa_Graph_points_buffer.Series_ID = 21
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'CL
        aa_Graph_points_buffer.Point_ID = 49
        ' Same path as series 9: the steep rise to (9.6, 51) and then the flat run to (20, 51).
        aa_Graph_points_buffer.Series_ID = 22
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 9.0
        aa_Graph_points_buffer.Y = 41.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 50
        aa_Graph_points_buffer.Series_ID = 22
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 9.6
        aa_Graph_points_buffer.Y = 51.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 51
        aa_Graph_points_buffer.Series_ID = 22
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 51.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        ' CH
        aa_Graph_points_buffer.Point_ID = 52
        ' Same path as series 10: the diagonal to (12, 8) and then the drop to (12, 0).
        aa_Graph_points_buffer.Series_ID = 23
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 0.0
        aa_Graph_points_buffer.Y = 20.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 53
        aa_Graph_points_buffer.Series_ID = 23
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 12.0
        aa_Graph_points_buffer.Y = 8.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 54
        aa_Graph_points_buffer.Series_ID = 23
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 12.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'elastic Silt
        aa_Graph_points_buffer.Point_ID = 55
        ' Same five points as series 11, so it still meets series 22 at (20, 51) and series 25 at
        ' (28, 45).
        aa_Graph_points_buffer.Series_ID = 24
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 80.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 56
        aa_Graph_points_buffer.Series_ID = 24
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 51.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 57
        aa_Graph_points_buffer.Series_ID = 24
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 58
        aa_Graph_points_buffer.Series_ID = 24
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 59
        aa_Graph_points_buffer.Series_ID = 24
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 59.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Inorganic Silt
        aa_Graph_points_buffer.Point_ID = 60
        ' Same five points as series 12, which again close the X 28–40, Y 19–45 rectangle together
        ' with series 24.
        aa_Graph_points_buffer.Series_ID = 25
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 61
        aa_Graph_points_buffer.Series_ID = 25
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 19.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 62
        aa_Graph_points_buffer.Series_ID = 25
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 19.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 63
        aa_Graph_points_buffer.Series_ID = 25
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 64
        aa_Graph_points_buffer.Series_ID = 25
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 55.0
        aa_Graph_points_buffer.Y = 45.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'Organic OH\MH
        aa_Graph_points_buffer.Point_ID = 65
        ' These coordinates are the peak of series 17, (40, 0) to (40, 19) to (59, 0). They are
        ' not the segment of series 13.
        aa_Graph_points_buffer.Series_ID = 26
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 66
        aa_Graph_points_buffer.Series_ID = 26
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 19.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 67
        aa_Graph_points_buffer.Series_ID = 26
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 59.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'left y-axis
        aa_Graph_points_buffer.Point_ID = 68
        ' Second point of series 18, completing the diagonal from (0, 100) to (100, 0), the same
        ' line as series 5. Any code gathering one series' points must scan the whole list rather
        ' than stop at the first point with a different Series_ID.
        aa_Graph_points_buffer.Series_ID = 18
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 100.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        ' Soil type labels
        aa_Graph_points_buffer.Point_ID = 69
        ' From here each label series has exactly one point, the anchor position for that series'
        ' Label text. For example, series 27 at (5, 87) carries the label "Sa". Point_ID 72 is
        ' skipped between 71 and 73.
        aa_Graph_points_buffer.Series_ID = 27
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 5.0
        aa_Graph_points_buffer.Y = 87.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 70
        aa_Graph_points_buffer.Series_ID = 28
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 10.0
        aa_Graph_points_buffer.Y = 62.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 71
        aa_Graph_points_buffer.Series_ID = 29
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 28.0
        aa_Graph_points_buffer.Y = 55.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 73
        aa_Graph_points_buffer.Series_ID = 30
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 45.0
        aa_Graph_points_buffer.Y = 43.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 74
        aa_Graph_points_buffer.Series_ID = 31
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 20.0
        aa_Graph_points_buffer.Y = 38.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 75
        aa_Graph_points_buffer.Series_ID = 32
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 33.0
        aa_Graph_points_buffer.Y = 30.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 76
        aa_Graph_points_buffer.Series_ID = 33
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 52.0
        aa_Graph_points_buffer.Y = 26.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 77
        ' Series 34 at (12, 18) is the anchor for label "Si L". The remaining anchors up to series
        ' 38, at (5, 77), belong to series records with Graph_ID 9.
        aa_Graph_points_buffer.Series_ID = 34
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 12.0
        aa_Graph_points_buffer.Y = 18.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 78
        aa_Graph_points_buffer.Series_ID = 35
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 34.0
        aa_Graph_points_buffer.Y = 8.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 79
        aa_Graph_points_buffer.Series_ID = 36
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 48.0
        aa_Graph_points_buffer.Y = 0.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 80
        aa_Graph_points_buffer.Series_ID = 37
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 7.0
        aa_Graph_points_buffer.Y = 2.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 81
        aa_Graph_points_buffer.Series_ID = 38
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 5.0
        aa_Graph_points_buffer.Y = 77.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 82
        ' Series 39–43 anchor labels whose series records carry Graph_ID 3, yet these points still
        ' carry Graph_ID 0 like the graph-9 anchors above. For example, "CL-ML" sits at (15, 2)
        ' and "CH" at (70, 40).
        aa_Graph_points_buffer.Series_ID = 39
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 15.0
        aa_Graph_points_buffer.Y = 2.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 83
        aa_Graph_points_buffer.Series_ID = 40
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 3.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 84
        aa_Graph_points_buffer.Series_ID = 41
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 70.0
        aa_Graph_points_buffer.Y = 10.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 85
        aa_Graph_points_buffer.Series_ID = 42
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 40.0
        aa_Graph_points_buffer.Y = 20.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        aa_Graph_points_buffer.Point_ID = 86
        aa_Graph_points_buffer.Series_ID = 43
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 70.0
        aa_Graph_points_buffer.Y = 40.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
        'A-line labels
        aa_Graph_points_buffer.Point_ID = 87
        ' Series 45 anchors the "A-Line" label at (90, 52). No point or series record uses
        ' Series_ID 44.
        aa_Graph_points_buffer.Series_ID = 45
        aa_Graph_points_buffer.Graph_ID = 0
        aa_Graph_points_buffer.X = 90.0
        aa_Graph_points_buffer.Y = 52.0
        _aa_Graph_points_list.Add(aa_Graph_points_buffer)
    End Sub
    ''' <summary>
    ''' Appends 39 fixed series records: 9 with Graph_ID 2, 9 with Graph_ID 3 and 21 with Graph_ID
    ''' 9. It never clears the list, so a second call doubles every count that Get_NumSeries
    ''' returns.
    ''' </summary>
    Private Shared Sub Add_aa_Graph_Series_list()
        ' As with the points, one buffer is reused. Every block sets all eight fields before Add,
        ' so no Label or Label_Location carries over from one record to the next.
        Dim aa_Graph_Series_buffer As aa_Graph_Series
        '"LLPI Liq Ind"
        aa_Graph_Series_buffer.Series_ID = 5
        aa_Graph_Series_buffer.Graph_ID = 2
        ' Legend "", Line_Type 0, Symbol_Type 14 and Color_Type 1 are the same on every record in
        ' this table. Only Series_ID, Graph_ID, Label and Label_Location differ between series.
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        ' Label_Location is -1 on every record whose Label is empty and 7 on every record that has
        ' label text. Keep that pairing when adding a series.
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        'Alternate Liq Ind (not necessary for certain FORMS)
        aa_Graph_Series_buffer.Series_ID = 6
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"phi LIQ IND"
        aa_Graph_Series_buffer.Series_ID = 7
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        '"J Clay Liq"
        aa_Graph_Series_buffer.Series_ID = 8
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Jc A-line"
        aa_Graph_Series_buffer.Series_ID = 9
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        '"CL-ML"
        aa_Graph_Series_buffer.Series_ID = 10
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"ML or OL"
        aa_Graph_Series_buffer.Series_ID = 11
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"CL"
        aa_Graph_Series_buffer.Series_ID = 12
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"OH or MH"
        aa_Graph_Series_buffer.Series_ID = 13
        ' Series 13, 14 and 15 switch to Graph_ID 3. Their points carry Graph_ID -1, like the rest
        ' of the first point block.
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"A-line"
        aa_Graph_Series_buffer.Series_ID = 14
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"CL-ML"
        aa_Graph_Series_buffer.Series_ID = 15
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Action Line"
        aa_Graph_Series_buffer.Series_ID = 17
        ' Series 17 returns to Graph_ID 2, which gives that graph 9 records in total: series 5–12
        ' and 17.
        aa_Graph_Series_buffer.Graph_ID = 2
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        ' O Cell
        aa_Graph_Series_buffer.Series_ID = 18
        ' Series 18 through 38 all use Graph_ID 9, which gives Get_NumSeries(9) a result of 21.
        ' Their points are all in the Graph_ID 0 block.
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Clay L",
        aa_Graph_Series_buffer.Series_ID = 19
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"CL-ML",
        aa_Graph_Series_buffer.Series_ID = 20
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"ML|OL" 
        aa_Graph_Series_buffer.Series_ID = 21
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"CL"
        aa_Graph_Series_buffer.Series_ID = 22
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"CH"
        aa_Graph_Series_buffer.Series_ID = 23
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Elastic Silt H",
        aa_Graph_Series_buffer.Series_ID = 24
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Inorganic Silt M",
        aa_Graph_Series_buffer.Series_ID = 25
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Organic OH|MH"
        aa_Graph_Series_buffer.Series_ID = 26
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = ""
        aa_Graph_Series_buffer.Label_Location = -1
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Sa",
        aa_Graph_Series_buffer.Series_ID = 27
        ' The first series with label text. Its single anchor point (Point_ID 69) sits at (5, 87).
        ' Series 27 through 38 all follow this pattern under Graph_ID 9.
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Sa"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Sa|L",
        aa_Graph_Series_buffer.Series_ID = 28
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Sa L"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Sa|C-L",
        aa_Graph_Series_buffer.Series_ID = 29
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Sa C L"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Sa|C",
        aa_Graph_Series_buffer.Series_ID = 30
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Sa C"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"L",
        aa_Graph_Series_buffer.Series_ID = 31
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "L"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"C|L",
        aa_Graph_Series_buffer.Series_ID = 32
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "C L"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"C",
        aa_Graph_Series_buffer.Series_ID = 33
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "C"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Si|L",
        aa_Graph_Series_buffer.Series_ID = 34
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Si L"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Si|C-L",
        aa_Graph_Series_buffer.Series_ID = 35
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Si C L"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Si|C",
        aa_Graph_Series_buffer.Series_ID = 36
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Si C"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"Si",
        aa_Graph_Series_buffer.Series_ID = 37
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "Si"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
        '"L|Sa",
        aa_Graph_Series_buffer.Series_ID = 38
        aa_Graph_Series_buffer.Graph_ID = 9
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "L Sa"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        ' Series 39–43 are label series for Graph_ID 3, each anchored by one point from Point_ID
        ' 82 to 86. They raise that graph's count from 3 to 8, and series 45 makes it 9.
        aa_Graph_Series_buffer.Series_ID = 39
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "CL-ML"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        aa_Graph_Series_buffer.Series_ID = 40
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "ML or OL"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        aa_Graph_Series_buffer.Series_ID = 41
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "OH or MH"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        aa_Graph_Series_buffer.Series_ID = 42
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "CL"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        aa_Graph_Series_buffer.Series_ID = 43
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "CH"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)

        'A-line labels
        aa_Graph_Series_buffer.Series_ID = 45
        aa_Graph_Series_buffer.Graph_ID = 3
        aa_Graph_Series_buffer.Legend = ""
        aa_Graph_Series_buffer.Line_Type = 0
        aa_Graph_Series_buffer.Symbol_Type = 14
        aa_Graph_Series_buffer.Color_Type = 1
        aa_Graph_Series_buffer.Label = "A-Line"
        aa_Graph_Series_buffer.Label_Location = 7
        _aa_Graph_Series_list.Add(aa_Graph_Series_buffer)
    End Sub
    ''' <summary>
    ''' Finds the first graph record whose Graph_ID equals nGraphIndex and copies 18 of its fields
    ''' into the ByRef outputs, returning True. If no record matches, it returns False. The search
    ''' is a linear scan, so cost grows with the number of graph records.
    ''' </summary>
    Public Shared Function Get_GraphLabels(ByVal nGraphIndex As Integer, ByRef sTitle As String, ByRef TitleSize As Integer, ByRef sXLabel As String, ByRef XLabelUnits As String, ByRef XLabelSize As Integer, ByRef XMajGridPenStyle As Integer, ByRef XMinGridPenStyle As Integer, ByRef sYLabel As String, ByRef YLabelUnits As String, ByRef YLabelSize As Integer, ByRef YMajGridPenStyle As Integer, ByRef YMinGridPenStyle As Integer, ByRef sZLabel As String, ByRef nLegend As Boolean, ByRef nLegendPosition As Integer, ByRef xLog As Boolean, ByRef yLog As Boolean, ByRef sFootnote As String) As Boolean
        ' Five strings are reset to "" and nLegendPosition to 6 before the search, so a miss still
        ' leaves them defined. The other 12 outputs (title and axis sizes, grid pen styles, units,
        ' nLegend, xLog, yLog) are set only on a match and otherwise keep the caller's values.
        sTitle = ""
        sXLabel = ""
        sYLabel = ""
        sZLabel = ""
        sFootnote = ""
        nLegendPosition = 6
        Dim aa_Graph_buffer As aa_Graph
        Dim i As Integer
        ' The loop goes through the aa_Graph_list property, which returns the same list as the
        ' field. An empty list skips the loop and returns False. The Return inside the loop means
        ' a later record with the same Graph_ID is never read.
        For i = 0 To aa_Graph_list.Count - 1
            ' CType converts the stored Object back to aa_Graph. An element of any other type in
            ' the list throws InvalidCastException and ends the lookup.
            aa_Graph_buffer = CType(aa_Graph_list(i), aa_Graph)
            If aa_Graph_buffer.Graph_ID = nGraphIndex Then
                sTitle = aa_Graph_buffer.Title
                TitleSize = aa_Graph_buffer.Title_Size
                sXLabel = aa_Graph_buffer.X_Label
                XLabelSize = aa_Graph_buffer.X_Label_Size
                XMajGridPenStyle = aa_Graph_buffer.X_Major_Grid_Pen_Style
                XMinGridPenStyle = aa_Graph_buffer.X_Minor_Grid_Pen_Style
                sYLabel = aa_Graph_buffer.Y_Label
                YLabelSize = aa_Graph_buffer.Y_Label_Size
                YMajGridPenStyle = aa_Graph_buffer.Y_Major_Grid_Pen_Style
                YMinGridPenStyle = aa_Graph_buffer.Y_Minor_Grid_Pen_Style
                sZLabel = aa_Graph_buffer.Z_Label
                ' The record's Legend value goes to the Boolean nLegend. Legend_Placement then
                ' replaces the default position of 6 set above.
                nLegend = aa_Graph_buffer.Legend
                nLegendPosition = aa_Graph_buffer.Legend_Placement
                xLog = aa_Graph_buffer.X_Log
                yLog = aa_Graph_buffer.Y_Log
                sFootnote = aa_Graph_buffer.Footnote
                ' Both unit strings are assigned only here, on a match. Because they are not reset
                ' at entry, a caller that ignores the False result would read whatever units it
                ' passed in.
                XLabelUnits = aa_Graph_buffer.X_Label_Units
                YLabelUnits = aa_Graph_buffer.Y_Label_Units
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Counts series records whose Graph_ID equals nGraphIndex, by scanning the whole series list.
    ''' With the table filled once, 2 gives 9, 3 gives 9, 9 gives 21, and any other value, including
    ''' the point Graph_IDs -1 and 0, gives 0.
    ''' </summary>
    Public Shared Function Get_NumSeries(ByVal nGraphIndex As Integer) As Integer
        Dim i As Integer
        Dim nCount As Integer = 0
        For i = 0 To aa_Graph_Series_list.Count - 1
            ' Only series records are compared, never points. Series 1, 2 and 3, which exist only
            ' as points, are never counted for any graph.
            If CType(aa_Graph_Series_list(i), aa_Graph_Series).Graph_ID = nGraphIndex Then
                nCount = nCount + 1
            End If
        Next
        ' Returns 0 rather than failing when nothing matches or the list is empty.
        Return nCount
    End Function
End Class
End Namespace
