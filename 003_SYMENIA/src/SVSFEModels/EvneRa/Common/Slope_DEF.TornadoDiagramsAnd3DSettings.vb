Imports System.Drawing
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSCAD.CADDEF

Namespace SVSFEModels.EvneRa.Common
Partial Public Class Slope_DEF


    ''' <summary>
    ''' 2014.03.23
    ''' </summary>
    Partial Public Class PEM_BaseTornadoDiagram


        ''' <summary>
        ''' (20225) "xPlus" is XML array
        ''' </summary>
        ''' <remarks>[(2,4) of xPlus][4.2][1.2][2.3][4.3][2][4]</remarks>
        <XmlArray("xPlus"), XmlArrayItem("P")> _
        Public Property XML_xPlus As Double()
            Get
                If IsNothing(xPlus) = False Then
                    ' The 2D array is flattened row by row, and two extra slots at the end hold
                    ' its upper bounds, so the length is rows * cols + 2. Example: xPlus(1, 2)
                    ' holds 2 x 3 = 6 values, so the flat array has 8 elements.
                    Dim tempArray() As Double = New Double((UBound(xPlus, 1) + 1) * (UBound(xPlus, 2) + 1) + 2) {}

                    For j As Integer = 0 To UBound(xPlus, 1)
                        For i As Integer = 0 To UBound(xPlus, 2)
                            ' Element (j, i) is stored at j * cols + i, where cols = UBound(xPlus,
                            ' 2) + 1. The setter reads it back with the same formula, so the two
                            ' must change together.
                            tempArray(j * (UBound(xPlus, 2) + 1) + i) = xPlus(j, i)
                        Next
                    Next

                    ' The last slot holds the first-dimension upper bound and the slot before it
                    ' holds the second. In the 2 x 3 example, tempArray(7) = 1 and tempArray(6) =
                    ' 2. The setter reads them in this order, so swapping them transposes the
                    ' shape on load.
                    tempArray(UBound(tempArray, 1)) = CDbl(UBound(xPlus, 1))
                    tempArray(UBound(tempArray, 1) - 1) = CDbl(UBound(xPlus, 2))

                    Return tempArray
                Else
                    ' Returning Nothing makes the serializer leave the element out. On load the
                    ' setter is then never called, and the field stays Nothing.
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                ' The shape comes only from the two trailing slots. The values before them must
                ' number (Index1 + 1) * (Index2 + 1), or the loop reads the bound slots as data or
                ' runs past the end.
                Dim Index1 As Integer = CInt(value(UBound(value, 1)))
                Dim Index2 As Integer = CInt(value(UBound(value, 1) - 1))

                ReDim xPlus(Index1, Index2)

                For j As Integer = 0 To Index1
                    For i As Integer = 0 To Index2
                        xPlus(j, i) = value(j * (Index2 + 1) + i)
                    Next
                Next


            End Set
        End Property
        ''' <summary>
        ''' (20225) "FsMinus" is XML array
        ''' </summary>
        ''' <remarks>[(2,4) of FsMinus][4.2][1.2][2.3][4.3][2][4]</remarks>
        <XmlArray("FsMinus"), XmlArrayItem("F")> _
        Public Property XML_FsMinus As Double()
            Get
                If IsNothing(FsMinus) = False Then
                    ' Same flat layout as XML_xPlus: row-major values, then the second-dimension
                    ' and first-dimension upper bounds.
                    Dim tempArray() As Double = New Double((UBound(FsMinus, 1) + 1) * (UBound(FsMinus, 2) + 1) + 2) {}

                    For j As Integer = 0 To UBound(FsMinus, 1)
                        For i As Integer = 0 To UBound(FsMinus, 2)
                            tempArray(j * (UBound(FsMinus, 2) + 1) + i) = FsMinus(j, i)
                        Next
                    Next

                    tempArray(UBound(tempArray, 1)) = CDbl(UBound(FsMinus, 1))
                    tempArray(UBound(tempArray, 1) - 1) = CDbl(UBound(FsMinus, 2))

                    Return tempArray
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                ' Restores the shape from the two trailing slots written by the getter.
                Dim Index1 As Integer = CInt(value(UBound(value, 1)))
                Dim Index2 As Integer = CInt(value(UBound(value, 1) - 1))

                ReDim FsMinus(Index1, Index2)

                For j As Integer = 0 To Index1
                    For i As Integer = 0 To Index2
                        FsMinus(j, i) = value(j * (Index2 + 1) + i)
                    Next
                Next


            End Set
        End Property
        ''' <summary>
        ''' "FsPlus"
        ''' </summary>
        ''' <remarks>[(2,4) of FsPlus][4.2][1.2][2.3][4.3][2][4]</remarks>
        <XmlArray("FsPlus"), XmlArrayItem("s")> _
        Public Property XML_FsPlus As Double()
            Get
                If IsNothing(FsPlus) = False Then
                    ' Same flat layout as XML_xPlus, with the bound slots in the same order.
                    Dim tempArray() As Double = New Double((UBound(FsPlus, 1) + 1) * (UBound(FsPlus, 2) + 1) + 2) {}

                    For j As Integer = 0 To UBound(FsPlus, 1)
                        For i As Integer = 0 To UBound(FsPlus, 2)
                            tempArray(j * (UBound(FsPlus, 2) + 1) + i) = FsPlus(j, i)
                        Next
                    Next

                    tempArray(UBound(tempArray, 1)) = CDbl(UBound(FsPlus, 1))
                    tempArray(UBound(tempArray, 1) - 1) = CDbl(UBound(FsPlus, 2))

                    Return tempArray
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                ' Restores the shape from the two trailing slots written by the getter.
                Dim Index1 As Integer = CInt(value(UBound(value, 1)))
                Dim Index2 As Integer = CInt(value(UBound(value, 1) - 1))

                ReDim FsPlus(Index1, Index2)

                For j As Integer = 0 To Index1
                    For i As Integer = 0 To Index2
                        FsPlus(j, i) = value(j * (Index2 + 1) + i)
                    Next
                Next

            End Set
        End Property

    End Class
    <Serializable()> _
    Public Class PEM_ProbabilicTornadoDiagram
        ''' <summary>
        ''' Element and item names are part of the saved file format. Renaming them stops existing
        ''' files from loading these values.
        ''' </summary>
        <XmlArray("EFsXFull"), XmlArrayItem("E", GetType(Double))> _
        Public EFsXFull() As Double 'Double(nMethod)
        <XmlArray("VarFsX2Full"), XmlArrayItem("V", GetType(Double))> _
        Public VarFsX2Full() As Double ' As Double(nMethod)
        <XmlIgnore()> Public EFsi(,) As Double ' Double(nMethod, nParameter)
        <XmlIgnore()> Public VarFsi(,) As Double 'Double(nMethod, nParameter)

        ''' <summary>
        ''' XmlSerializer needs this constructor. It leaves every array Nothing until the file fills
        ''' it.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' ReDim takes upper bounds, so each array gets nMethod + 1 rows and nParameter + 1
        ''' columns, indexed 0 .. nMethod and 0 .. nParameter.
        ''' </summary>
        Public Sub New(ByVal nMethod As Integer, ByVal nParameter As Integer)
            ReDim EFsXFull(nMethod)
            ReDim VarFsX2Full(nMethod)
            ReDim EFsi(nMethod, nParameter)
            ReDim VarFsi(nMethod, nParameter)
        End Sub

        <XmlArray("EFsi"), XmlArrayItem("E")> _
        Public Property XML_EFsi As Double()
            Get
                If IsNothing(EFsi) = False Then
                    ' Same flat layout as XML_xPlus: row-major values, then the two upper bounds.
                    Dim tempArray() As Double = New Double((UBound(EFsi, 1) + 1) * (UBound(EFsi, 2) + 1) + 2) {}

                    For j As Integer = 0 To UBound(EFsi, 1)
                        For i As Integer = 0 To UBound(EFsi, 2)
                            tempArray(j * (UBound(EFsi, 2) + 1) + i) = EFsi(j, i)
                        Next
                    Next

                    tempArray(UBound(tempArray, 1)) = CDbl(UBound(EFsi, 1))
                    tempArray(UBound(tempArray, 1) - 1) = CDbl(UBound(EFsi, 2))

                    Return tempArray
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                ' Restores the shape from the two trailing slots written by the getter.
                Dim Index1 As Integer = CInt(value(UBound(value, 1)))
                Dim Index2 As Integer = CInt(value(UBound(value, 1) - 1))
                ReDim EFsi(Index1, Index2)
                For j As Integer = 0 To Index1
                    For i As Integer = 0 To Index2
                        EFsi(j, i) = value(j * (Index2 + 1) + i)
                    Next
                Next

            End Set
        End Property
        <XmlArray("VarFsi"), XmlArrayItem("V")> _
        Public Property XML_VarFsi As Double()
            Get
                If IsNothing(VarFsi) = False Then
                    ' Same flat layout as XML_xPlus: row-major values, then the two upper bounds.
                    Dim tempArray() As Double = New Double((UBound(VarFsi, 1) + 1) * (UBound(VarFsi, 2) + 1) + 2) {}

                    For j As Integer = 0 To UBound(VarFsi, 1)
                        For i As Integer = 0 To UBound(VarFsi, 2)
                            tempArray(j * (UBound(VarFsi, 2) + 1) + i) = VarFsi(j, i)
                        Next
                    Next

                    tempArray(UBound(tempArray, 1)) = CDbl(UBound(VarFsi, 1))
                    tempArray(UBound(tempArray, 1) - 1) = CDbl(UBound(VarFsi, 2))

                    Return tempArray
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                ' Restores the shape from the two trailing slots written by the getter.
                Dim Index1 As Integer = CInt(value(UBound(value, 1)))
                Dim Index2 As Integer = CInt(value(UBound(value, 1) - 1))
                ReDim VarFsi(Index1, Index2)
                For j As Integer = 0 To Index1
                    For i As Integer = 0 To Index2
                        VarFsi(j, i) = value(j * (Index2 + 1) + i)
                    Next
                Next

            End Set
        End Property
    End Class

    <Serializable()> Public Class SPATIAL_VARIABILITY
        ''' <summary>
        ''' Selection of the Direction of the Spatial Variability
        ''' </summary>
        Public Spatial1DType As Constant.SPATIAL_TYPE = Constant.SPATIAL_TYPE.Each_Slice

        ''' <summary>
        ''' Correletion Distance (m)
        ''' </summary>
        Public Distance As Double = 1.0

        ''' <summary>
        ''' Seed number 
        ''' </summary>
        Public iSeed As Integer = 500
        Public ConvarianceFunctionType As RFEM.CONVARIANCE_FUNCTION_TYPE = RFEM.CONVARIANCE_FUNCTION_TYPE.dlavx2

        ''' <summary>
        ''' FS of solid particle of SPHE/TSHE search <br></br>
        ''' when using normally distributed random field, (True)
        ''' </summary>
        Public blnUsingDifferentRF As Boolean = False
    End Class

    ''' <summary>
    ''' With the default counts of 4, 1 and 4, the grid has 16 vertices lying in one y plane at
    ''' minY.
    ''' </summary>
    <Serializable()> Public Class Grid_3D
        ' Boundary
        ''' <summary>
        ''' the downstream end of grid bar for 3D SPHE ANC search
        ''' </summary>
        Public minX As Double
        ''' <summary>
        ''' the upstream end of grid bar for 3D SPHE ANC search
        ''' </summary>
        Public maxX As Double
        ''' <summary>
        ''' the most left end of grid bar for 3D SPHE ANC search
        ''' </summary>
        Public minY As Double
        ''' <summary>
        ''' the most right end of grid bar for 3D SPHE ANC search
        ''' </summary>
        Public maxY As Double
        ''' <summary>
        ''' the bottom end of grid bar for 3D SPHE ANC search 
        ''' </summary>
        Public minZ As Double
        ''' <summary>
        ''' the top end of grid bar for 3D SPHE ANC search 
        ''' </summary>
        Public maxZ As Double

        ' the smallest AR of the potential failure mass for 3D SPHE ANC search
        ' its default value is 1
        Private minAspectRatioLegacy As Double = 1.0
        ' the largest AR of the potential failure mass for 3D SPHE ANC search
        ' its default value is 1
        Private maxAspectRatioLegacy As Double = 1.0
        ''' <summary>
        ''' the number of vertexes along the x axis
        ''' </summary>
        Public PointNumX As Integer = 4
        ''' <summary>
        ''' the number of vertexes along the y axis
        ''' </summary>
        Public PointNumY As Integer = 1
        ''' <summary>
        ''' the number of vertexes along the z axis
        ''' </summary>
        Public PointNumZ As Integer = 4
        ''' <summary>
        ''' for 3D SPHE ANC search
        ''' </summary>
        Private aspectRatioNumLegacy As Integer = 1

        ' Current Increment Values
        ''' <summary>
        ''' increment along the x axis <br></br>
        ''' = (maxX - minX)/(PointNumX - 1) <br></br>
        ''' </summary>
        Public XIncrValue As Double
        ''' <summary>
        ''' increment along the y axis <br></br>
        ''' = (maxY - minY)/(PointNumY - 1) <br></br>
        ''' </summary>
        Public YIncrValue As Double
        ''' <summary>
        ''' increment along the z axis <br></br>
        ''' = (maxZ - minZ)/(PointNumZ - 1) <br></br>
        ''' </summary>
        Public ZIncrValue As Double
        ''' <summary>
        ''' list of AR
        ''' </summary>
        Public AspectRatios As New List(Of Double)
        ''' <summary>
        ''' the list of curvature
        ''' </summary>
        Public Curvatures As New List(Of Single)

        ''' <summary>
        ''' 20216 CAD Show 
        ''' </summary>
        Public Show As Boolean = True

        ''' <summary>
        ''' 20216 CAD grid is selected
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public Selected As Boolean = False

        ''' <summary>
        ''' 20216 index of selected ellipsoid
        ''' </summary>
        <XmlIgnore()> Public selectedIndex As Integer = -1

        Public LineTemplate As Integer = 400

        ''' <summary>
        ''' MemberwiseClone shares the AspectRatios and Curvatures lists with the original, so
        ''' editing a list on the copy changes both.
        ''' </summary>
        Public Function ShallowCopy() As Grid_3D
            Return DirectCast(MyBase.MemberwiseClone(), Grid_3D)
        End Function

        ''' <summary>
        ''' The legacy aspect-ratio elements are read from older files but never written, because
        ''' the getter returns Nothing and the serializer skips the element. CalculateIncrements
        ''' turns the loaded values into AspectRatios.
        ''' </summary>
        <XmlElement("minAspectRatio")>
        Public Property XMLminAspectRatio As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                minAspectRatioLegacy = CDbl(value)
            End Set
        End Property
        <XmlElement("maxAspectRatio")>
        Public Property XMLmaxAspectRatio As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                maxAspectRatioLegacy = CDbl(value)
            End Set
        End Property

        <XmlElement("aspectRatioNum")>
        Public Property XMLaspectRatioNum As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                aspectRatioNumLegacy = CInt(value)
            End Set
        End Property

        ''' <summary>
        ''' Indices count vertices from the minimum corner and are expected in 0 .. PointNum - 1.
        ''' They are not checked, so larger values give points beyond the max bounds.
        ''' </summary>
        Default Public ReadOnly Property vertexPosition(ByVal x As Integer, ByVal y As Integer,
                                                ByVal z As Integer) As Vector3d
            Get
                Return New Vector3d(minX + x * XIncrValue, minY + y * YIncrValue,
                                   minZ + z * ZIncrValue)
            End Get
        End Property


        ''' <summary>
        ''' Must run after the bounds or point counts change and before vertexPosition is used,
        ''' because vertexPosition reads the stored increments. Example: minX = 0, maxX = 30 and
        ''' PointNumX = 4 give XIncrValue = 10 and vertices at 0, 10, 20, 30.
        ''' </summary>
        Public Sub CalculateIncrements()
            ' A count of 1 or less is forced to 1 with a zero step, avoiding division by zero. The
            ' single vertex then sits at the minimum bound. The same applies to Y and Z below.
            If PointNumX <= 1 Then
                XIncrValue = 0
                PointNumX = 1
            Else
                XIncrValue = (maxX - minX) / (PointNumX - 1)
            End If

            If PointNumY <= 1 Then
                YIncrValue = 0
                PointNumY = 1
            Else
                YIncrValue = (maxY - minY) / (PointNumY - 1)
            End If

            If PointNumZ <= 1 Then
                ZIncrValue = 0
                PointNumZ = 1
            Else
                ZIncrValue = (maxZ - minZ) / (PointNumZ - 1)
            End If

            ' Only a missing or empty list is rebuilt from the legacy fields, so a list already
            ' loaded from the file takes precedence over any legacy elements.
            If AspectRatios Is Nothing OrElse AspectRatios.Count = 0 Then
                ' With a count of 0 or 1, only the minimum ratio is kept, which also avoids
                ' dividing by zero below.
                If aspectRatioNumLegacy <= 1 Then
                    AspectRatios = New List(Of Double) From {minAspectRatioLegacy}
                Else
                    AspectRatios = New List(Of Double)(aspectRatioNumLegacy)
                    For i As Integer = 0 To aspectRatioNumLegacy - 1
                        AspectRatios.Add(minAspectRatioLegacy + i _
                                         * (maxAspectRatioLegacy - minAspectRatioLegacy) _
                                         / (aspectRatioNumLegacy - 1))
                    Next
                End If
            End If
            ' With no curvature given, a single value of 2 is used, the same as the Ellipsoid ny
            ' default.
            If Curvatures Is Nothing OrElse Curvatures.Count = 0 Then
                Curvatures = New List(Of Single) From {2.0F}
            End If
        End Sub
    End Class

    <Serializable()> Public Class TanPlane
        ''' <summary>
        ''' 20216
        ''' Elevation of upper side of thickness of this Tangential Plane
        ''' </summary>
        Public UpperElev As Double

        ''' <summary>
        ''' 20216
        ''' Elevation of lower side of thickness of this Tangential Plane
        ''' </summary>
        Public LowerElev As Double

        ''' <summary>
        ''' 20216
        ''' The number of discretization
        ''' </summary>
        Public DivNum As Integer = 1

        ''' <summary>
        ''' 20216
        ''' </summary>
        Public Show As Boolean = True

        ''' <summary>
        ''' 20216
        ''' </summary>
        <XmlIgnore()> Public Selected As Boolean = False
        <XmlIgnore()> Public SelectedIndex As Integer = -1 '20216

        Public LineTemplate As Integer = 399 '20216
    End Class

    ''' <summary>
    ''' ANS DEF : [xyz] center coordinates, [xyz] coefficient(spread along xyz direction), and curvature <br></br>
    ''' Data saved in xml file <br></br>
    ''' 2016600
    ''' </summary>
    <Serializable()> Public Class Ellipsoid
        Implements IDeepCopy

        ''' <summary>
        ''' x-coordinate of center of ellipsoid
        ''' </summary>
        <XmlAttribute("x")> Public x0 As Double

        ''' <summary>
        ''' y-coordinate of center of ellipsoid
        ''' </summary>
        <XmlAttribute("y")> Public y0 As Double

        ''' <summary>
        ''' z-coordinate of center of ellipsoid
        ''' </summary>
        <XmlAttribute("z")> Public z0 As Double

        ''' <summary>
        ''' x-coordinate of coefficient (spread along x direction)
        ''' </summary>
        <XmlAttribute("rx")> Public rx As Double

        ''' <summary>
        ''' y-coordinate of coefficient (spread along y direction)
        ''' </summary>
        <XmlAttribute("ry")> Public ry As Double

        ''' <summary>
        ''' z-coordinate of coefficient (spread along z direction)
        ''' </summary>
        <XmlAttribute("rz")> Public rz As Double

        ''' <summary>
        ''' curvature of ellipsoid along y direction, k = max(1/ry, ly), ly: minimum curvature value for the infinitely long out of plane direction cases, default value: 2
        ''' </summary>
        <XmlAttribute("ey")> Public ny As Single = 2

        ''' <summary>
        ''' grid definitinos of ellipsoid
        ''' </summary>
        <XmlIgnore()> Public GridIndex As Grid_Index

        ''' <summary>
        ''' Show or not
        ''' </summary>
        <XmlAttribute("Vis")> Public Show As Boolean = True

        ''' <summary>
        ''' Current Selection Status
        ''' </summary>
        <XmlIgnore()> Public Selected_Circle As Boolean

        <XmlIgnore()> Public Selected_Line As Boolean

        ''' <summary>
        ''' round coordinates and spread
        ''' </summary>
        Public Sub Round()
            x0.RoundToGeoDec()
            y0.RoundToGeoDec()
            z0.RoundToGeoDec()
            rx.RoundToGeoDec()
            ry.RoundToGeoDec()
            rz.RoundToGeoDec()
            ny.RoundToGeoDec()
        End Sub
        ''' <summary>
        ''' The coordinate, spread, curvature and flag fields are value types, so the clone does not
        ''' share them with the original.
        ''' </summary>
        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return DirectCast(MyBase.MemberwiseClone(), Ellipsoid)
        End Function
    End Class

    ''' <summary>
    ''' 20216 Point Load Structure for 3D LE analysis
    ''' for CAD activity
    ''' </summary>
    <Serializable()> Public Structure Point_Load_3D
        ''' <summary>
        ''' ID number of this Point Load
        ''' </summary>
        Public LoadID As Integer

        ''' <summary>
        ''' Check Button is clicked
        ''' </summary>
        Public blnSet As Boolean

        ''' <summary>
        ''' Pressable option
        ''' </summary>
        Public Show As Boolean

        ''' <summary>
        ''' Pressable option
        ''' </summary>
        Public blnShowLabel As Boolean

        ''' <summary>
        ''' with its name 'PL_' + LoadID
        ''' </summary>
        Public blnAssigned As Boolean

        ''' <summary>
        ''' According to CAD activity, selection by clicks on the other control
        ''' </summary>
        Public Selected As Boolean

        ''' <summary>
        ''' Create Pore Pressure (Stage) this will add a load applied to each point load
        ''' </summary>
        Public blnCreatePWP As Boolean

        ''' <summary>
        ''' acting point of this point load
        ''' </summary>
        Public ActingPoint As SIMPLE_3D_POINT_D

        ''' <summary>
        ''' horizontal component target
        ''' </summary>
        Public forceH As Double

        ''' <summary>
        ''' horizontal component down slope target (shear force in 3D Slope)
        ''' </summary>
        Public forceV As Double

        ''' <summary>
        ''' vertical component target
        ''' </summary>
        Public forceHy As Double   '20226 point load asked with two directions (Horizontal and down slope directions), now this is the 2nd perpendicular to the force

        ''' <summary>
        ''' total magnitude, now it is calculated by App after specifying source 
        ''' </summary>
        Public Magnitude As Double

        ' 20221102 new for Eurocode7
        ''' <summary>
        ''' Eurocode7 Load Action
        ''' </summary>
        Public loadAction As Eurocode7.LOAD_ACTION


        ''' <summary>
        ''' Stage magnitude
        ''' active only when blnStageIt
        ''' </summary>
        Public blnStageIt As Boolean

        ''' <summary>
        ''' 20216 stage factor
        ''' </summary>
        Public stageFactors As List(Of Double)

        ''' <summary>
        ''' Returns the cumulative factor for a stage. Past the end of the list the last factor
        ''' holds. With no list, an empty list, or when running as EVNERA, the factor is 1.
        ''' Example: {0.5, 1.0} gives 1.0 for stage 3.
        ''' </summary>
        Public Function stageFactor(ByVal stageIndex As Integer) As Double
            If Not stageFactors Is Nothing AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then ' sets stage factor out of grasp.
                If stageFactors.Count > stageIndex Then
                    Return stageFactors(stageIndex)
                ElseIf stageFactors.Count > 0 Then
                    Return stageFactors(stageFactors.Count - 1)
                End If
            End If
            Return 1
        End Function
        ''' <summary>
        ''' Returns only the part of the load added at this stage, so summing over stages gives the
        ''' final factor. Example: {0.5, 0.8, 1.0} gives 0.5, 0.3, 0.2, and 0 for any stage past the
        ''' list.
        ''' </summary>
        Public Function stageFactorIncrement(ByVal stageIndex As Integer) As Double
            ' An unstaged load is applied in full at stage 0 and adds nothing at later stages, so
            ' it is not counted twice.
            If Not blnStageIt AndAlso stageIndex = 0 Then
                Return 1
            ElseIf blnStageIt AndAlso Not stageFactors Is Nothing AndAlso stageFactors.Count > stageIndex Then
                If stageIndex = 0 Then
                    Return stageFactors(stageIndex)
                ElseIf stageFactors.Count > 0 Then
                    Return stageFactors(stageIndex) - stageFactors(stageIndex - 1)
                End If
            End If
            Return 0
        End Function
        ''' <summary>
        ''' probability parameters for horizontal force
        ''' </summary>
        Public Prob_H As ProbabilityParameters

        ''' <summary>
        ''' probability parameters for horizontal force in y direction 20226
        ''' </summary>
        Public Prob_H_y As ProbabilityParameters

        ''' <summary>
        ''' probability parameters for vertical force
        ''' </summary>
        Public Prob_V As ProbabilityParameters

        ''' <summary>
        ''' A component with zero force never counts as random, even if its include flag is set.
        ''' </summary>
        Public Function Have_Prob_Parameters_Horizontal() As Boolean
            If forceH <> 0 AndAlso Not Prob_H Is Nothing AndAlso Prob_H.include Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function Have_Prob_Parameters_Horizontal_y() As Boolean '20226
            If forceHy <> 0 AndAlso Not Prob_H_y Is Nothing AndAlso Prob_H_y.include Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function Have_Prob_Parameters_Vertical() As Boolean
            If forceV <> 0 AndAlso Not Prob_V Is Nothing AndAlso Prob_V.include Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' length factor - typically 1/20
        ''' </summary>
        Public lengthFactor As Double

        ''' <summary>
        ''' Boundary Style default
        ''' </summary>
        Public lineStroke As LINE_STROKE

        ''' <summary>
        ''' fontKey of load label
        ''' </summary>
        Public labelFontKey As Integer
        ''' <summary>
        ''' Because this is a Structure, assignment copies the fields, but stageFactors and this
        ''' list stay shared between copies. A copy taken from a List(Of Point_Load_3D) must be
        ''' stored back for changes to stick.
        ''' </summary>
        Public StageDynamicMultipliers As List(Of Integer)
    End Structure
    ''' <summary>
    ''' 20216 Disributed Load Structure for 3D LE analysis
    ''' for CAD activity
    ''' </summary>
    <Serializable()> Public Structure Distributed_Load_3D
        ''' <summary>
        ''' ID number of this Point Load
        ''' </summary>
        Public LoadID As Integer

        ''' <summary>
        ''' Check Button is clicked
        ''' </summary>
        Public blnSet As Boolean

        ''' <summary>
        ''' Pressable option
        ''' </summary>
        Public Show As Boolean

        ''' <summary>
        ''' Pressable option
        ''' </summary>
        Public blnShowLabel As Boolean

        ''' <summary>
        ''' According to CAD activity, selection by clicks on the other control
        ''' </summary>
        Public Selected As Boolean

        ''' <summary>
        ''' Create Pore Pressure (Stage) this will add a load applied to each point load
        ''' </summary>
        Public blnCreatePWP As Boolean

        ''' <summary>
        ''' horizontal component target
        ''' </summary>
        Public forceH As Double

        ''' <summary>
        ''' horizontal second component down slope target  (shear force in 3D Slope)
        ''' </summary>
        Public forceV As Double

        ''' <summary>
        ''' vertical component target 
        ''' </summary>
        Public forceHy As Double

        ''' <summary>
        ''' total magnitude, now it is calculated by App after specifying source 
        ''' </summary>
        Public Magnitude As Double

        ' 20221102 new for Eurocode7
        ''' <summary>
        ''' Eurocode7 Load Action
        ''' </summary>
        Public loadAction As Eurocode7.LOAD_ACTION

        ''' <summary>
        ''' length factor - typically 1/20
        ''' </summary>
        Public lengthFactor As Double

        ''' <summary>
        ''' Boundary Style default
        ''' </summary>
        Public lineStroke As LINE_STROKE

        ''' <summary>
        ''' fontKey of load label
        ''' </summary>
        Public labelFontKey As Integer

        ''' <summary>
        ''' May 2017
        ''' probability parameters for horizontal force
        ''' </summary>
        Public Prob_H As ProbabilityParameters

        ''' <summary>
        ''' May 2017
        ''' probability parameters for vertical force
        ''' </summary>
        Public Prob_V As ProbabilityParameters

        ''' <summary>
        ''' 2018.11.08 probability parameters for Hy for Distributed load
        ''' </summary>
        Public Prob_Hy As ProbabilityParameters

        ' Stage magnitude
        ''' <summary>
        ''' active only when blnStageIt
        ''' </summary>
        Public blnStageIt As Boolean

        ''' <summary>
        ''' 20216 stage factor
        ''' </summary>
        Public StageFactors As List(Of Double)

        ''' <summary>
        ''' Same rule as the point load: the last factor holds past the list, and the result is 1
        ''' with no list, an empty list, or under EVNERA.
        ''' </summary>
        Public Function stageFactor(ByVal stageIndex As Integer) As Double
            If Not StageFactors Is Nothing AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then ' sets stage factor out of grasp.
                If StageFactors.Count > stageIndex Then
                    Return StageFactors(stageIndex)
                ElseIf StageFactors.Count > 0 Then
                    Return StageFactors(StageFactors.Count - 1)
                End If
            End If
            Return 1
        End Function

        ''' <summary>
        ''' Per-stage increment. Summed over stages it equals the last factor, and an unstaged load
        ''' counts only at stage 0.
        ''' </summary>
        Public Function stageFactorIncrement(ByVal stageIndex As Integer) As Double
            If Not blnStageIt AndAlso stageIndex = 0 Then
                Return 1
            ElseIf blnStageIt AndAlso Not StageFactors Is Nothing AndAlso StageFactors.Count > stageIndex Then
                If stageIndex = 0 Then
                    Return StageFactors(stageIndex)
                Else
                    Return StageFactors(stageIndex) - StageFactors(stageIndex - 1)
                End If
            End If
            Return 0
        End Function


        ''' <summary>
        ''' As with point loads, a zero force component is never treated as random.
        ''' </summary>
        Public Function Have_Prob_Parameters_Horizontal() As Boolean
            If forceH <> 0 AndAlso Not Prob_H Is Nothing AndAlso Prob_H.include Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function Have_Prob_Parameters_Vertical() As Boolean
            If forceV <> 0 AndAlso Not Prob_V Is Nothing AndAlso Prob_V.include Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function Have_Prob_Parameters_Horizontal_Y() As Boolean '2021208
            If forceHy <> 0 AndAlso Not Prob_Hy Is Nothing AndAlso Prob_Hy.include Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' 20216 index of region where this load is applied
        ''' </summary>
        Public regionIndex As Integer

        Public actingPoly As Poly2

        ''' <summary>
        ''' 20216 label point interval
        ''' </summary>
        Public LabelPointInterval As Integer
        ''' <summary>
        ''' Being a Structure, copies share StageFactors, actingPoly and this list. A copy taken
        ''' from a collection must be stored back for changes to stick.
        ''' </summary>
        Public StageDynamicMultipliers As List(Of Integer)
    End Structure

    <Serializable> Public Class SUPPORT_3D
        Implements IDeepCopy

        ''' <summary>
        ''' this is to flag if 2 supports are overlapping in same text line
        ''' </summary>
        Public blnSet As Boolean = False

        Public SELECTED As Boolean = False

        ''' <summary>
        ''' ID number of support = index of support +1
        ''' </summary>
        Public SupportID As Integer = 0

        Public PropertyID As Integer = -1
        Public partNo As Integer = -1

        ''' <summary>
        ''' THIs support HaS been assigneD to alignMENT line OR SLIP MAP
        ''' </summary>
        <XmlIgnore()> Public blnHaveBeenAssigned As Boolean
        ''' <summary>
        ''' Global fixed point determined from user input data
        ''' </summary>
        Public PointStart As SIMPLE_3D_POINT_D

        ''' <summary>
        ''' Global fixed point determined from user input data
        ''' </summary>
        Public PointEnd As SIMPLE_3D_POINT_D

        ''' <summary>
        ''' when splitted with this , mesh_spacing should be not less than (cRSMANC * useMeshSize)
        ''' --------------------------------------------------------------------------------------
        ''' used to confirm the support distance with mesh size in the cases for solid particle of SPHE/TSHE
        ''' </summary>
        Public mesh_spacing As Double = -1

        Public anotherStart As SIMPLE_3D_POINT_D
        Public anotherEnd As SIMPLE_3D_POINT_D

        ''' <summary>
        ''' Force Magnitude of the reinforcement
        ''' </summary>
        <XmlIgnore()> Public Magnitude As Double

        ''' <summary>
        ''' Dipping angle of reinforcement (degree (0 ~ 180)),horizontal direction = 0, dip down direction = 90
        ''' </summary>
        <XmlIgnore()> Public Omega As Double

        <XmlIgnore()> Public ActingPoint As SIMPLE_3D_POINT_D

        Public Show As Boolean = True
        Public ShowForceDistribution As Boolean = True

        ''' <summary>
        ''' Not saved, so a loaded support starts with empty position lists.
        ''' </summary>
        <XmlIgnore()> Public Positions3D1 As New List(Of Vector3d)
        <XmlIgnore()> Public Positions3D2 As New List(Of Vector3d)

        Public blnStageIt As Boolean = False 'Default ist keine Stufung

        ''' <summary>
        ''' (Stage factor) valid onyl if element index = 0 .... stageElasts.Cout
        ''' </summary>
        Public StageFactors As List(Of Boolean)
        ''' <summary>
        ''' A support is switched on or off per stage rather than scaled. Past the end of the list
        ''' the last entry holds. With no list, an empty list, a negative index, or when running as
        ''' EVNERA, the support is inactive.
        ''' </summary>
        Public Function stageFactor(ByVal stageIndex As Integer) As Boolean
            If Not StageFactors Is Nothing AndAlso stageIndex >= 0 AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then ' sets stage factor out of grasp.
                If StageFactors.Count > stageIndex Then
                    Return StageFactors(stageIndex)
                ElseIf StageFactors.Count > 0 Then
                    Return StageFactors(StageFactors.Count - 1)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' StageFactors is copied so that stage edits on the copy do not reach the original.
        ''' Positions3D1, Positions3D2 and the other reference fields stay shared.
        ''' </summary>
        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Dim support As SUPPORT_3D = DirectCast(MyBase.MemberwiseClone(), SUPPORT_3D)
            If Not StageFactors Is Nothing Then
                support.StageFactors = New List(Of Boolean)(StageFactors)
            End If
            Return support
        End Function
    End Class

    <Serializable()> Public Class Uniform_Support_Settings
        ''' <summary>
        ''' Z-coordinate of Crest Line 
        ''' </summary>
        Public Z_Crest As Double

        ''' <summary>
        ''' Z-coordinate of Toe Line 
        ''' </summary>
        Public Z_Toe As Double

        ''' <summary>
        ''' Y-coordinate of Left Line 
        ''' </summary>
        Public Y_Min As Double

        ''' <summary>
        ''' Y-coordinate of Right Line 
        ''' </summary>
        Public Y_Max As Double

        ''' <summary>
        ''' length of line from starting point of line(left or right ) to Crest Line
        ''' </summary>
        Public length As Double = 2

        ''' <summary>
        ''' the starint angle of each line, user input parameter,  0 – 90 (deg)
        ''' </summary>
        Public inclination As Double = 45

        ''' <summary>
        ''' angle increment if use wants to give us different inclination to each line,  0 – 90 (deg)
        ''' </summary>
        Public inclinationIncrement As Double = 10

        ''' <summary>
        ''' 20216 Distance
        ''' distance between each set of line support 
        ''' </summary>
        Public distance As Double = 10

        ''' <summary>
        ''' 20216
        ''' vertical spacing between each set of support
        ''' </summary>
        Public spacing As Double = 10

        ''' <summary>
        ''' 20216
        ''' number of sets of line supports
        ''' </summary>
        Public nLevels As Integer = 2
        Public PropertyID As Integer = -1
        Public slopeDirection As Constant.SLOPE_DIRECTION = Constant.SLOPE_DIRECTION.Left_To_Right
    End Class


    ''' <summary>
    ''' "Column base rotation" can be better solution to define spatial geometry of sliding mass for 2D or 3D analysis in SLOPE or SLIDE. This new card can only be defined if a dynamic analysis option is selected. EVNERA - 2D & 3D (DAFLIPS), SVSLIDE - 
    ''' </summary>
    ''' <remarks>20216</remarks>
    <Serializable()> Partial Public Class Sliding_Mass_Explosion
        ''' <summary>
        ''' 20216
        ''' which gridline of column
        ''' </summary>
        Public ColumnGridSetting As ColumnGridLines = ColumnGridLines.CriticalMass

        ''' <summary>
        ''' 20216
        ''' Critical Mass or not
        ''' </summary>
        Public ShowMass As Boolean = True

        ''' <summary>
        ''' 20216
        ''' Show Grid as addition to the Critical Mass
        ''' </summary>
        Public ShowRotationCenter As Boolean = True

        ''' <summary>
        ''' 20216
        ''' Show Grid as addition to the Critical Mass
        ''' </summary>
        Public BaseGeometryFromAlfaXY As Boolean = False

        ''' <summary>
        ''' 20216
        ''' Show Critical Mass as Wireframe
        ''' </summary>
        Public showWireframe As Boolean = True

        ''' <summary>
        ''' 20216
        ''' Show Critical Mass as shaded
        ''' </summary>
        Public showShaded As Boolean = True

        ''' <summary>
        ''' 20216 Show columns or wedges of Slip Body
        ''' </summary>
        Public ShowWedges As Boolean = False

        ''' <summary>
        ''' 20216 size = 0 means to calculate and show vectors inside "Critical Slip Body" both for column and rotation axis
        ''' </summary>
        Public sngDistance As Double = 0

#Region "Dashboard Properties"
        ''' <summary>
        ''' XmlSerializer does not write System.Drawing.Color, so each colour property is
        ''' XmlIgnore'd and saved through a string property.
        ''' </summary>
        Private _ColumnLineColor As Color = Color.DarkGoldenrod
        ''' <summary>
        ''' 20235
        ''' Regular mass column Line Color
        ''' </summary>
        <XmlIgnore()>
        Public Property ColumnLineColor As Color
            Get
                Return _ColumnLineColor
            End Get
            Set(value As Color)
                _ColumnLineColor = value
            End Set
        End Property
        <XmlElement("LineColor")>
        Public Property XmlLineColor As String
            Get
                ' The element name LineColor is what existing files contain and must stay as it
                ' is.
                Return SVSXMLHelper.SerializeColor(ColumnLineColor)
            End Get
            Set(value As String)
                ColumnLineColor = SVSXMLHelper.DeserializeColor(value)
                ' A stored colour with zero alpha is made fully opaque with the same RGB, so a
                ' transparent value cannot hide the column lines.
                If ColumnLineColor.A = 0 Then
                    ColumnLineColor = Color.FromArgb(255, ColumnLineColor.R, ColumnLineColor.G, ColumnLineColor.B)
                End If
            End Set
        End Property

        Private _ColumnCriticalColor As Color = Color.Orange
        ''' <summary>
        ''' 20235
        ''' Critical mass column Line Color
        ''' </summary>
        <XmlIgnore()>
        Public Property CriticalLineColor As Color
            Get
                Return _ColumnCriticalColor
            End Get
            Set(value As Color)
                _ColumnCriticalColor = value
            End Set
        End Property
        <XmlElement("CriticalLineColor")>
        Public Property XmlCriticalLineColor As String
            Get
                Return SVSXMLHelper.SerializeColor(CriticalLineColor)
            End Get
            Set(value As String)
                CriticalLineColor = SVSXMLHelper.DeserializeColor(value)
                ' Same opacity rule as LineColor.
                If CriticalLineColor.A = 0 Then
                    CriticalLineColor = Color.FromArgb(255, CriticalLineColor.R, CriticalLineColor.G, CriticalLineColor.B)
                End If
            End Set
        End Property

        Private _MassColor As Color = Color.Orange

        ''' <summary>
        ''' 20235
        ''' Mass color
        ''' </summary>
        <XmlIgnore()>
        Public Property MassColor As Color
            Get
                Return _MassColor
            End Get
            Set(value As Color)
                _MassColor = value
            End Set
        End Property
        <XmlElement("MassColor")>
        Public Property XmlMassColor As String
            Get
                Return SVSXMLHelper.SerializeColor(MassColor)
            End Get
            Set(value As String)
                MassColor = SVSXMLHelper.DeserializeColor(value)
                ' Same opacity rule as LineColor.
                If MassColor.A = 0 Then
                    MassColor = Color.FromArgb(255, MassColor.R, MassColor.G, MassColor.B)
                End If
            End Set
        End Property

        ''' <summary>
        ''' WireFrameColor has no string property, so it is not saved and returns to Black after
        ''' loading.
        ''' </summary>
        Private _wireFrameColor As Color = Color.Black

        ''' <summary>
        ''' wire frame color
        ''' </summary>
        <XmlIgnore()>
        Public Property WireFrameColor As Color
            Get
                Return _wireFrameColor
            End Get
            Set(value As Color)
                _wireFrameColor = value
            End Set
        End Property
#End Region

    End Class

End Class
End Namespace
