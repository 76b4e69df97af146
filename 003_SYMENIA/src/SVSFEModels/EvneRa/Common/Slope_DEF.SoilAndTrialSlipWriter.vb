' Defines the value types used by slope models, a soil material, and a writer that stores groups
' of 2D and 3D trial slip surfaces in an LZ4-compressed binary file. The soil class takes legacy
' cohesion, friction angle and unit weight values from XML and hands them to newer soil settings
' once. For the writer, callers register groups with Add and then call Write, which opens the file
' and runs WriteGroup for each group. WriteGroup stores each slip as differences from the one
' before it, starting again from a blank reference every 50 slips or after a NaN. Each number is
' scaled by 1000 to a Long, zigzag-encoded and written as 7-bit variable-length bytes.
Imports System.IO
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions

Namespace SVSFEModels.EvneRa.Common

    Partial Public Class Slope_DEF
        <Serializable()>
        Public Structure StressOnBase
            Public normal As Double                             'unit: kN/m^2
            Public shear As Double                              'unit: kN/m^2
        End Structure

        ''' <summary>
        ''' A planar discontinuity given as the plane Ax+By+Cz=D with a point x0,y0,z0.
        ''' TrialSlipWriter stores only A, B, C, D, Dip, DipDir, Discontinuity_Soil_Index, x0, y0
        ''' and z0, so showStrikeDip, strikeDipLocation, AlfaXZ and AlfaYZ do not survive a write.
        ''' </summary>
        <Serializable()>
        Public Structure Wedge
            Dim Dip As Double
            Dim DipDir As Double

            Dim Discontinuity_Soil_Index As Integer
            Dim x0 As Double
            Dim y0 As Double
            Dim z0 As Double
            Dim showStrikeDip As Boolean
            Dim strikeDipLocation As Geometry.Vector3d          'location of dip & dipdirection


            Dim A As Double
            Dim B As Double                                     'Ax+By+Cz=D plane equation
            Dim C As Double
            Dim D As Double
            Dim AlfaXZ As Double
            Dim AlfaYZ As Double
        End Structure

        ''' <summary>
        ''' Each member has an explicit value, so reordering the members does not change their
        ''' numbers.
        ''' </summary>
        <Serializable()>
        Public Enum SUPPORT_TYPE As Integer
            END_ANCHORED = 0
            GEOTEXTILE = 1
            GROUTED_TIEBACK = 2
            GROUTED_TIEBACK_WITH_FRICTION = 3
            MICRO_PILE = 4
            SOIL_NAIL = 5
            SOIL_NAIL_HONGKONG_PRACTICE = 6
            USER_DEFINED = 7        'user input for all and the effect of interslice normal force

        End Enum

        ''' <summary>
        ''' Members take the implicit values 0, 1 and 2 in declaration order, so inserting a member
        ''' ahead of others renumbers the ones after it.
        ''' </summary>
        <Serializable()>
        Public Enum SlipSurface_Status

            VALID_FOS
            NON_VALID_MASS

            'this value is not going to be changed whether a surface is converged or not
            'any surface that will be calculated, it is valid mass so, it has a FOS value
            'so, there is a very slim chance to occur since, EvneRa automaticallly calculates
            'a FOS value even though something went wrong in the way
            NON_CONVERGED

        End Enum

        <Serializable()>
        Public Structure SlopeLimit_3D
            Dim blnAutoUpdate As Boolean
            Dim XS As Double
            Dim XE As Double
            Dim YS As Double
            Dim YE As Double

            Dim zMin As Double
            Dim zMax As Double
            Dim Selected As Boolean

            Dim LimitID As Integer
        End Structure

        <Serializable()>
        Public Structure Tension_Crack_3D

            Public TensionOption As Constant.TENSION_CRACK_TYPE_3D

            'Sliding mass location and depth for weak surface failure.
            'Only used in Mathematical TC
            Public Tension_Crack_X As Double
            Public Tension_Crack_Depth As Double
            Public PctFilled As Double

            'Irregular Tension crack
            Public tensionCrackPolyline As Geometry.Polyline2

            'Tension crack 3D surface through given polyline
            Public TensionCrackSurface As OneSurface
            Public Show As Boolean
            Public LineKey As Integer

        End Structure

        <Serializable>
        Public Structure Support_POINT
            Public distance As Double
            Public capacity As Double             'changed from grout load and shear load
        End Structure

        ''' <summary>
        ''' The XmlElement attributes set short element names. A field can be renamed without
        ''' changing the XML, but changing an attribute name stops existing XML from loading into
        ''' that field.
        ''' </summary>
        <Serializable()>
        Public Structure TOTAL_MASS_INFO
            <Xml.Serialization.XmlElement("M")>
            Public Mass As Double                       'M unit: kkN.s^2 == Kg
            <Xml.Serialization.XmlElement("V")>
            Public Volume As Double                     'V unit: cubic m
            <Xml.Serialization.XmlElement("RM")>
            Public Resisting_M As Double                'Resisting (Mo)
            <Xml.Serialization.XmlElement("RF")>
            Public Resisting_F As Double                'Resisting (Fo)
            <Xml.Serialization.XmlElement("AM")>
            Public Activating_M As Double               'activating (Mo)
            <Xml.Serialization.XmlElement("AF")>
            Public Activating_F As Double               'activating (Fo)
            <Xml.Serialization.XmlElement("A")>
            Public SlidingSurfaceArea As Double         'A unit sq. meter
            <Xml.Serialization.XmlElement("C")>
            Public ActiveColumns As Double              'c
            <Xml.Serialization.XmlElement("VSS_M")>
            Public VSS_M As Double    'kips
            <Xml.Serialization.XmlElement("VSS_F")>
            Public VSS_F As Double    'kips

        End Structure

        <Serializable()>
        Public Structure TensionCrackForceAndMoment
            Public aL As Double
            Public aR As Double
            Public afL As Double
            Public afR As Double
        End Structure

        <Serializable()>
        Public Structure TWOWAY_PAIR
            Public fistIndex As Integer
            Public SecondIndex As Integer
        End Structure

    End Class


    ''' <summary>
    ''' A soil material. Its legacy XML values land in private fields through the write-only
    ''' *FromSVM properties, and CopyOldSettings later moves them into a SOIL_GENERAL. Visitors
    ''' reach the soil through Accept.
    ''' </summary>
    <Serializable()>
    Public Class Slope_Soil
        Implements SYMENIA.SVSFEModels.Materials.AcceptsVisitors

        ''' <summary>
        ''' Set when either the ci or the phi element was read, and cleared by CopyOldSettings.
        ''' Cohesion and friction angle are therefore copied as a pair.
        ''' </summary>
        Private _svmContainsCandPhi As Boolean = False
        ''' <summary>
        ''' Defaults of 1 and 35 apply when the element is absent, and the setters restore them when
        ''' the element is empty.
        ''' </summary>
        Private _ci As Double = 1       '(kPa) cohesion intercept
        Private _phi As Double = 35      '(deg) friction angle

        Private _svmContainsUW As Boolean = False
        ''' <summary>
        ''' Has no initializer, so it stays 0 until the XML setter runs. An empty element gives 20.
        ''' </summary>
        Private _UnitWeight As Double

        Private descr As String = "aSoil"
        Private id As Integer

        '1- phi  is for coulumb strength: Tau=RN*(Phi+ci)
        '2- or phi is the increament in base friction angle due to the total suction or the increament in the 
        '   strength due to the total suction by the formula Strength = RN*TAN_PHI+Ci + (Ru*phib )TAN_PHI
        Public phib As Double               'If Ru<>0 u r using option 2: phi_b: if it is 0 (degree), using option 1: ci & phi

        Private Strength As Double = 1.0

        Public blnUnitWeightAbove As Boolean = False    'when true unit weight above refers to the total unit weight above the 
        Private _UnitWeightAbove As Double

        'if Ru<>0 u r using option 2: phi_b: if it is 0 (degree), using option 1: ci ansd phi
        Private Ru As Double = 0.0

        Public blnWaterSurfaceGridON As Boolean = True

        Private Bbar As Double = 0.0
        Private AddBbarToPiez As Boolean = False

        Public MaterialStrength As MaterialStrength

        Public ShearBox As DirectShear          'only used as an option to invert for c & phi from user provided shear box data points
        Public ShearTriaxial As ShearTriaxial
        Public blnUseConstantSuction As Boolean
        Public ConstantSuction As Single

        Public liquefactionSettings As Slope_DEF.REGION_LIQUEFACTION_SETTINGS


        Public blnUseDifferentSoilAboveWT As Boolean = False
        Public childSoilIndex As Integer

        ''' <summary>
        ''' Creates the strength, direct-shear and triaxial objects so they are not Nothing right
        ''' after construction. Constant suction starts off.
        ''' </summary>
        Public Sub New()
            Me.MaterialStrength = New MaterialStrength
            If ShearBox Is Nothing Then
                ShearBox = New DirectShear
            End If
            If Me.ShearTriaxial Is Nothing Then
                Me.ShearTriaxial = New ShearTriaxial
            End If

            Me.blnUseConstantSuction = False
        End Sub

        Public Property IDNumber() As Integer
            Get
                Return id
            End Get
            Set(ByVal value As Integer)
                id = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return descr
            End Get
            Set(ByVal value As String)
                descr = value
            End Set
        End Property

        Public Property RuValue As Double
            Get
                Return Ru
            End Get
            Set(value As Double)
                Ru = value
            End Set
        End Property

        Public Property BbarValue As Double
            Get
                Return Bbar
            End Get
            Set(value As Double)
                Bbar = value
            End Set
        End Property

        Public Property AddBbarToPiezValue As Boolean
            Get
                Return AddBbarToPiez
            End Get
            Set(value As Boolean)
                AddBbarToPiez = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing, so this property only takes values in during deserialization
        ''' and never reports one back. The setter converts through Single, so "0.1" is stored with
        ''' Single precision rather than as the exact Double 0.1. A non-numeric string throws
        ''' InvalidCastException.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("ci")>
        Public Property ciFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                _svmContainsCandPhi = True
                If value = "" Then
                    _ci = 1
                Else
                    _ci = CSng(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as ciFromSVM, but an empty element restores the 35 degree default.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("phi")>
        Public Property phiFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                _svmContainsCandPhi = True
                If value = "" Then
                    _phi = 35
                Else
                    _phi = CSng(value)
                End If
            End Set
        End Property


#Region "Kmatrix related properties"

        Public Property UnitWeightAbove As Double
            Get
                Return _UnitWeightAbove
            End Get
            Set(value As Double)
                _UnitWeightAbove = value
            End Set
        End Property

        ''' <summary>
        ''' Same pattern for unit weight, with 20 used when the element is empty.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("UnitWeightValue")>
        Public Property UnitWeightValueFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                _svmContainsUW = True
                If value = "" Then
                    _UnitWeight = 20
                Else
                    _UnitWeight = CSng(value)
                End If
            End Set
        End Property

#End Region
#Region "New Implmentation"

        ''' <summary>
        ''' Copies only the values that were read from XML, then clears each flag so that a second
        ''' call copies nothing. If only phi was present, Cohesion still receives _ci, which is the
        ''' default 1 unless it was set earlier.
        ''' </summary>
        Public Sub CopyOldSettings(ByRef generalSettings As SOIL_GENERAL)
            If _svmContainsCandPhi Then
                generalSettings.Cohesion = _ci
                generalSettings.FrictionAngle = _phi
                _svmContainsCandPhi = False
            End If
            If _svmContainsUW Then
                generalSettings.UnitWeight = _UnitWeight
                _svmContainsUW = False
            End If
        End Sub

        ''' <summary>
        ''' Double dispatch: the call resolves to the visitor's overload that takes a Slope_Soil.
        ''' </summary>
        Public Sub Accept(ByVal visitor As SYMENIA.SVSFEModels.Materials.Visitor) Implements SYMENIA.SVSFEModels.Materials.AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub


#End Region


    End Class


    ''' <summary>
    ''' Serializes registered slip groups into a ".svas" file next to the analysis file. The byte
    ''' layout (bitfields, field order, delta references, reset points) must match the reader
    ''' exactly.
    ''' </summary>
    Public Class TrialSlipWriter
        ''' <summary>
        ''' The slips at group indices 0, 50, 100 and so on are written against a blank reference,
        ''' so the reader can resynchronize at those points. The reader uses the same interval, so
        ''' changing this value breaks existing files.
        ''' </summary>
        Public Const FreshSlipIncrement As Integer = 50

        ''' <summary>
        ''' A fixed Long written in place of any NaN value. It goes through the same zigzag and
        ''' varint coding as other integers.
        ''' </summary>
        Public Const NaNAsLong = &H3FFFFFFFFFFFFFFFL

        ''' <summary>
        ''' The first value in the stream, written by BinaryWriter as a plain 4-byte Int32 rather
        ''' than as a varint.
        ''' </summary>
        Private Const Version = 1002000

        Private fpath As String

        ''' <summary>
        ''' Keyed by group id. Calling Add again with the same id replaces the earlier list.
        ''' </summary>
        Private groups3d As New Dictionary(Of Integer, IList(Of Slope_DEF.OneSlipSurface_3D))
        Private groups2d As New Dictionary(Of Integer, IList(Of Slope_DEF.OneSlipSurface))

        ''' <summary>
        ''' Assigned only inside Write. WriteGroup and the Write* helpers rely on it, so they work
        ''' only while Write is running.
        ''' </summary>
        Private writer As BinaryWriter

        ''' <summary>
        ''' Raised by FloatToInt when it meets NaN. The next slip then starts from a blank
        ''' reference, because a delta taken against a NaN value cannot be rebuilt.
        ''' </summary>
        Private needReset As Boolean = False

        ''' <summary>
        ''' Keeps the directory and base name and swaps the extension, so "proj\model.sva" becomes
        ''' "proj\model.svas".
        ''' </summary>
        Public Sub New(svaPath As String)
            fpath = IO.Path.Combine(IO.Path.GetDirectoryName(svaPath), IO.Path.GetFileNameWithoutExtension(svaPath)) & ".svas"
        End Sub

        Public Sub Add(groupId As Integer, slips As IList(Of Slope_DEF.OneSlipSurface_3D))
            groups3d(groupId) = slips
        End Sub

        Public Sub Add(groupId As Integer, slips As IList(Of Slope_DEF.OneSlipSurface))
            groups2d(groupId) = slips
        End Sub

        Public Sub Write()
            ' FileMode.Create overwrites any existing file.
            Using fstream = New FileStream(fpath, FileMode.Create)
                ' The last argument, 4 * 1024 * 1024 = 4,194,304 bytes, is the LZ4 block size.
                Using compressStream = New LZ4.LZ4Stream(fstream, LZ4.LZ4StreamMode.Compress, LZ4.LZ4StreamFlags.IsolateInnerStream, 4 * 1024 * 1024)
                    ' leaveOpen stops the BinaryWriter from closing the LZ4 stream. The nested
                    ' Using blocks then flush and close the writer, the compressor and the file,
                    ' in that order.
                    Using writer = New BinaryWriter(compressStream, Text.Encoding.UTF8, leaveOpen:=True)
                        Me.writer = writer

                        writer.Write(Version)

                        ' Each group count is a plain Int32. Groups are sorted by key so the
                        ' output does not depend on dictionary insertion order.
                        writer.Write(groups3d.Count)
                        For Each kvp In groups3d.OrderBy(Function(k) k.Key)
                            WriteGroup(kvp.Key, kvp.Value)
                        Next

                        ' The 2D section always follows the 3D one, and its count is written even
                        ' when it is zero.
                        writer.Write(groups2d.Count)
                        For Each kvp In groups2d.OrderBy(Function(k) k.Key)
                            WriteGroup(kvp.Key, kvp.Value)
                        Next
                        ' A fixed end marker, encoded through zigzag and varint like any other
                        ' integer.
                        WriteInt(&H12D687L)
                    End Using
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Writes the group id and slip count as plain Int32s. For each slip it then writes a
        ''' bitfield byte, an optional method byte, a status byte and varint-coded numbers, most of
        ''' them differences from the previous slip.
        ''' </summary>
        Private Sub WriteGroup(gid As Integer, slips As IList(Of Slope_DEF.OneSlipSurface_3D))
            writer.Write(gid) : writer.Write(slips.Count) ' Group ID, and number of slips in it.
            ' Blank references, so the first slip's deltas equal its absolute values.
            Dim oldSlip As New Slope_DEF.OneSlipSurface_3D
            Dim oldEllipzoid As New Slope_DEF.Ellipsoid
            Const fieldSize As Byte = 1
            For i = 0 To slips.Count - 1
                Dim slip As Slope_DEF.OneSlipSurface_3D = slips(i)
                slip.Round()
                If needReset OrElse i Mod FreshSlipIncrement = 0 Then
                    oldSlip = New Slope_DEF.OneSlipSurface_3D 'We're resetting this in the reader too.
                    oldEllipzoid = New Slope_DEF.Ellipsoid
                    needReset = False
                End If
                ' Infinity has to be removed before FloatToInt, because converting it to Long
                ' throws OverflowException.
                If Double.IsInfinity(slip.maxDepth) OrElse Double.IsNaN(slip.maxDepth) Then slip.maxDepth = 0
                If Double.IsInfinity(slip.Volume) OrElse Double.IsNaN(slip.Volume) Then slip.Volume = 0
                If Double.IsNaN(slip.RotationAngle) Then slip.RotationAngle = 0

                ' Capping at 1e7 keeps the scaled value at or below 1e10, well within Long. NaN
                ' fails this comparison and is handled by FloatToInt.
                If slip.FactorOfSafety > 10000000 Then
                    slip.FactorOfSafety = 10000000
                End If

                If slip.maxDepth >= 10000000000 Then slip.maxDepth = 0
                'Bitfield
                Dim methodChanged = slip.MethodIndex <> oldSlip.MethodIndex
                ' Bit layout: 1 method changed, 2 ellipsoid present, 4 wedges present, 8 outline
                ' with points, 16 ValidFOS, 32 all weak surfaces enabled, 64 all wedges enabled,
                ' 128 ellipsoid centre equals centerPoint. For example, a changed method with an
                ' ellipsoid and a valid FOS gives 1+2+16 = 19.
                Dim field As Byte = 0
                If methodChanged Then field = field Or fieldSize
                If slip.Ellipzoid IsNot Nothing Then field = field Or (fieldSize << 1)
                If Not slip.WedgeList.IsNullOrEmpty Then field = field Or (fieldSize << 2)
                If Not slip.SurfaceOutline.IsNullOrEmpty AndAlso Not slip.SurfaceOutline(0).Points.IsNullOrEmpty Then field = field Or (fieldSize << 3)
                If slip.ValidFOS Then field = field Or (fieldSize << 4)
                If slip.EnabledWeakSurfs.AllEnabled Then field = field Or (fieldSize << 5)
                If slip.EnabledWedges.AllEnabled Then field = field Or (fieldSize << 6)
                ' Uses exact equality. When it holds, centerPoint is not written and the reader
                ' takes it from the ellipsoid centre.
                Dim centerPtSame = slip.Ellipzoid IsNot Nothing AndAlso slip.Ellipzoid.x0 = slip.centerPoint.X AndAlso slip.Ellipzoid.y0 = slip.centerPoint.Y AndAlso slip.Ellipzoid.z0 = slip.centerPoint.Z
                If centerPtSame Then field = field Or (fieldSize << 7)

                ' Write field bitfield.
                writer.Write(field)
                If methodChanged Then writer.Write(CByte(slip.MethodIndex))
                writer.Write(CByte(slip.Status))
                ' Both factors of safety are written as absolute values, not deltas.
                WriteFloat(slip.FactorOfSafety)
                WriteFloat(Math.Min(slip.FOS_Lowest, 10000000.0))
                ' Deltas keep the integers small. An IterationIndex of 120 after 119 gives 1,
                ' which zigzags to 2 and fits in one byte.
                WriteInt(slip.IterationIndex - oldSlip.IterationIndex)
                WriteInt(slip.SubIndex - oldSlip.SubIndex)
                ' Raw flags are written only when bit 64 or bit 32 is clear, so the reader checks
                ' those bits before reading them.
                If Not slip.EnabledWedges.AllEnabled Then WriteInt(slip.EnabledWedges.RawFlags)
                If Not slip.EnabledWeakSurfs.AllEnabled Then WriteInt(slip.EnabledWeakSurfs.RawFlags)
                WriteInt(slip.EnabledBedding - oldSlip.EnabledBedding)
                WriteFloat(slip.RotationAngle - oldSlip.RotationAngle)
                WriteFloat(slip.maxDepth - oldSlip.maxDepth)
                WriteFloat(slip.Volume - oldSlip.Volume)
                WriteFloat(slip.alphaX - oldSlip.alphaX)
                WriteFloat(slip.topCenterPoint.X - oldSlip.topCenterPoint.X)
                WriteFloat(slip.topCenterPoint.Y - oldSlip.topCenterPoint.Y)
                WriteFloat(slip.topCenterPoint.Z - oldSlip.topCenterPoint.Z)
                WriteFloat(slip.topRadius - oldSlip.topRadius)
                WriteFloat(slip.topRadiusY - oldSlip.topRadiusY)
                ' The ellipsoid is compared with the last slip that had one, not necessarily the
                ' previous slip, because oldEllipzoid is updated only when an ellipsoid is
                ' present.
                If slip.Ellipzoid IsNot Nothing Then
                    ' Write Ellipzoid.
                    WriteFloat(slip.Ellipzoid.x0 - oldEllipzoid.x0)
                    WriteFloat(slip.Ellipzoid.y0 - oldEllipzoid.y0)
                    WriteFloat(slip.Ellipzoid.z0 - oldEllipzoid.z0)
                    WriteFloat(slip.Ellipzoid.rx - oldEllipzoid.rx)
                    WriteFloat(slip.Ellipzoid.ry - oldEllipzoid.ry)
                    WriteFloat(slip.Ellipzoid.rz - oldEllipzoid.rz)
                    WriteFloat(slip.Ellipzoid.ny - oldEllipzoid.ny)
                End If
                If Not centerPtSame Then
                    WriteFloat(slip.centerPoint.X - oldSlip.centerPoint.X)
                    WriteFloat(slip.centerPoint.Y - oldSlip.centerPoint.Y)
                    WriteFloat(slip.centerPoint.Z - oldSlip.centerPoint.Z)
                End If
                ' Each vertex is stored relative to the vertex before it, and the chain runs
                ' across all point lists. It starts from the origin for every slip rather than
                ' from oldSlip.
                If Not slip.SurfaceOutline.IsNullOrEmpty AndAlso Not slip.SurfaceOutline(0).Points.IsNullOrEmpty Then
                    WriteInt(slip.SurfaceOutline.Count)
                    Dim lastvert As New Geometry.SIMPLE_3D_POINT_F(0, 0, 0)
                    For Each ptlist In slip.SurfaceOutline
                        WriteInt(ptlist.Points.Count)
                        For Each vert In ptlist.Points
                            WriteFloat(vert.X - lastvert.X)
                            WriteFloat(vert.Y - lastvert.Y)
                            WriteFloat(vert.Z - lastvert.Z)
                            lastvert = vert
                        Next
                    Next
                End If
                ' Wedge values are absolute, because wedges are not delta-coded against earlier
                ' slips.
                If Not slip.WedgeList.IsNullOrEmpty Then
                    WriteInt(slip.WedgeList.Count)
                    For Each wedge In slip.WedgeList
                        WriteFloat(wedge.A)
                        WriteFloat(wedge.B)
                        WriteFloat(wedge.C)
                        WriteFloat(wedge.D)
                        WriteFloat(wedge.Dip)
                        WriteFloat(wedge.DipDir)
                        WriteInt(wedge.Discontinuity_Soil_Index)
                        WriteFloat(wedge.x0)
                        WriteFloat(wedge.y0)
                        WriteFloat(wedge.z0)
                    Next
                End If
                If slip.Ellipzoid IsNot Nothing Then oldEllipzoid = slip.Ellipzoid
                oldSlip = slip
            Next
        End Sub
        ''' <summary>
        ''' Same framing as the 3D overload, with different bits and fields. Here a NaN factor of
        ''' safety becomes -1 instead of triggering a reset.
        ''' </summary>
        Private Sub WriteGroup(gid As Integer, slips As IList(Of Slope_DEF.OneSlipSurface))
            writer.Write(gid) : writer.Write(slips.Count) ' Group ID, and number of slips in it.
            Dim oldSlip As New Slope_DEF.OneSlipSurface
            Const fieldSize As Byte = 1
            For i = 0 To slips.Count - 1
                Dim slip As Slope_DEF.OneSlipSurface = slips(i)
                slip.Round()
                If needReset OrElse i Mod FreshSlipIncrement = 0 Then
                    oldSlip = New Slope_DEF.OneSlipSurface 'We're resetting this in the reader too.
                    needReset = False
                End If
                ' Only maxDepth is checked for Infinity and NaN. NaN in the other values still
                ' reaches FloatToInt.
                If Double.IsInfinity(slip.maxDepth) OrElse Double.IsNaN(slip.maxDepth) Then slip.maxDepth = 0

                'Bitfield
                Dim methodChanged = slip.MethodIndex <> oldSlip.MethodIndex
                ' Bit layout: 1 method changed, 2 ValidFOS, 4 circle, 8 composite, 16 slip-surface
                ' points, 32 composite points. Bits 64 and 128 stay clear.
                Dim field As Byte = 0
                If methodChanged Then field = field Or fieldSize
                If slip.ValidFOS Then field = field Or (fieldSize << 1)
                If slip.blnCircle Then field = field Or (fieldSize << 2)
                If slip.blnComposite Then field = field Or (fieldSize << 3)
                If Not slip.pVertexSlipSurfacePoints.IsNullOrEmpty Then field = field Or (fieldSize << 4)
                If Not slip.pVertexCompPoints.IsNullOrEmpty Then field = field Or (fieldSize << 5)

                ' Write field bitfield.
                writer.Write(field)
                If methodChanged Then writer.Write(CByte(slip.MethodIndex))
                writer.Write(CByte(slip.slipSurfaceStatus))
                ' NaN is written as -1 and other values are capped at 999999. A factor of 1.25 is
                ' written as 1250 after scaling.
                WriteFloat(If(slip.FactorOfSafety.IsNaN(), -1.0F, Math.Min(slip.FactorOfSafety, 999999.0F)))
                WriteFloat(If(slip.FOS_Lowest.IsNaN(), -1.0F, Math.Min(slip.FOS_Lowest, 999999.0F)))
                WriteInt(slip.IterationIndex - oldSlip.IterationIndex)
                WriteFloat(slip.maxDepth - oldSlip.maxDepth)
                WriteFloat(slip.SlipRadius - oldSlip.SlipRadius)
                WriteFloat(slip.centerPoint.X - oldSlip.centerPoint.X)
                WriteFloat(slip.centerPoint.Y - oldSlip.centerPoint.Y)
                WriteInt(slip.nVertex - oldSlip.nVertex)
                WriteInt(slip.nVertexComp - oldSlip.nVertexComp)
                WriteFloat(slip.leftLow.X - oldSlip.leftLow.X)
                WriteFloat(slip.leftLow.Y - oldSlip.leftLow.Y)
                WriteFloat(slip.leftUp.X - oldSlip.leftUp.X)
                WriteFloat(slip.leftUp.Y - oldSlip.leftUp.Y)
                WriteFloat(slip.rightLow.X - oldSlip.rightLow.X)
                WriteFloat(slip.rightLow.Y - oldSlip.rightLow.Y)
                WriteFloat(slip.rightUp.X - oldSlip.rightUp.X)
                WriteFloat(slip.rightUp.Y - oldSlip.rightUp.Y)
                ' Composite points are written before slip-surface points, the reverse of their
                ' bit order, and the reader must follow the same order. Each point list starts its
                ' vertex deltas at the origin.
                If Not slip.pVertexCompPoints.IsNullOrEmpty Then
                    WriteInt(slip.pVertexCompPoints.Length)
                    Dim lastvert As New Geometry.SIMPLE_2D_POINT_D(0, 0)
                    For Each vert In slip.pVertexCompPoints
                        WriteFloat(vert.X - lastvert.X)
                        WriteFloat(vert.Y - lastvert.Y)
                        lastvert = vert
                    Next
                End If
                If Not slip.pVertexSlipSurfacePoints.IsNullOrEmpty Then
                    WriteInt(slip.pVertexSlipSurfacePoints.Length)
                    Dim lastvert As New Geometry.SIMPLE_2D_POINT_D(0, 0)
                    For Each vert In slip.pVertexSlipSurfacePoints
                        WriteFloat(vert.X - lastvert.X)
                        WriteFloat(vert.Y - lastvert.Y)
                        lastvert = vert
                    Next
                End If
                oldSlip = slip
            Next
        End Sub

        ''' <summary>
        ''' Scales by 1000 and converts with VB rounding to the nearest integer, ties to even,
        ''' giving a resolution of 0.001: 1.25 becomes 1250. NaN returns the sentinel and flags a
        ''' reset. Magnitudes beyond Long's range throw OverflowException.
        ''' </summary>
        Private Function FloatToInt(n As Double) As Long
            If Double.IsNaN(n) Then
                needReset = True
                Return NaNAsLong
            End If
            Dim val As Double = n * 1000
            Return CType(val, Long)
        End Function
        ''' <summary>
        ''' Writes seven bits per byte, lowest group first, and sets the high bit while more bytes
        ''' follow. For example, 300 zigzags to 600 and is written as 0xD8, 0x04.
        ''' </summary>
        Private Sub WriteInt(val As Long)
            Dim n = EncodeZigzag(val)
            Do While n > &H7FUL
                writer.Write(CType(n And &H7FUL Or &H80UL, Byte))
                n >>= 7
            Loop
            writer.Write(CType(n, Byte))
        End Sub
        Private Sub WriteFloat(val As Double)
            WriteInt(FloatToInt(val))
        End Sub

        ''' <summary>
        ''' Interleaves signed values so that small magnitudes stay small: 0, -1, 1 and -2 become 0,
        ''' 1, 2 and 3. The right shift is arithmetic, giving all ones for negative values and zero
        ''' otherwise.
        ''' </summary>
        Private Function EncodeZigzag(val As Long) As ULong
            Return CType(val << 1 Xor val >> 63, ULong)
        End Function
    End Class
End Namespace
