' Represents one soil record: its classification strings, counts of measured data points,
' gradation fractions and map location. It can clone itself and can test itself against a search.
' Clone creates a fresh instance and MemberCopy copies each public field onto it. FilterOneSoil
' reads a search-options object, a project level and a dictionary of GIS keys, and can only set
' Enable to False, never back to True. A record that fails one search therefore stays disabled,
' and Enable must be reset before filtering it again with different options.
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.Materials
Namespace RenleLor5
<Serializable>
Public Class SV5OneSoil
    Implements ICloneable

#Region "Variables"
    <Serializable>
    Public Enum SOIL_LOCATION_STATUS As Integer
        LOCAL = 0
        CLOUD = 1
    End Enum

    ''' <summary>
    ''' Keyword search compares this GUID's string form against the whole keyword, ignoring case.
    ''' </summary>
    Public SoilGUID As Guid = Guid.Empty
    ''' <summary>
    ''' FilterOneSoil passes SoilID through MaterialInterface.DecryptString with the project level
    ''' before matching, so the field holds the form that call expects, and Author is handled the
    ''' same way.
    ''' </summary>
    Public SoilID As String = ""
    Public TextureStandard As String = ""
    Public USDA As String = ""
    Public USCS As String = ""
    Public AASHTO As String = ""


    ''' <summary>
    ''' Each count of zero means no data of that kind; FilterOneSoil rejects the soil when the
    ''' matching has option is set.
    ''' </summary>
    Public GrainsizePoints As Integer = 0
    Public SWCCPoints As Integer = 0
    ''' <summary>
    ''' Unlike the point counts, ksat is a measured value, yet the filter treats exactly 0 as
    ''' missing.
    ''' </summary>
    Public ksat As Double = 0.0
    Public KunsatPoints As Integer = 0
    Public KVoidPoints As Integer = 0
    Public CompressionPoints As Integer = 0
    Public ShrinkagePoints As Integer = 0
    Public SampleDate As DateTime
    Public Author As String = ""
    Public SoilUnit As UNIT_TYPE = UNIT_TYPE.METRIC
    Public SoilLocation As SOIL_LOCATION_STATUS = SOIL_LOCATION_STATUS.LOCAL
    ''' <summary>
    ''' Enable is both input and output of FilterOneSoil: when False on entry the method does
    ''' nothing, and it is the only field the method changes.
    ''' </summary>
    Public Enable As Boolean = True
    Public Distribution As Boolean = False

    Public UnfrozenPoints As Integer = 0
    Public ThermalPoints As Integer = 0
    Public DirectSPoints As Integer = 0
    Public TriaxialSPoints As Integer = 0
    Public DiffusionPoints As Integer = 0


    '2019-02-25 to support GIS
    Public USDAclay As Double = 0.0
    ''' <summary>
    ''' The USDA and USCS fractions are tested against the same Clay, Silt, Sand and Coarse ranges;
    ''' either system lying inside a range is enough to pass that test.
    ''' </summary>
    Public USDAsilt As Double = 0.0
    Public USDAsand As Double = 0.0
    Public USDAcoarse As Double = 0.0
    Public USCSclay As Double = 0.0
    Public USCSsilt As Double = 0.0
    Public USCSsand As Double = 0.0
    Public USCScoarse As Double = 0.0
    ''' <summary>
    ''' When a GIS search is active, this key must be present in the dictionary passed to
    ''' FilterOneSoil.
    ''' </summary>
    Public MUKey As Integer = 0
    Public Longitude As Double = 0
    Public Latitude As Double = 0
#End Region

    ''' <summary>
    ''' Every field is a value type or a string, so after cloning, assigning a field on one object
    ''' does not change the other.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim newExp As New SV5OneSoil
        newExp.MemberCopy(Me)
        Return newExp
    End Function

    ''' <summary>
    ''' The CType throws if obj is not an SV5OneSoil; any new field must be added here as well or
    ''' clones will come back with its default.
    ''' </summary>
    Private Sub MemberCopy(ByVal obj As Object)
        Dim ss As SV5OneSoil = CType(obj, SV5OneSoil)
        Me.SoilGUID = ss.SoilGUID
        Me.SoilID = ss.SoilID
        Me.TextureStandard = ss.TextureStandard
        Me.USDA = ss.USDA
        Me.USCS = ss.USCS
        Me.AASHTO = ss.AASHTO
        Me.GrainsizePoints = ss.GrainsizePoints
        Me.SWCCPoints = ss.SWCCPoints
        Me.ksat = ss.ksat
        Me.KunsatPoints = ss.KunsatPoints
        Me.KVoidPoints = ss.KVoidPoints
        Me.CompressionPoints = ss.CompressionPoints
        Me.ShrinkagePoints = ss.ShrinkagePoints
        Me.SampleDate = ss.SampleDate
        Me.Author = ss.Author
        Me.SoilUnit = ss.SoilUnit
        Me.SoilLocation = ss.SoilLocation
        Me.Enable = ss.Enable
        Me.Distribution = ss.Distribution
        Me.UnfrozenPoints = ss.UnfrozenPoints
        Me.ThermalPoints = ss.ThermalPoints
        Me.DirectSPoints = ss.DirectSPoints
        Me.TriaxialSPoints = ss.TriaxialSPoints
        Me.DiffusionPoints = ss.DiffusionPoints
        Me.USDAclay = ss.USDAclay
        Me.USDAsilt = ss.USDAsilt
        Me.USDAsand = ss.USDAsand
        Me.USDAcoarse = ss.USDAcoarse
        Me.USCSclay = ss.USCSclay
        Me.USCSsilt = ss.USCSsilt
        Me.USCSsand = ss.USCSsand
        Me.USCScoarse = ss.USCScoarse
        Me.MUKey = ss.MUKey
        Me.Latitude = ss.Latitude
        Me.Longitude = ss.Longitude
    End Sub
    ''' <summary>
    ''' Returns without changes when the options are Nothing or not validated, when the project
    ''' level is empty, or when the soil is already disabled.
    ''' </summary>
    Public Sub FilterOneSoil(OneSearchOptions As SV5SearchOptions, Project_Level As String, dicGIS As Dictionary(Of Integer, List(Of Double)))
        If Not OneSearchOptions Is Nothing Then
            If OneSearchOptions.IsSearchOptionsValidated Then
                If Not Project_Level = "" Then
                    If Enable = True Then

                        Dim NoSoilIDorGUID, IncorrectUSDA, IncorrectUSCS, NoneOverlapAASHTO, NoAuthor As Boolean
                        Dim NoneOverlapClay, NoneOverlapSilt, NoneOverlapSand, NoneOverlapCoarse As Boolean

                        Dim NoGIS As Boolean
                        NoSoilIDorGUID = False
                        IncorrectUSDA = False
                        IncorrectUSCS = False
                        NoneOverlapAASHTO = False
                        NoAuthor = False
                        NoneOverlapClay = False
                        NoneOverlapSilt = False
                        NoneOverlapSand = False
                        NoneOverlapCoarse = False
                        NoGIS = False

                        ' VB compares a string with Nothing as if it were empty, so a blank option
                        ' skips its test. A soil passes if its decrypted SoilID contains the
                        ' keyword ignoring case (keyword ab matches Lab-1), or if its GUID equals
                        ' the whole keyword.
                        If OneSearchOptions.Keywords <> Nothing AndAlso Not OneSearchOptions.Keywords.Trim = "" Then NoSoilIDorGUID = Not MaterialInterface.DecryptString(SoilID, Project_Level).ToUpper.Contains(OneSearchOptions.Keywords.ToUpper) AndAlso Not SoilGUID.ToString.ToUpper = OneSearchOptions.Keywords.ToUpper
                        ' This substring test is case-sensitive, unlike the keyword test above.
                        If OneSearchOptions.Author <> Nothing AndAlso Not OneSearchOptions.Author.Trim = "" Then NoAuthor = Not MaterialInterface.DecryptString(Author, Project_Level).Contains(OneSearchOptions.Author)
                        ' USDA and USCS must equal the option as a whole string, ignoring case.
                        If OneSearchOptions.USDA <> Nothing AndAlso Not OneSearchOptions.USDA.Trim = "" Then IncorrectUSDA = Not USDA.ToUpper = OneSearchOptions.USDA.ToUpper
                        If OneSearchOptions.USCS <> Nothing AndAlso Not OneSearchOptions.USCS.Trim = "" Then IncorrectUSCS = Not USCS.ToUpper = OneSearchOptions.USCS.ToUpper
                        If OneSearchOptions.AASHTO <> Nothing AndAlso Not OneSearchOptions.AASHTO.Trim = "" Then
                            ' Only the first two hyphen-separated parts are used, and the soil is
                            ' rejected only when it contains neither. For example, option A-7
                            ' against soil A-2-4 still passes, because both contain A.
                            If OneSearchOptions.AASHTO.Contains("-") Then
                                NoneOverlapAASHTO = (Not AASHTO.Contains(OneSearchOptions.AASHTO.Split("-"c)(0)) And Not AASHTO.Contains(OneSearchOptions.AASHTO.Split("-"c)(1)))
                            Else
                                ' Without a hyphen the option is a plain case-sensitive substring
                                ' test.
                                NoneOverlapAASHTO = Not AASHTO.Contains(OneSearchOptions.AASHTO)
                            End If
                        End If
                        ' The GIS option text is only checked for being non-blank; the soil is
                        ' rejected when the dictionary is missing or empty, or when it lacks this
                        ' MUKey.
                        If OneSearchOptions.GIS <> Nothing AndAlso Not OneSearchOptions.GIS.Trim = "" Then
                            If dicGIS Is Nothing OrElse dicGIS.Count = 0 Then NoGIS = True
                            If Not dicGIS Is Nothing AndAlso Not dicGIS.ContainsKey(MUKey) Then NoGIS = True
                        End If
                        ' These range tests run for every search and include both bounds, with
                        ' Clay(0) as the lower limit and Clay(1) as the upper. For range 10 to 30,
                        ' USDAclay 35 with USCSclay 20 passes. Fractions left at the default 0
                        ' pass only if the range includes 0.
                        NoneOverlapClay = Not ((USDAclay >= OneSearchOptions.Clay(0) AndAlso USDAclay <= OneSearchOptions.Clay(1)) Or (USCSclay >= OneSearchOptions.Clay(0) AndAlso USCSclay <= OneSearchOptions.Clay(1)))
                        NoneOverlapSilt = Not ((USDAsilt >= OneSearchOptions.Silt(0) AndAlso USDAsilt <= OneSearchOptions.Silt(1)) Or (USCSsilt >= OneSearchOptions.Silt(0) AndAlso USCSsilt <= OneSearchOptions.Silt(1)))
                        NoneOverlapSand = Not ((USDAsand >= OneSearchOptions.Sand(0) AndAlso USDAsand <= OneSearchOptions.Sand(1)) Or (USCSsand >= OneSearchOptions.Sand(0) AndAlso USCSsand <= OneSearchOptions.Sand(1)))
                        NoneOverlapCoarse = Not ((USDAcoarse >= OneSearchOptions.Coarse(0) AndAlso USDAcoarse <= OneSearchOptions.Coarse(1)) Or (USCScoarse >= OneSearchOptions.Coarse(0) AndAlso USCScoarse <= OneSearchOptions.Coarse(1)))

                        ' Failing any one criterion disables the soil, so the criteria combine as
                        ' AND.
                        If NoSoilIDorGUID = True OrElse
                            IncorrectUSDA = True OrElse
                            IncorrectUSCS = True OrElse
                            NoneOverlapAASHTO = True OrElse
                            NoAuthor = True OrElse
                            NoneOverlapClay = True OrElse
                            NoneOverlapSilt = True OrElse
                            NoneOverlapSand = True OrElse
                            NoneOverlapCoarse = True OrElse
                            NoGIS = True Then Enable = False

                        ' Each data requirement is checked only while the soil is still enabled;
                        ' because they only clear Enable, their order does not change the result.
                        If Enable Then
                            If OneSearchOptions.hasGrainsize Then
                                If GrainsizePoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasSWCC Then
                                If SWCCPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasKsat Then
                                ' A ksat of exactly 0 counts as missing, even though it is a value
                                ' rather than a count of points.
                                If ksat = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasKunsat Then
                                If KunsatPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasKVoid Then
                                If KVoidPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasCompression Then
                                If CompressionPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasShrinkage Then
                                If ShrinkagePoints = 0 Then Enable = False
                            End If
                        End If
                        If Enable Then
                            If OneSearchOptions.hasUnfrozen Then
                                If UnfrozenPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasThermal Then
                                If ThermalPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasDirectShear Then
                                If DirectSPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasTriaxial Then
                                If TriaxialSPoints = 0 Then Enable = False
                            End If
                        End If

                        If Enable Then
                            If OneSearchOptions.hasDiffusion Then
                                ' This is the last requirement; an enabled soil reaching here has
                                ' passed every criterion that was set.
                                If DiffusionPoints = 0 Then Enable = False
                            End If
                        End If

                    End If
                End If
            End If
        End If


    End Sub
End Class
End Namespace
