Imports SYMENIA.CalroTec
Imports SYMENIA.SVSCAD

Namespace SVSFEModels.EvneRa.SAFE
''' <summary>
''' SerializableAttribute does not carry over to nested types, so each nested class and the enum
''' declare their own.
''' </summary>
<Serializable()> _
Public Class SAFEDEF

#Region "Structures and Constants for the SAFE mode"

    ''' <summary>
    ''' Class Name:
    ''' This class is the data structure used to store the parameter values related with the surface of
    ''' search, i.e. the restriction for an oulined area in the probable location of the slide.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class SEARCH_BOUNDARY_SAFE : Implements ICloneable


        ''' <summary>
        ''' The parameters defining a surface of search are based on a concept based on 7 points (P1-P7).
        ''' SB1X, SB4X, SB5X, SB6X, SB1Y, SB3Y and SB5Y are parameters related with the 7 points, wile SBVX
        ''' and SBVY are refered to the vertical lines.
        ''' </summary>
        ''' <remarks></remarks>
        Public SB1X As Double '' P1.X 
        Public SB4X As Double '' P4.X 
        Public SB5X As Double '' P5.X 
        Public SB6X As Double '' P6.X 

        Public SB1Y As Double '' P1.Y 
        Public SB3Y As Double '' P3.Y 
        Public SB5Y As Double '' P5.Y 

        Public SBVX As Double '' vertical.X
        Public SBVY As Double '' vertical.Y

        ''' <summary>
        ''' An array of SIMPLE_2D_POINT_D to store coordinates of searchboundary points. The possible values
        ''' are points(0) as reference point and points(1) to points(6) as searchboundary points. The selected
        ''' search boundary point can be moved and other parameters like X and Y values will also move accordingly.
        ''' </summary>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlArrayItem("Point")> Public points(6) As Geometry.SIMPLE_2D_POINT_D

        ''' <summary>
        ''' A boolean to check whether the surface of search as defined is displayed in the view window not.
        ''' </summary>
        ''' <remarks></remarks>
        Public ShowSearchBoundary As Boolean

        ''' <summary>
        ''' A boolean to check the value of a searchboundary is locked or not
        ''' </summary>
        ''' <remarks></remarks>
        Public LockSearchBoundary As Boolean

        ''' <summary>
        ''' A boolean to check whether this searchboundary is Selected in the view window.
        ''' </summary>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlElement("Selected")> Public blnSelected As Boolean


        ''' <summary>
        ''' This value shows the latest selected point from the array of points
        ''' </summary>
        ''' <remarks></remarks>
        Public selectedPointIndex As Integer

        ''' <summary>
        ''' Color, width and style of the searchboundary
        ''' </summary>
        ''' <remarks></remarks>
        Public LineStroke As CADDEF.LINE_STROKE


        ''' <summary>
        ''' To create a new SEARCH_BOUNDARY_SAFE Structure
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            ' A new boundary starts visible, unselected and unlocked, with a light gray dotted
            ' stroke of weight 2.
            Me.ShowSearchBoundary = True
            Me.blnSelected = False
            ' -1 means no point is selected; valid indices are 0 to 6.
            Me.selectedPointIndex = -1
            Me.LockSearchBoundary = False
            Me.LineStroke = New CADDEF.LINE_STROKE
            Me.LineStroke.LineColor = Color.LightGray
            Me.LineStroke.LineWeight = 2
            Me.LineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.DOTTED '20090416, line type
        End Sub

        ''' <summary>
        ''' To clone up a new SEARCH_BOUNDARY_SAFE Structure
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' The clone starts from the constructor defaults and overwrites only the fields listed
            ' here, so any field not copied keeps its default.
            Dim sb_safe As New SEARCH_BOUNDARY_SAFE
            sb_safe.blnSelected = Me.blnSelected
            sb_safe.LineStroke = Me.LineStroke
            sb_safe.LockSearchBoundary = Me.LockSearchBoundary
            ' The clone gets its own seven-element points array (the reference point plus six
            ' boundary points), so replacing an element in one array does not affect the other.
            For i As Integer = 0 To 6
                sb_safe.points(i) = Me.points(i)
            Next
            sb_safe.SB1X = Me.SB1X
            sb_safe.SB1Y = Me.SB1Y
            sb_safe.SB3Y = Me.SB3Y
            sb_safe.SB4X = Me.SB4X
            sb_safe.SB5X = Me.SB5X
            sb_safe.SB5Y = Me.SB5Y
            sb_safe.SB6X = Me.SB6X
            sb_safe.SBVX = Me.SBVX
            sb_safe.SBVY = Me.SBVY
            sb_safe.selectedPointIndex = Me.selectedPointIndex
            sb_safe.ShowSearchBoundary = Me.ShowSearchBoundary
            Return sb_safe
        End Function
    End Class


    ''' <summary>
    ''' The data structure OUTPUT_DATA_SAFE defines the information of
    ''' output data from the analysis. This data can then be plotted
    ''' against the distance, x or z of the critical slice
    '''
    ''' The values in each ArrayList are all "slice-based and
    ''' not normalized over its width."
    '''</summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class OUTPUT_DATA_SAFE
        '''<summary>
        ''' X-coordinate of the center of slice
        '''</summary>
        Public XList As ArrayList = New ArrayList

        '''<summary>
        ''' Distance of sliding mass from left to the center of slice
        ''' Note that a negative value of DistanceList indicates the
        ''' slice is located outside of the material range
        ''' </summary>
        Public DistanceList As ArrayList = New ArrayList()

        '''<summary>
        ''' Angle between the positive direction of X-axis and the normal vector of the sliding surface
        ''' The value ranges from 0 to 180 degree
        ''' </summary>
        Public Alpha_SegmentAngleList As ArrayList = New ArrayList()

        '''<summary>
        ''' Resultant resistant (shear) force
        ''' </summary>
        Public tr_ShearResList As ArrayList = New ArrayList()

        '''<summary>
        ''' Resultant actuating (shear) force
        ''' </summary>
        Public ts_ActShearForceList As ArrayList = New ArrayList()

        '''<summary>
        ''' Average shear (strength) between slices
        ''' </summary>
        Public sr_ShearStrengthList As ArrayList = New ArrayList()

        '''<summary>
        ''' Average actuating (shear) stress
        ''' </summary>
        Public sa_ActShearStressList As ArrayList = New ArrayList()

        ' Soil Properties Information

        '''<summary>
        ''' Unit weights of the soil materials
        '''</summary>
        Public UWList As ArrayList = New ArrayList()

        '''<summary>
        ''' Cohesion of the soil materials
        '''</summary>
        Public cList As ArrayList = New ArrayList()

        '''<summary>
        ''' Friction angle of the soil materials
        '''</summary>
        Public phiList As ArrayList = New ArrayList()

        '''<summary>
        ''' Friction angle due to matric suction of the soil materials
        '''</summary>
        Public phibList As ArrayList = New ArrayList()
        '''<summary>
        ''' X-component of the normal stress
        '''</summary>
        Public sxList As ArrayList = New ArrayList()

        '''<summary>
        ''' Y-component of the normal stress
        '''</summary>
        Public syList As ArrayList = New ArrayList()

        '''<summary>
        ''' XY-component of the shear stress
        '''</summary>
        Public sxyList As ArrayList = New ArrayList()

        '''<summary>
        ''' Type of graph selected by user
        '''</summary>
        Public GraphType As GRAPH_TYPE_SAFE = GRAPH_TYPE_SAFE.sx

        '''<summary>
        ''' Distance/Elevation parameter to indicate if is distance "at gravity center" or elevations
        ''' </summary>
        Public blnDistance As Boolean = True

    End Class
    ''' <summary>
    ''' The enumerated values defining the type of data to plot
    ''' versus the critical slice location or values (z)
    '''
    ''' 20090409: Add more parameters per Review sheet.
    ''' 20090723: remove bad parameters, retain good parameters
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Enum GRAPH_TYPE_SAFE
        ''' <summary>
        ''' Members take the values 0 to 10 in this order. Inserting or reordering members changes
        ''' the numbers that binary serialization stores for GraphType. XmlSerializer writes the
        ''' names instead, so renaming a member breaks saved XML.
        ''' </summary>
        sx
        sy
        sxy
        uw
        c
        phi
        alpha
        tr
        ts
        sr
        sa
    End Enum


#End Region

End Class

End Namespace
