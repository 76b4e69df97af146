' Represents one CPTu sounding location: a plan position, a sample number range and a list of
' samples, each with a mid elevation and a percent fines value. CSV rows become groups through
' CsvProxy.Make and become samples through SampleCsvProxy.Make. GetValues places every sample at
' the group's X and Y and at its own elevation, which gives a vertical column of scatter values
' for IVec3ValueData consumers. Cloning goes through MemberCopy, which carries the position and
' number range but not the Samples list.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Property_Grid.Custom_Type_Converters
Imports SYMENIA.CalroTec.Shape_Properties

Namespace SYMENIAEntities


    <Serializable>
    Public Class CTSampleGroup
        Inherits EntityBase
        Implements IVec3ValueData

        Implements IDeepCopy
        Public Const TypeName As String = "ConeTec Sample Group"
        Public Const TypeNamePlural As String = "ConeTec Sample Groups"

        ''' <summary>
        ''' Plan position only; the elevation of each scatter point comes from its sample, not from
        ''' here.
        ''' </summary>
        Public Position As Vector2d

        ''' <summary>
        ''' Both bounds stay at -1 until they are set, for example by CsvProxy.Make from the NumFrom
        ''' and NumTo columns.
        ''' </summary>
        Public SamplesFrom As Integer = -1
        Public SamplesTo As Integer = -1

        ''' <summary>
        ''' Live list of samples, not meant to be manually populated/altered.
        ''' </summary>
        Public Samples As New List(Of Sample)

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As Integer)
            Me.Key = key
        End Sub

        ''' <summary>
        ''' The base rebuild runs first, so selection is disabled after it and stays off whatever
        ''' the base set up.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()
            DisableAllSelection()
        End Sub

        ''' <summary>
        ''' Points which represent a series of samples down a ConeTec CPTu hole.
        ''' </summary>
        Public Function GetValues() As SVCommon.Geometry.ValueScatter() Implements IVec3ValueData.GetValues
            ' The upper bound is Count - 1, so an empty Samples list yields an empty array rather
            ' than an error. For example, a group at (500, 200) with one sample at MidZ -3.5 and
            ' 40 percent fines gives the single point (500, 200, -3.5) with value 40.
            Dim vals As SVCommon.Geometry.ValueScatter() = New SVCommon.Geometry.ValueScatter(Samples.Count - 1) {}

            For i As Integer = 0 To Samples.Count - 1
                Dim point As New Vec3(Position.X, Position.Y, Samples(i).MidZ)

                vals(i) = New SVCommon.Geometry.ValueScatter With {
                .Point = point,
                .Value = Samples(i).PercentFines}

            Next

            Return vals
        End Function

        Public Class CsvProxy
            Implements IEntityFromProxy

            <CsvImportField("ID", Description:="Location ID", FriendlyName:="ID")>
            Public Id As String

            <CsvImportField("PosX", Description:="Easting Coordinate", FriendlyName:="Easting")>
            Public X As Double

            <CsvImportField("PosY", Description:="Northing Coordinate", FriendlyName:="Northing")>
            Public Y As Double

            <CsvImportField("NumFrom", Description:="First Sample Number", FriendlyName:="Samples From")>
            Public NumFrom As Integer

            <CsvImportField("NumTo", Description:="Last Sample Number", FriendlyName:="Samples To")>
            Public NumTo As Integer

            Public Function Make(ByVal key As Integer) As EntityBase Implements IEntityFromProxy.Make
                Dim group As New CTSampleGroup(key)

                group.Name = Id
                group.Position = New Vector2d(X, Y)

                group.SamplesFrom = NumFrom
                group.SamplesTo = NumTo

                ' Called last, after every field is set, so the cache is built from the final name
                ' and position.
                group.RebuildGeometryCache()

                Return group
            End Function
        End Class

        ''' <summary>
        ''' Unlike CsvProxy it does not implement IEntityFromProxy; its Make returns a plain Sample
        ''' value, not an entity.
        ''' </summary>
        Public Class SampleCsvProxy
            <CsvImportField("ID", Description:="Sample #", FriendlyName:="Number")>
            Public Num As Integer

            ''' <summary>
            ''' NaN by default, so if this field is never assigned the Sample carries NaN rather
            ''' than 0.
            ''' </summary>
            <CsvImportField("MidZ", Description:="Mid-Elevation", FriendlyName:="Elevation")>
            Public MidZ As Double = Double.NaN

            <CsvImportField("PercentFines", Description:="Percent Fines of Total Sample", FriendlyName:="Percent Fines")>
            Public PercentFines As Double = Double.NaN

            Public Function Make() As Sample
                Return New Sample With {.Num = Num, .MidZ = MidZ, .PercentFines = PercentFines}
            End Function
        End Class

        <Serializable>
        <XmlType(Namespace:="CT")>
        Public Structure Sample
            Public Num As Integer
            Public MidZ As Double
            Public PercentFines As Double
        End Structure


#Region "IDeepCopy"
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            ' Returns a new CTSampleGroup built by Clone.
            Return Clone()
        End Function

        Public Overrides Function Clone() As EntityBase
            Dim entity As New CTSampleGroup
            entity.MemberCopy(Me)
            Return entity
        End Function

        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)

            MyBase.MemberCopy(entity)
            Dim o As CTSampleGroup = CType(entity, CTSampleGroup)

            ' Position is rebuilt through the Vector2d copy constructor, while the Samples list is
            ' not copied, so a clone keeps the empty list from its field initializer.
            Position = New Vector2d(o.Position)
            SamplesFrom = o.SamplesFrom
            SamplesTo = o.SamplesTo

            o = Nothing
        End Sub
#End Region

    End Class

End Namespace
