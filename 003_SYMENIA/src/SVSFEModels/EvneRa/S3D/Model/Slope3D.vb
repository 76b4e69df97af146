' Holds the state of a 3D slope model and the grid and sampling helpers built on it. Slope3D keeps
' the search limits, wedges, loads and supports; it rotates the search rectangle by a slope
' direction angle and derives the node spacing dx and dy from it. It also moves wedge lists to and
' from the clipboard. ColumnGrid builds a lattice of columns from the rotated limits and the nX
' and nY settings, so SetRotationFrame or SetRotationAngle has to run first. SpatialImage stores
' node values over a rectangle that such a grid can size and samples them by interpolation.
' SlipEnabledFlags packs per-index switches into one Integer.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model.EvneRa3D.Common
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.EvneRa.S3D.Model
''' <summary>
''' Fields marked XmlIgnore are runtime or derived state that XmlSerializer leaves out, so they are
''' empty or default after loading and must be rebuilt; the other public fields are the saved model.
''' </summary>
<Serializable()> Public Class Slope3D
    ''' <summary>
    ''' The copy methods write under these names and the Is...OnClipboard and Read... methods look
    ''' for them, so copy and paste only pair up while the strings match.
    ''' </summary>
    Const SPECIFIED_WEDGE_CLIPBOARD_FORMAT = "SpecifiedWedgeClipboardData"
    Const MOVING_WEDGE_CLIPBOARD_FORMAT = "MovingWedgeClipboardData"

    <XmlIgnore()> Public EllipsoidList As List(Of Slope_DEF.Ellipsoid)
    Public SlopeLimit As Slope_DEF.SlopeLimit_3D
    Public SlopeLimitList As New List(Of Slope_DEF.SlopeLimit_3D)
    Public NumInterpBeddingsBetweenGuides As Integer = 4

    <XmlIgnore()> Public Beddings As List(Of RegularGrid3)
    Public ShowInterpolatedBeddings As Boolean = False
    <XmlIgnore()> Public SlopeLimit_Rotated As Slope_DEF.SlopeLimit_3D
    <XmlIgnore()> Public RotationAngle As Double
    ''' <summary>
    ''' The -1 starting values mark the spacings as not yet computed, which pX and pY test before
    ''' using them.
    ''' </summary>
    <XmlIgnore()> Public dx As Double = -1.0
    <XmlIgnore()> Public dy As Double = -1.0

    Public Centergrid As Slope_DEF.Grid_3D
    Public TangentPlane As Slope_DEF.TanPlane
    Public AxisPoint As Slope_DEF.AXIS_POINT
    Public Moving_WedgeList As List(Of Slope_DEF.Moving_Wedge)
    Public PointLoadList As List(Of Slope_DEF.Point_Load_3D)
    Public DistributedLoadList As List(Of Slope_DEF.Distributed_Load_3D)
    Public SupportList As List(Of Slope_DEF.SUPPORT_3D)
    Public SupportPropertyList As List(Of Slope_DEF.SUPPORT_PROPERTIES)
    <Xml.Serialization.XmlIgnore()> Public SupportList_Involved As List(Of Slope_DEF.SUPPORT_3D)
    Public uniformSupportSettings As Slope_DEF.Uniform_Support_Settings

    Public DiscretePoints As Slope_DEF.DiscretePoints = Nothing
    Public blnTensionCrack As Boolean = False
    Public Tension_Crack As Slope_DEF.Tension_Crack_3D
    Public Specified_WedgeList As List(Of Slope_DEF.Wedge)
    Public Specified_GeneralSurfaceList As List(Of OneSurface)
    Public Specified_EllipsoidList As List(Of Slope_DEF.Ellipsoid)
    Public ShowSpecifiedWedge As Boolean = True
    Public ShowMovingWedge As Boolean = True
    <XmlIgnore()> Public ShowWedgeWhileEditing As Boolean = False

    Public EntryAndExit As Slope_DEF.Entry_Exit_3D
    Public SlopeSearch As Slope_DEF.Slope_Search_3D
    <XmlIgnore()> Public HasBedRockLayer As Boolean = False
    <XmlIgnore()> Public HasFluidMaterial As Boolean

    <XmlIgnore()> Public DATFileStructure_Stress As Slope_DEF.DATFILESTRUCTURE
    <XmlIgnore()> Public DATFileStructure_PWP As Slope_DEF.DATFILESTRUCTURE
    <XmlIgnore()> Public DATFileStructure_PAP As Slope_DEF.DATFILESTRUCTURE

    Public IterationsSelected_PWP As New List(Of Boolean)
    Public IterationsSelected_Stress As New List(Of Boolean)
    Public euroCode As Eurocode7

    <XmlIgnore()> Public totalMass_original As Integer
    <XmlIgnore()> Public totalMass_Times As Integer
    <XmlIgnore()> Public totalWedges As Integer
    <XmlIgnore()> Public totalWeakSurfaces As Integer

    ''' <summary>
    ''' New models start with automatic limit updates on and no tension crack.
    ''' </summary>
    Public Sub New()
        SlopeLimit.blnAutoUpdate = True
        Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.NONE
    End Sub

    ''' <summary>
    ''' A NaN angle means no rotation: RotationAngle becomes 0 and the rotated limits stay a plain
    ''' copy of SlopeLimit. Otherwise RotateRectangleBoundary overwrites only the four XY outputs,
    ''' so the z range always carries over unchanged. Unlike SetRotationAngle, this ignores
    ''' RotationEnabled and uses the caller's origin. The spacings are then recomputed over the new
    ''' extent, and the same rotated structure is returned.
    ''' </summary>
    Public Function SetRotationFrame(dataSource As SYMENIAFrontEndModelSource, angle As Double, origin As Vector2d) As Slope_DEF.SlopeLimit_3D
        RotationAngle = If(Double.IsNaN(angle), 0, angle)
        SlopeLimit_Rotated.XS = SlopeLimit.XS
        SlopeLimit_Rotated.XE = SlopeLimit.XE
        SlopeLimit_Rotated.YS = SlopeLimit.YS
        SlopeLimit_Rotated.YE = SlopeLimit.YE
        SlopeLimit_Rotated.zMin = SlopeLimit.zMin
        SlopeLimit_Rotated.zMax = SlopeLimit.zMax
        If Not Double.IsNaN(angle) Then
            SYMENIAUtilities.Geometry.RotateRectangleBoundary(SlopeLimit.XS, SlopeLimit.YS, SlopeLimit.XE, SlopeLimit.YE,
                                Me.RotationAngle, origin, SlopeLimit_Rotated.XS, SlopeLimit_Rotated.YS, SlopeLimit_Rotated.XE, SlopeLimit_Rotated.YE)
        End If
        CalculateDx(dataSource.GlobalModelSettings.SlopeAnalysisSettings.nX, SlopeLimit_Rotated.XS, SlopeLimit_Rotated.XE)
        CalculateDy(dataSource.GlobalModelSettings.SlopeAnalysisSettings.nY, SlopeLimit_Rotated.YS, SlopeLimit_Rotated.YE)

        Return SlopeLimit_Rotated
    End Function

    ''' <summary>
    ''' The requested angle is kept only when rotation is enabled and a slope direction angle
    ''' exists; in every other case the model falls back to 0 so the limits stay axis aligned.
    ''' </summary>
    Public Function SetRotationAngle(svFEDataSource As SYMENIAFrontEndModelSource, newAngle As Double) As Slope_DEF.SlopeLimit_3D
        'for rotation, two model we need to discriminate bewtween critical and current rotation angle
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso
                       Not Double.IsNaN(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.slopeDirectionAngle) Then
            RotationAngle = newAngle
        Else
            RotationAngle = 0.0
        End If

        Return RotateSlopeLimits(svFEDataSource, RotationAngle)
    End Function

    ''' <summary>
    ''' Repeats the enabled check itself, so when rotation is off the limits are copied unrotated
    ''' whatever angle is passed; the origin always comes from the settings.
    ''' </summary>
    Private Function RotateSlopeLimits(svFEDataSource As SYMENIAFrontEndModelSource, angle As Double) As Slope_DEF.SlopeLimit_3D
        Dim origin As Vector2d = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
        Dim rotated As Boolean = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso
                Not Double.IsNaN(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.slopeDirectionAngle)

        SlopeLimit_Rotated.XS = SlopeLimit.XS
        SlopeLimit_Rotated.XE = SlopeLimit.XE
        SlopeLimit_Rotated.YS = SlopeLimit.YS
        SlopeLimit_Rotated.YE = SlopeLimit.YE
        SlopeLimit_Rotated.zMin = SlopeLimit.zMin
        SlopeLimit_Rotated.zMax = SlopeLimit.zMax
        If rotated Then
            SYMENIAUtilities.Geometry.RotateRectangleBoundary(SlopeLimit.XS, SlopeLimit.YS, SlopeLimit.XE, SlopeLimit.YE,
                                    angle, origin,
                                    SlopeLimit_Rotated.XS, SlopeLimit_Rotated.YS, SlopeLimit_Rotated.XE, SlopeLimit_Rotated.YE)
        End If

        ' Example: XS = 0, XE = 100 and nX = 11 give dx = 10, so node ix lies at 10 * ix and node
        ' 10 lands on XE.
        CalculateDx(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.nX, SlopeLimit_Rotated.XS, SlopeLimit_Rotated.XE)
        CalculateDy(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.nY, SlopeLimit_Rotated.YS, SlopeLimit_Rotated.YE)

        Return SlopeLimit_Rotated
    End Function

    ''' <summary>
    ''' Returns the x coordinate of node ix in the rotated frame; ix = 0 gives XS and ix = nx - 1
    ''' gives XE. The nx argument is only read while dx still holds its starting value, so after a
    ''' rotation call the stored spacing wins.
    ''' </summary>
    Public Function pX(nx As Integer, ix As Integer) As Double
        If dx <= 0.0 Then CalculateDx(nx, SlopeLimit_Rotated.XS, SlopeLimit_Rotated.XE)
        Return SlopeLimit_Rotated.XS + (dx * ix)
    End Function

    Public Function pY(ny As Integer, iy As Integer) As Double
        If dy <= 0.0 Then CalculateDy(ny, SlopeLimit_Rotated.YS, SlopeLimit_Rotated.YE)
        Return SlopeLimit_Rotated.YS + (dy * iy)
    End Function

    ''' <summary>
    ''' The extent is split into nx - 1 equal intervals, so nx must be at least 2.
    ''' </summary>
    Private Sub CalculateDx(nx As Integer, xs As Double, xe As Double)
        dx = (xe - xs) / (nx - 1)
    End Sub

    Private Sub CalculateDy(ny As Integer, ys As Double, ye As Double)
        dy = (ye - ys) / (ny - 1)
    End Sub

    ''' <summary>
    ''' A missing or empty list leaves the clipboard untouched. One DataObject gets three forms: the
    ''' whole list as XML under the custom format, which ReadSpecifiedWedgesFromClipboard reads
    ''' back, plus tab-separated text and CSV rows for other programs. Each row holds dip, dip
    ''' direction, soil index, the strike-dip flag and location, then x0, y0 and z0.
    ''' </summary>
    Public Sub CopySpecifiedWedgesToClipboard()
        If (Specified_WedgeList Is Nothing OrElse Specified_WedgeList.Count = 0) Then
            Exit Sub
        End If

        Dim xmlBuildr As New StringWriter
        Dim xmlser As XmlSerializer = New XmlSerializer(GetType(List(Of Slope_DEF.Wedge)))
        xmlser.Serialize(xmlBuildr, Specified_WedgeList)
        Clipboard.Clear()
        Dim data As New DataObject()
        data.SetData(SPECIFIED_WEDGE_CLIPBOARD_FORMAT, xmlBuildr.ToString())
        xmlBuildr.Close()

        ' The CSV separator follows the current culture, so cultures that use a comma as decimal
        ' mark get their own list separator; AppendFormat also formats the numbers with this
        ' culture.
        Dim curr_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim nfi As System.Globalization.NumberFormatInfo = curr_culture.NumberFormat
        Dim sep As String = curr_culture.TextInfo.ListSeparator

        Dim sbTab As StringBuilder = New StringBuilder()
        Dim sbComma As StringBuilder = New StringBuilder()
        For Each wedge As Slope_DEF.Wedge In Specified_WedgeList
            sbTab.AppendFormat("{0}{1}{2}{3}{4}", wedge.Dip, vbTab, wedge.DipDir, vbTab, wedge.Discontinuity_Soil_Index)
            sbComma.AppendFormat("{0}{1}{2}{3}{4}", wedge.Dip, sep, wedge.DipDir, sep, wedge.Discontinuity_Soil_Index)
            sbTab.AppendFormat("{0}{1}{2}{3}", vbTab, wedge.showStrikeDip, vbTab, wedge.strikeDipLocation)
            sbComma.AppendFormat("{0}{1}{2}{3}", sep, wedge.showStrikeDip, sep, wedge.strikeDipLocation)
            sbTab.AppendFormat("{0}{1}{2}{3}{4}{5}", vbTab, wedge.x0, vbTab, wedge.y0, vbTab, wedge.z0)
            sbComma.AppendFormat("{0}{1}{2}{3}{4}{5}", sep, wedge.x0, sep, wedge.y0, sep, wedge.z0)
            sbTab.AppendLine()
            sbComma.AppendLine()
        Next

        data.SetText(sbTab.ToString())
        ' The CSV form is supplied as a stream of UTF-8 bytes rather than a string.
        Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(sbComma.ToString())
        Dim stream As New MemoryStream(bytes)
        data.SetData(DataFormats.CommaSeparatedValue, stream)

        Clipboard.SetDataObject(data)
    End Sub

    ''' <summary>
    ''' Follows the same scheme as the specified wedges; after the five shared columns each row
    ''' carries the min, max and count for X, then for Y, then for Z.
    ''' </summary>
    Public Sub CopyMovingWedgesToClipboard()
        If (Moving_WedgeList Is Nothing OrElse Moving_WedgeList.Count = 0) Then
            Exit Sub
        End If

        Dim xmlBuildr As New StringWriter
        Dim xmlser As XmlSerializer = New XmlSerializer(GetType(List(Of Slope_DEF.Moving_Wedge)))
        xmlser.Serialize(xmlBuildr, Moving_WedgeList)
        Clipboard.Clear()
        Dim data As New DataObject()
        data.SetData(MOVING_WEDGE_CLIPBOARD_FORMAT, xmlBuildr.ToString())
        xmlBuildr.Close()

        Dim curr_culture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim nfi As System.Globalization.NumberFormatInfo = curr_culture.NumberFormat
        Dim sep As String = curr_culture.TextInfo.ListSeparator

        Dim sbTab As StringBuilder = New StringBuilder()
        Dim sbComma As StringBuilder = New StringBuilder()
        For Each wedge As Slope_DEF.Moving_Wedge In Moving_WedgeList
            sbTab.AppendFormat("{0}{1}{2}{3}{4}", wedge.Dip, vbTab, wedge.DipDir, vbTab, wedge.Discontinuity_Soil_Index)
            sbComma.AppendFormat("{0}{1}{2}{3}{4}", wedge.Dip, sep, wedge.DipDir, sep, wedge.Discontinuity_Soil_Index)
            sbTab.AppendFormat("{0}{1}{2}{3}", vbTab, wedge.showStrikeDip, vbTab, wedge.strikeDipLocation)
            sbComma.AppendFormat("{0}{1}{2}{3}", sep, wedge.showStrikeDip, sep, wedge.strikeDipLocation)
            sbTab.AppendFormat("{0}{1}{2}{3}{4}{5}", vbTab, wedge.minX, vbTab, wedge.maxX, vbTab, wedge.Nx)
            sbComma.AppendFormat("{0}{1}{2}{3}{4}{5}", sep, wedge.minX, sep, wedge.maxX, sep, wedge.Nx)
            sbTab.AppendFormat("{0}{1}{2}{3}{4}{5}", vbTab, wedge.minY, vbTab, wedge.maxY, vbTab, wedge.Ny)
            sbComma.AppendFormat("{0}{1}{2}{3}{4}{5}", sep, wedge.minY, sep, wedge.maxY, sep, wedge.Ny)
            sbTab.AppendFormat("{0}{1}{2}{3}{4}{5}", vbTab, wedge.minZ, vbTab, wedge.maxZ, vbTab, wedge.Nz)
            sbComma.AppendFormat("{0}{1}{2}{3}{4}{5}", sep, wedge.minZ, sep, wedge.maxZ, sep, wedge.Nz)
            sbTab.AppendLine()
            sbComma.AppendLine()
        Next

        data.SetText(sbTab.ToString())
        Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(sbComma.ToString())
        Dim stream As New MemoryStream(bytes)
        data.SetData(DataFormats.CommaSeparatedValue, stream)

        Clipboard.SetDataObject(data)
    End Sub

    ''' <summary>
    ''' Only checks that the custom format is present; the XML is not parsed here, so a later read
    ''' can still fail.
    ''' </summary>
    Public Function IsSpecifiedWedgeDataOnClipboard() As Boolean
        Dim dataObject As IDataObject

        dataObject = Clipboard.GetDataObject
        If dataObject Is Nothing Then
            Return False
        End If

        Dim xmlString As Object = dataObject.GetData(SPECIFIED_WEDGE_CLIPBOARD_FORMAT)
        If xmlString Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Public Function IsMovingWedgeDataOnClipboard() As Boolean
        Dim dataObject As IDataObject

        dataObject = Clipboard.GetDataObject
        If dataObject Is Nothing Then
            Return False
        End If

        Dim xmlString As Object = dataObject.GetData(MOVING_WEDGE_CLIPBOARD_FORMAT)
        If xmlString Is Nothing Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Throws when the format is absent, and XmlSerializer throws on malformed XML. Each pasted
    ''' wedge has its equation recomputed with the current RotationAngle, so the rotation should be
    ''' set before pasting.
    ''' </summary>
    Public Function ReadSpecifiedWedgesFromClipboard() As List(Of Slope_DEF.Wedge)
        Dim xmlString As Object = Clipboard.GetData(SPECIFIED_WEDGE_CLIPBOARD_FORMAT)
        If xmlString Is Nothing Then
            Throw New IO.InvalidDataException("Missing clipboard object, possibly out of memory")
        End If

        Dim sreader As StringReader = New StringReader(xmlString.ToString)
        Dim xmlser As XmlSerializer = New XmlSerializer(GetType(List(Of Slope_DEF.Wedge)))
        Dim wList As List(Of Slope_DEF.Wedge) = CType(xmlser.Deserialize(sreader), List(Of Slope_DEF.Wedge))
        sreader.Close()

        For Each oneWedge As Slope_DEF.Wedge In wList
            Geometry.CalculateWedgeEquation(oneWedge, RotationAngle)
        Next

        Return wList
    End Function

    ''' <summary>
    ''' Unlike specified wedges, moving wedges come back as stored with nothing recomputed.
    ''' </summary>
    Public Function ReadMovingWedgesFromClipboard() As List(Of Slope_DEF.Moving_Wedge)
        Dim xmlString As Object = Clipboard.GetData(MOVING_WEDGE_CLIPBOARD_FORMAT)
        If xmlString Is Nothing Then
            Throw New IO.InvalidDataException("Missing clipboard object, possibly out of memory")
        End If

        Dim sreader As StringReader = New StringReader(xmlString.ToString)
        Dim xmlser As XmlSerializer = New XmlSerializer(GetType(List(Of Slope_DEF.Moving_Wedge)))
        Dim wList As List(Of Slope_DEF.Moving_Wedge) = CType(xmlser.Deserialize(sreader), List(Of Slope_DEF.Moving_Wedge))
        sreader.Close()

        Return wList
    End Function

End Class

'slices in the down-slope direction
Public Class ColumnGrid
    ''' <summary>
    ''' The node counts and spacings describe the same lattice as Slope3D.pX and pY: node 0 on the
    ''' rectangle's low edge and node n - 1 on its high edge.
    ''' </summary>
    Public nx, ny As Integer
    Public rect As New BoundingBox2d()
    Public dx, dy As Double

    Public rotationOrigin As Vector2d
    Public rotationAngle As Double
    ''' <summary>
    ''' Fractional indices are allowed: with MinX = 0 and dx = 2, ix = -0.5 gives -1, half a cell
    ''' outside the first node. The rotation fields are not applied here, so points stay in the
    ''' frame of rect.
    ''' </summary>
    Public Function ColumnPoint(ByVal ix As Double, ByVal iy As Double) As Vec2
        Return New Vec2(rect.MinX + dx * ix, rect.MinY + dy * iy)
    End Function

    ''' <summary>
    ''' The rectangle comes from SlopeLimit_Rotated, so that must already match the current
    ''' settings. The branches are tried in order: rotation off gives a NaN angle and no origin; a
    ''' running solver takes the model's current angle ahead of any result source; a result source
    ''' supplies the critical angle and origin; otherwise the angle in the settings is used.
    ''' </summary>
    Public Shared Function Make(dataSrc As SYMENIAFrontEndModelSource, beDataSource As SVSBEMesh.SYMENIAAcuMeshDataSource) As ColumnGrid
        Dim xMin As Double = dataSrc.slpSlope3D.SlopeLimit_Rotated.XS
        Dim xMax As Double = dataSrc.slpSlope3D.SlopeLimit_Rotated.XE
        Dim yMin As Double = dataSrc.slpSlope3D.SlopeLimit_Rotated.YS
        Dim yMax As Double = dataSrc.slpSlope3D.SlopeLimit_Rotated.YE
        Dim numX As Integer = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.nX
        Dim numY As Integer = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.nY

        ' The steps are computed here from the settings with the same formula as CalculateDx, not
        ' copied from Slope3D's dx and dy.
        Dim stepX As Double = (xMax - xMin) / (numX - 1)
        Dim stepY As Double = (yMax - yMin) / (numY - 1)

        Dim rotationAngle As Double
        Dim rotationOrigin As Vector2d
        If Not dataSrc.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then
            rotationAngle = Double.NaN
            rotationOrigin = Nothing
        ElseIf dataSrc.SlopeSolverIsRunning Then ' dont need to care about return critical values when the solver is running 
            'this case we need to handle inside the solvers for each different rotating angle 
            rotationAngle = dataSrc.slpSlope3D.RotationAngle
            rotationOrigin = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
        ElseIf beDataSource IsNot Nothing Then
            rotationAngle = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.CriticalRotationAngle(beDataSource)
            rotationOrigin = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.CriticalRotationOrigin(beDataSource)
        Else
            rotationAngle = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle()
            rotationOrigin = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
        End If

        Return New ColumnGrid With {
            .rect = New BoundingBox2d(xMin, xMax, yMin, yMax), .nx = numX, .ny = numY,
            .dx = stepX, .dy = stepY, .rotationAngle = rotationAngle, .rotationOrigin = rotationOrigin}
    End Function

    ''' <summary>
    ''' Uses the unrotated limits and reports an angle of 0, whereas Make reports NaN when rotation
    ''' is off; callers that test for NaN treat the two grids differently.
    ''' </summary>
    Public Shared Function MakeNonRotated(dataSrc As SYMENIAFrontEndModelSource) As ColumnGrid
        Dim xMin As Double = dataSrc.slpSlope3D.SlopeLimit.XS
        Dim xMax As Double = dataSrc.slpSlope3D.SlopeLimit.XE
        Dim yMin As Double = dataSrc.slpSlope3D.SlopeLimit.YS
        Dim yMax As Double = dataSrc.slpSlope3D.SlopeLimit.YE
        Dim numX As Integer = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.nX
        Dim numY As Integer = dataSrc.GlobalModelSettings.SlopeAnalysisSettings.nY

        Dim stepX As Double = (xMax - xMin) / (numX - 1)
        Dim stepY As Double = (yMax - yMin) / (numY - 1)
        Dim rotationAngle As Double = 0.0
        Dim rotationOrigin As Vector2d = Nothing

        Return New ColumnGrid With {
            .rect = New BoundingBox2d(xMin, xMax, yMin, yMax), .nx = numX, .ny = numY,
            .dx = stepX, .dy = stepY, .rotationAngle = rotationAngle, .rotationOrigin = rotationOrigin}
    End Function

End Class

''' <summary>
''' Values are stored row by row, index y * nx + x, with the first and last node of each axis on the
''' rectangle's edges.
''' </summary>
<Serializable()> Public Class SpatialImage
    Public nx, ny As Integer
    Public rect As BoundingBox2d
    Public vals() As Double

    ''' <summary>
    ''' vx is shared scratch space for the four row results of SampleLocal, so one instance must not
    ''' be sampled from two threads at once.
    ''' </summary>
    Private vx(3) As Double
    Private v(3) As Double

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Deep copy: the rectangle and the values are duplicated, so changes to either image don't
    ''' reach the other.
    ''' </summary>
    Public Sub New(ByVal other As SpatialImage)
        nx = other.nx
        ny = other.ny
        rect = New BoundingBox2d(other.rect)
        ReDim vals(other.vals.Length - 1)
        other.vals.CopyTo(vals, 0)
    End Sub
    ''' <summary>
    ''' The values start at zero; callers fill them afterwards.
    ''' </summary>
    Public Sub New(nx As Integer, ny As Integer, rect As BoundingBox2d)
        Me.nx = nx
        Me.ny = ny
        ReDim vals(nx * ny - 1)
        Me.rect = New BoundingBox2d(rect)
    End Sub

    ' sample the data assuming that coordinates are normalized to [0,1]
    Public Function SampleLocal(ByVal x As Double, ByVal y As Double) As Double
        ' Clamping 1.0 to just below it keeps the floored index at most n - 2, so the ix + 1 and
        ' iy + 1 reads stay inside the array. Negative inputs are not clamped, so x and y must be
        ' at least 0.
        If x >= 1.0 Then x = 0.9999999
        If y >= 1.0 Then y = 0.9999999
        x *= nx - 1
        y *= ny - 1
        Dim ix As Integer = Math.Floor(x)
        Dim iy As Integer = Math.Floor(y)

        ' Catmull-Rom needs nodes ix - 1 to ix + 2, so near an edge the code falls back to
        ' bilinear interpolation. Example with nx = 5: x = 0.5 scales to 2.0, ix = 2, ix + 2 = 4 <
        ' 5, so the cubic path runs; x = 0.8 scales to 3.2, ix = 3, ix + 2 = 5, so it is bilinear.
        ' Images with fewer than 4 nodes on an axis are always bilinear.
        If ix <= 0 OrElse
           ix + 2 >= nx OrElse
           iy <= 0 OrElse
           iy + 2 >= ny Then
            Dim yrow = iy * nx
            Dim v00 = vals(yrow + ix)
            Dim v10 = vals(yrow + ix + 1)

            Dim yrow2 = yrow + nx
            Dim v01 = vals(yrow2 + ix)
            Dim v11 = vals(yrow2 + ix + 1)

            Dim tx = x - ix
            Dim tmp0 = v00 + tx * (v10 - v00)
            Dim tmp1 = v01 + tx * (v11 - v01)
            Return tmp0 + (y - iy) * (tmp1 - tmp0)
        End If

        ' Each of the four rows iy - 1 to iy + 2 is first interpolated along x, then one more
        ' Catmull-Rom pass along y runs through those four values.
        For n = -1 To 2
            Dim yrow As Integer = (iy + n) * nx
            vx(n + 1) = InterpCatmull(x - ix,
                                       vals(yrow + ix - 1),
                                       vals(yrow + ix),
                                       vals(yrow + ix + 1),
                                       vals(yrow + ix + 2))
        Next
        Return InterpCatmull(y - iy,
                             vx(0), vx(1), vx(2), vx(3))
    End Function

    ''' <summary>
    ''' Takes world coordinates; points on the edge are inside, points beyond it give NaN. Example:
    ''' with rect from 0 to 10 in x, x = 5 maps to 0.5 before sampling.
    ''' </summary>
    Public Function Sample(ByVal x As Double, ByVal y As Double) As Double
        If x < rect.MinX OrElse
           x > rect.MaxX OrElse
           y < rect.MinY OrElse
           y > rect.MaxY Then
            Return Double.NaN
        Else
            Return SampleLocal((x - rect.MinX) / rect.DeltaX,
                               (y - rect.MinY) / rect.DeltaY)
        End If
    End Function

    ''' <summary>
    ''' Keeps the rectangle and changes only the node counts, so both new counts must be at least 2.
    ''' Node x is sampled at x / (nx - 1), and the final 1.0 is pulled back by the clamp in
    ''' SampleLocal.
    ''' </summary>
    Public Function MakeResampled(ByVal nx As Integer, ByVal ny As Integer) As SpatialImage
        If nx = Me.nx AndAlso
           ny = Me.ny Then
            Return New SpatialImage(Me)
        End If
        Dim result As New SpatialImage(nx, ny, rect)
        For y = 0 To ny - 1
            Dim yy As Double = CDbl(y) / (ny - 1)
            For x = 0 To nx - 1
                Dim xx As Double = CDbl(x) / (nx - 1)
                result.vals(y * nx + x) = SampleLocal(xx, yy)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' The world position of node (x, y); x = nx - 1 lands on MaxX.
    ''' </summary>
    Public Function GetPixelCoords(ByVal x As Integer, ByVal y As Integer) As Vec2
        Return New Vec2(rect.MinX + x * (rect.DeltaX / (nx - 1)),
                        rect.MinY + y * (rect.DeltaY / (ny - 1)))
    End Function

    ''' <summary>
    ''' Covers the index bounding box of the active columns, widened by half a cell on each side,
    ''' with span + 2 nodes per axis so the node spacing equals the column spacing. Example: columns
    ''' ix 3 to 5 give nx = 4 and nodes at 2.5, 3.5, 4.5 and 5.5 in index units, the edges of the
    ''' three cells. The mass needs at least one active column, and the values are left at zero.
    ''' </summary>
    Public Shared Function MakeFromMass(ByVal mass As SlidingMass3D, ByVal colGrid As ColumnGrid) As SpatialImage
        Dim minX As Integer = Integer.MaxValue
        Dim maxX As Integer = Integer.MinValue
        Dim minY As Integer = Integer.MaxValue
        Dim maxY As Integer = Integer.MinValue
        For Each col In mass.ActiveColumns
            If col.ix < minX Then minX = col.ix
            If col.ix > maxX Then maxX = col.ix
            If col.iy < minY Then minY = col.iy
            If col.iy > maxY Then maxY = col.iy
        Next
        Dim p0 = colGrid.ColumnPoint(minX - 0.5, minY - 0.5)
        Dim p1 = colGrid.ColumnPoint(maxX + 0.5, maxY + 0.5)
        Return New SpatialImage(2 + maxX - minX, 2 + maxY - minY,
                                New BoundingBox2d(p0.X, p1.X, p0.Y, p1.Y))
    End Function

    'interpolate value v between v1 and v2 with parameter [0,1] t using catmull-rom tangents from v0 and v3
    Private Function InterpCatmull(ByVal t As Double, ByVal v0 As Double, ByVal v1 As Double, ByVal v2 As Double, ByVal v3 As Double) As Double
        ' The Catmull-Rom cubic returns v1 at t = 0 and v2 at t = 1, and reproduces straight lines
        ' exactly: values 0, 1, 2, 3 at t = 0.5 give 0.5 * (2 + 1 + 0 + 0) = 1.5.
        Dim p1DoubleTimesT = 2.0 * v1
        Dim p0m2p3 = v2 - v0
        Dim p0Times2m5p1p4m2p3 = 2.0 * v0 - 5.0 * v1 + 4.0 * v2 - v3
        Dim p1m3p2mp0p3 = -v0 + 3.0 * v1 - 3.0 * v2 + v3
        Return 0.5 * (p1DoubleTimesT + p0m2p3 * t + p0Times2m5p1p4m2p3 * t * t + p1m3p2mp0p3 * t * t * t)
    End Function
End Class

''' <summary>
''' Bit n of the stored Integer is switch n. Equality compares only the raw integer, so two values
''' agree exactly when the same bits are set.
''' </summary>
<Serializable()> Public Structure SlipEnabledFlags
    Private flags As Integer

    Public Sub New(ByVal allEnabled As Boolean)
        flags = 0
        If allEnabled Then
            ' Integer.MaxValue sets bits 0 through 30 and leaves the sign bit clear; AllEnabled
            ' compares against this exact value.
            flags = Integer.MaxValue
        End If
    End Sub
    Public Sub New(ByVal flagValues As Integer)
        flags = flagValues
    End Sub

    Public Shared Operator =(ByVal a As SlipEnabledFlags, ByVal b As SlipEnabledFlags) As Boolean
        Return a.flags = b.flags
    End Operator
    Public Shared Operator <>(ByVal a As SlipEnabledFlags, ByVal b As SlipEnabledFlags) As Boolean
        Return a.flags <> b.flags
    End Operator

    ''' <summary>
    ''' Meaningful for indices 0 to 30, the bits the all-enabled value covers. Setting a flag ORs
    ''' its bit in and clearing it ANDs it out, so the other flags are never touched.
    ''' </summary>
    Default Public Property FlagIndexer(ByVal flagIndex As Integer) As Boolean
        Get
            Return (flags And (1 << flagIndex)) > 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                flags = flags Or (1 << flagIndex)
            Else
                flags = flags And Not (1 << flagIndex)
            End If
        End Set
    End Property
    Public ReadOnly Property AnyEnabled() As Boolean
        Get
            ' True when the packed value is positive, which is the case when at least one of bits
            ' 0 to 30 is set and bit 31 is clear.
            Return flags > 0
        End Get
    End Property
    Public ReadOnly Property AllEnabled() As Boolean
        Get
            Return flags = Integer.MaxValue
        End Get
    End Property
    Public ReadOnly Property RawFlags() As Integer
        Get
            Return flags
        End Get
    End Property

    ''' <summary>
    ''' Gives "All" when every switch is on, an empty string when none is, and otherwise the enabled
    ''' indices separated by spaces. Example: flags = 5 sets bits 0 and 2, builds "0 2 ", and the
    ''' final Substring drops the trailing space to give "0 2".
    ''' </summary>
    Public Overrides Function ToString() As String
        If AllEnabled Then
            Return "All"
        ElseIf Not AnyEnabled Then
            Return ""
        End If

        Dim result = ""
        For n = 0 To 31
            If Me(n) Then result &= String.Format("{0} ", n)
        Next
        Return result.Substring(0, result.Length - 1)
    End Function
End Structure
End Namespace
