' Implements the "classic" estimate of a soil's compression curve and the shared helpers that
' load, save and chart a soil's compression data. Compression_Estimation_Classic holds three curve
' parameters and a success flag. From the soil's lab stresses it builds a void-ratio curve that is
' the lower of a shallow line falling from a cutoff void ratio and a steep line rising back from
' the last measured point. CompressionHelper fills a OneSoil from the database through the
' DBController singleton, writes it back, and produces the x/y lists for the compression and
' rebound charts. For the compression chart it picks lab data, the classic curve or the very-soft
' curve by looking up the source stored for the soil's current fit method.
Imports System.Data.Common
Imports SYMENIA.SVSFEModels.Materials.SVSolid

Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Serializable estimator whose parameters and flag round-trip through MemberCopy, SaveInDB and
    ''' LoadFromDB; the parameter fields start as NaN, so a new instance fails every validity check
    ''' until values are assigned.
    ''' </summary>
    <Serializable()> _
    Public Class Compression_Estimation_Classic
        Implements AcceptsVisitors

#Region "Member Variables"

        ''' <summary>
        ''' New computed solid content at results cutoff stress.
        ''' </summary>
        ''' <remarks></remarks>
        Private _new_solid_content_C As Double = Double.NaN

        ''' <summary>
        ''' New computed CS of the curve.
        ''' </summary>
        ''' <remarks></remarks>
        Private _classic_cs As Double = Double.NaN

        ''' <summary>
        ''' New computed CC of the curve.
        ''' </summary>
        ''' <remarks></remarks>
        Private _classic_cc As Double = Double.NaN

        ''' <summary>
        ''' True if estimation has been performed successfully.
        ''' </summary>
        ''' <remarks></remarks>
        Private _Classic_Predicted As Boolean = False
#End Region


#Region "Public Functions"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copy constructor; all four fields are taken from s through MemberCopy, so passing
        ''' Nothing fails when the first field is read.
        ''' </summary>
        Public Sub New(ByVal s As Compression_Estimation_Classic)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' obj must be a Compression_Estimation_Classic; CType throws on any other type, and
        ''' Nothing leads to a null dereference on the first field read. The success flag is copied
        ''' along with the parameters, so the copy reports the same prediction state.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim s As Compression_Estimation_Classic = CType(obj, Compression_Estimation_Classic)

            Me._new_solid_content_C = s._new_solid_content_C
            Me._classic_cs = s._classic_cs
            Me._classic_cc = s._classic_cc
            Me._Classic_Predicted = s._Classic_Predicted
        End Sub

        ''' <summary>
        ''' Gets and sets the new solid content.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property New_Solid_Content_C() As Double
            Get
                Return Me._new_solid_content_C
            End Get
            Set(ByVal value As Double)
                ' The value is stored first so the validity check can test the field itself; any
                ' value that fails is replaced by Double.MinValue, so the field never holds NaN
                ' after this setter runs.
                Me._new_solid_content_C = value
                If Not IsNew_solid_contentValid() Then
                    Me._new_solid_content_C = Double.MinValue
                End If
            End Set
        End Property

        Public Function IsNew_solid_contentValid() As Boolean
            ' Only NaN and negative infinity fail this test, because no finite Double is below
            ' Double.MinValue; zero and negative values pass.
            If Double.IsNaN(Me._new_solid_content_C) OrElse Me._new_solid_content_C < Double.MinValue Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Gets and sets the Cs value.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Classic_Cs() As Double
            Get
                Return Me._classic_cs
            End Get
            Set(ByVal Value As Double)
                ' Same store-then-check pattern as New_Solid_Content_C: a failing value is kept as
                ' Double.MinValue.
                Me._classic_cs = Value
                If Not IsCsValid() Then
                    Me._classic_cs = Double.MinValue
                End If
            End Set
        End Property

        Public Function IsCsValid() As Boolean
            ' Rejects only NaN and negative infinity, matching the other two checks.
            If Double.IsNaN(Me._classic_cs) OrElse Me._classic_cs < Double.MinValue Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Gets and sets the Cc value.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Classic_Cc() As Double
            Get
                Return Me._classic_cc
            End Get
            Set(ByVal Value As Double)
                ' Same store-then-check pattern; a failing value becomes Double.MinValue.
                Me._classic_cc = Value
                If Not IsCcValid() Then
                    Me._classic_cc = Double.MinValue
                End If
            End Set
        End Property

        Public Function IsCcValid() As Boolean
            ' Rejects only NaN and negative infinity.
            If Double.IsNaN(Me._classic_cc) OrElse Me._classic_cc < Double.MinValue Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Flag to see if the estimation has been performed.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Classic_Predicted() As Boolean
            Get
                Return Me._Classic_Predicted
            End Get
            Set(ByVal value As Boolean)
                ' Plain setter with no check; ClassicEstimation sets this itself, and LoadFromDB
                ' restores the stored value.
                Me._Classic_Predicted = value
            End Set
        End Property

        ''' <summary>
        ''' Perform the Classic estimation.
        ''' </summary>
        ''' <param name="aSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ClassicEstimation(ByVal aSoil As OneSoil, ByRef xValues As List(Of Double), ByRef yValues As List(Of Double)) As Boolean

            ' Any exception, for example reading index 0 of an empty stress list, returns False;
            ' the flag is then already False if the reset below has run.
            Try

                ' The estimate needs the lab stress and void-ratio lists plus the SVSolid and
                ' General settings; if any is missing, False is returned with the flag and the
                ' lists left untouched.
                If IsNothing(aSoil) Then Return False

                If IsNothing(aSoil.SoilData) OrElse IsNothing(aSoil.SoilData.ComtNet_Normal_Stress) OrElse IsNothing(aSoil.SoilData.ComtVoid_Ratio) Then
                    Return False
                End If

                If IsNothing(aSoil.SoilSettings_SVSolid) Then
                    Return False
                End If

                If IsNothing(aSoil.SoilSettings_General) Then
                    Return False
                End If

                ' The flag is cleared before anything else, so an instance that fails the checks
                ' below reports not predicted instead of keeping an earlier success.
                Me._Classic_Predicted = False

                ' Converts the solid content into the curve's starting void ratio, Gs*(1/C - 1).
                ' For example, SpecificGravity 2.7 and C 0.6 give 2.7*(1.6667-1) = 1.8. It is
                ' computed before the validity checks, but it is only used when they pass.
                Dim void_cutoff As Double = aSoil.SoilSettings_General.SpecificGravity * (1 / Me._new_solid_content_C - 1)
                ' The first and last stresses anchor the two lines: the shallow line runs from
                ' xstart and the steep line runs back from xend. This assumes the list is ordered
                ' from the first load step to the last.
                Dim xstart As Double = aSoil.SoilData.ComtNet_Normal_Stress(0)
                Dim xend As Double = aSoil.SoilData.ComtNet_Normal_Stress(aSoil.SoilData.ComtNet_Normal_Stress.Count - 1)

                ' More than four stress points and valid solid content, Cc and Cs are all
                ' required. Otherwise the method returns the freshly cleared flag, False, and does
                ' not touch xValues or yValues.
                If aSoil.SoilData.ComtNet_Normal_Stress.Count > 4 AndAlso IsNew_solid_contentValid() AndAlso IsCcValid() AndAlso IsCsValid() Then

                    ' The output lists are ByRef, so Nothing is replaced by a new list the caller
                    ' receives; an existing list is cleared and refilled in place.
                    If xValues Is Nothing Then
                        xValues = New List(Of Double)
                    Else
                        xValues.Clear()
                    End If

                    If yValues Is Nothing Then
                        yValues = New List(Of Double)
                    Else
                        yValues.Clear()
                    End If

                    Dim y1 As Double
                    Dim y2 As Double
                    Dim xNow As Double

                    ' The last measured void ratio is the lowest point of the curve and the anchor
                    ' of the steep line. Only this last element of ComtVoid_Ratio is read.
                    Dim Void_ratio_min As Double = aSoil.SoilData.ComtVoid_Ratio(aSoil.SoilData.ComtVoid_Ratio.Count - 1)

                    ' Produces one output point per lab stress, at the same x positions as the lab
                    ' data.
                    For i As Integer = 0 To aSoil.SoilData.ComtNet_Normal_Stress.Count - 1
                        ' The first point is pinned to the cutoff void ratio; there
                        ' log10(x/xstart) would be zero anyway.
                        If i = 0 Then
                            xValues.Add(aSoil.SoilData.ComtNet_Normal_Stress(i))
                            yValues.Add(void_cutoff)
                        Else
                            xNow = aSoil.SoilData.ComtNet_Normal_Stress(i)
                            xValues.Add(xNow)

                            ' y1 falls from the cutoff with slope Cs per log cycle; y2 rises from
                            ' the last void ratio with slope Cc per log cycle back toward lower
                            ' stress.
                            y1 = void_cutoff - Me.Classic_Cs * Math.Log10(xNow / xstart)
                            y2 = Void_ratio_min + Me.Classic_Cc * Math.Log10(xend / xNow)

                            ' The lower line wins, and a y2 below the last void ratio is raised to
                            ' it. Example with cutoff 1.8, Cs 0.05, Cc 0.4, xstart 10, xend 1000,
                            ' minimum 0.9: at x=100, y1=1.75 and y2=1.3, giving 1.3. At x=1000,
                            ' y1=1.7 and y2=0.9, giving 0.9.
                            If y1 < y2 Then
                                yValues.Add(y1)
                            ElseIf Void_ratio_min > y2 Then
                                yValues.Add(Void_ratio_min)
                            Else
                                yValues.Add(y2)
                            End If

                        End If
                    Next

                    ' Set only after every point has been added, so True means the lists hold a
                    ' complete curve.
                    Me.Classic_Predicted = True

                End If

                Return Me.Classic_Predicted
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Save data in DB. Does not save throughSYMENIALite.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SaveInDB(ByVal sGUID As System.Guid) As Boolean
            Try

                Dim sql As String
                ' The SQL provider builds the update statement for this soil GUID from the four
                ' property values; an empty string is treated as nothing to run.
                sql = SYMENIA.RenleLor5.SQLprovider.UpdateClassicEstimation(sGUID, Me.New_Solid_Content_C, Me.Classic_Cs, Me.Classic_Cc, Me.Classic_Predicted)

                If sql <> "" Then
                    ' The result of DBModify becomes the save result; any exception from either
                    ' step returns False.
                    Return RenleLor5.DBController.Instance().DBModify(sql)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

        Public Sub LoadFromDB(ByVal oneRow As System.Data.DataRow)
            ' A missing row leaves every field unchanged.
            If IsNothing(oneRow) Then Return

            ' Values go through the property setters rather than the fields, so stored values that
            ' fail the validity checks are loaded as Double.MinValue.
            Me.New_Solid_Content_C = RenleLor5.DBController.convertDBDouble(oneRow("New_Soild_Content_C"))
            Me.Classic_Cs = RenleLor5.DBController.convertDBDouble(oneRow("Classic_CS"))
            Me.Classic_Cc = RenleLor5.DBController.convertDBDouble(oneRow("Classic_CC"))
            Me.Classic_Predicted = RenleLor5.DBController.convertDBBoolean(oneRow("Classic_Predicted"))

        End Sub

#End Region

#Region "Visitor Framework"
        ''' <summary>
        ''' Double dispatch: the visitor receives this instance as its concrete type and picks its
        ''' Visit overload from it.
        ''' </summary>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Stateless shared helpers apart from the two-slope switch, which every soil shares.
    ''' </summary>
    Public Class CompressionHelper
        ''' <summary>
        ''' One shared value for the whole process, not one per soil.
        ''' </summary>
        Private Shared _control_TwoSlope As Boolean

        ''' <summary>
        ''' Maps a method label to its enum value; any label outside the four listed falls back to
        ''' EXPERIMENTAL.
        ''' </summary>
        Private ReadOnly Property GetCompressionEstimation(ByVal swccMethodString As String) As Compression.COMPRESSION_ESTIMATION

            Get
                Select Case swccMethodString
                    Case "Verysoft Estimation"
                        Return Compression.COMPRESSION_ESTIMATION.VERYSOFT
                    Case "Classic Estimation"
                        Return Compression.COMPRESSION_ESTIMATION.CLASSIC
                    Case "Laboratory data"
                        Return Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL
                    Case "User Input"
                        Return Compression.COMPRESSION_ESTIMATION.USER_INPUT
                    Case Else
                        Return Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL
                End Select
            End Get

        End Property

        ''' <summary>
        ''' Reverse of GetCompressionEstimation; the four named values round-trip, and any other
        ''' value becomes "Laboratory data".
        ''' </summary>
        Private ReadOnly Property GetCompressionEstimationName(ByVal indexEstimation As Compression.COMPRESSION_ESTIMATION) As String

            Get
                Select Case indexEstimation
                    Case Compression.COMPRESSION_ESTIMATION.CLASSIC
                        Return "Classic Estimation"
                    Case Compression.COMPRESSION_ESTIMATION.VERYSOFT
                        Return "Verysoft Estimation"
                    Case Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL
                        Return "Laboratory data"
                    Case Compression.COMPRESSION_ESTIMATION.USER_INPUT
                        Return "User Input"
                    Case Else
                        Return "Laboratory data"
                End Select
            End Get

        End Property

        ''' <summary>
        ''' currentSoil is not read, so getting or setting through any soil reaches the same shared
        ''' flag.
        ''' </summary>
        Public Shared Property Control_TwoSlope(ByVal currentSoil As OneSoil) As Boolean
            Get
                Return _control_TwoSlope
            End Get
            Set(ByVal value As Boolean)
                _control_TwoSlope = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the main compression record first; only if that succeeds are the two-slope,
        ''' Peltatra, Weibull and power-function tables updated.
        ''' </summary>
        Public Shared Function SaveOneCompressionRecord(aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False

            If aSoil.Compression Is Nothing Then Return False

            Try
                If (aSoil.Compression.SaveInDB("", False)) Then
                    ' The four per-model update results are not checked; True is returned once the
                    ' main save succeeds and none of them throws.
                    RenleLor5.DBController.Instance().UpdateCompressionTwoSlope(aSoil)
                    RenleLor5.DBController.Instance().UpdateCompressionPeltatra(aSoil)
                    RenleLor5.DBController.Instance().UpdateCompressionWeibull(aSoil)
                    RenleLor5.DBController.Instance().UpdateCompressionPower(aSoil)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function

        Public Shared Function GetOneCompressionRecord(ByVal aSoil As OneSoil) As Boolean
            Try
                If IsNothing(aSoil) Then Return False
                ' A soil without a GUID cannot be looked up, so nothing is created or loaded for
                ' it.
                If aSoil.SoilGUID = Nothing OrElse aSoil.SoilGUID = Guid.Empty Then Return False

                ' Missing Compression and settings objects are created first, so the assignments
                ' below never write into Nothing.
                If aSoil.Compression Is Nothing Then aSoil.Compression = New Compression(aSoil.SoilGUID, aSoil.SoilID)

                If aSoil.SoilSettings_SVSolid Is Nothing Then aSoil.SoilSettings_SVSolid = New SVSolid.SOIL_SVSOLID
                If aSoil.SoilSettings_SD_NE Is Nothing Then aSoil.SoilSettings_SD_NE = New SVSolid.SOIL_SD_NE
                If aSoil.SoilSettings_SD_WB Is Nothing Then aSoil.SoilSettings_SD_WB = New SVSolid.SOIL_SD_WB
                If aSoil.SoilSettings_SD_FD Is Nothing Then aSoil.SoilSettings_SD_FD = New SVSolid.SOIL_SD_FD
                If aSoil.SoilSettings_SD_Power_Function Is Nothing Then aSoil.SoilSettings_SD_Power_Function = New SVSolid.SOIL_SD_Power_Equation

                ' The Compression record is loaded before its fit method is copied into
                ' SoilModelType, so the model type reflects the stored record.
                aSoil.Compression.LoadFromDB()
                aSoil.SoilModelType = aSoil.Compression.Compression_Fit_Method

                Dim dt As DataTable = RenleLor5.DBController.Instance().GetOneCompression(aSoil.SoilGUID)
                ' In a Boolean function Nothing converts to False, so a failed query returns False
                ' after the defaults above have been created.
                If IsNothing(dt) Then Return Nothing

                ' Settings are filled only when exactly one row comes back; zero or several rows
                ' leave them as they are, and the method still returns True.
                If dt.Rows.Count = 1 Then
                    aSoil.SoilSettings_SVSolid.PoissonRatio = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Poissons_Ratio"))
                    aSoil.SoilSettings_SD_NE.CompressionIndex = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Compression_Index"))
                    aSoil.SoilSettings_SD_NE.Preconsolidation_Pressure = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Preconsolidation_Pressure"))
                    aSoil.SoilSettings_SD_NE.Swelling_Index = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Swelling_Index"))
                    aSoil.SoilSettings_SD_NE.Swelling_Pressure = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Swelling_Pressure"))
                    aSoil.SoilSettings_SD_NE.Maximum_Stress = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Maximum_Stress"))
                    aSoil.SoilSettings_SD_NE.Two_Slope_Fit = RenleLor5.DBController.convertDBBoolean(dt.Rows(0)("Two_Slope_Fit"))
                    aSoil.SoilSettings_SD_NE.Two_Slope_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Two_Slope_Error"))
                    ' Stored integers are cast straight to the enums, with no check that they name
                    ' a defined member.
                    aSoil.SoilSettings_SD_NE.Two_Slope_Source = CType(RenleLor5.DBController.convertDBInteger(dt.Rows(0)("Two_Slope_Source")), Compression.COMPRESSION_ESTIMATION)
                    aSoil.SoilSettings_SD_NE.Comp_Test_Method = CType(RenleLor5.DBController.convertDBInteger(dt.Rows(0)("Two_Slope_Standard")), SVSolid.COMPTESTMETHOD)
                    aSoil.SoilSettings_SD_NE.Rebound_Void_Ratio = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Rebound_Void_Ratio"))
                    aSoil.SoilSettings_SD_NE.Rebound_Preconsolidation_Pressure = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Rebound_Preconsolidation_Pressure"))
                    aSoil.SoilSettings_SD_NE.ReboundSwellingIndex = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Rebound_Swelling_Index"))
                    aSoil.SoilSettings_SD_NE.Rebound_Swelling_Pressure = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Rebound_Swelling_Pressure"))
                    aSoil.SoilSettings_SD_NE.Rebound_Fit = RenleLor5.DBController.convertDBBoolean(dt.Rows(0)("Rebound_Fit"))
                    aSoil.SoilSettings_SD_NE.Rebound_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Rebound_Error"))

                    aSoil.SoilSettings_SD_FD.Aco = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Aco"))
                    aSoil.SoilSettings_SD_FD.Nco = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("nco"))
                    aSoil.SoilSettings_SD_FD.Mco = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("mco"))
                    aSoil.SoilSettings_SD_FD.Hrco = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("hrco"))
                    aSoil.SoilSettings_SD_FD.Compression_Fit = RenleLor5.DBController.convertDBBoolean(dt.Rows(0)("Compression_Fit"))
                    aSoil.SoilSettings_SD_FD.Compression_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Compression_Error"))
                    aSoil.SoilSettings_SD_FD.Compression_Source = CType(RenleLor5.DBController.convertDBInteger(dt.Rows(0)("Compression_Source")), Compression.COMPRESSION_ESTIMATION)

                    aSoil.SoilSettings_SD_WB.Awb = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("awb"))
                    aSoil.SoilSettings_SD_WB.Bwb = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("bwb"))
                    aSoil.SoilSettings_SD_WB.Ewb = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("ewb"))
                    aSoil.SoilSettings_SD_WB.Fwb = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("fwb"))
                    aSoil.SoilSettings_SD_WB.Lim_wb = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("lim_wb"))
                    aSoil.SoilSettings_SD_WB.Weibull_Fit = RenleLor5.DBController.convertDBBoolean(dt.Rows(0)("Weibull_Fit"))
                    aSoil.SoilSettings_SD_WB.Weibull_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Weibull_Error"))
                    aSoil.SoilSettings_SD_WB.Weibull_Source = CType(RenleLor5.DBController.convertDBInteger(dt.Rows(0)("Weibull_Source")), Compression.COMPRESSION_ESTIMATION)

                    aSoil.SoilSettings_SD_Power_Function.Ap = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Ap"))
                    aSoil.SoilSettings_SD_Power_Function.Bp = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Bp"))
                    aSoil.SoilSettings_SD_Power_Function.Lim_p = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Lim_p"))
                    aSoil.SoilSettings_SD_Power_Function.Power_Fit = RenleLor5.DBController.convertDBBoolean(dt.Rows(0)("Power_Fit"))
                    aSoil.SoilSettings_SD_Power_Function.Power_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0)("Power_Error"))
                    aSoil.SoilSettings_SD_Power_Function.Power_Source = CType(RenleLor5.DBController.convertDBInteger(dt.Rows(0)("Power_Source")), Compression.COMPRESSION_ESTIMATION)
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' The output lists are always emptied or created first, so every early exit, and any
        ''' exception swallowed below, leaves the caller with empty lists rather than stale points.
        ''' </summary>
        Public Shared Sub Get_Compression_ExperimentalData(ByRef xValues As List(Of Double), ByRef yValues As List(Of Double), ByVal oneSoil As OneSoil, Optional ByRef EstimatinName As String = "")

            Try
                If xValues Is Nothing Then
                    xValues = New List(Of Double)
                Else
                    xValues.Clear()
                End If

                If yValues Is Nothing Then
                    yValues = New List(Of Double)
                Else
                    yValues.Clear()
                End If

                If oneSoil Is Nothing Then Exit Sub

                ' EXPERIMENTAL is the default source when the fit method matches no case below or
                ' its settings object is missing.
                Dim estimation As Compression.COMPRESSION_ESTIMATION = Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL

                If oneSoil.SoilData IsNot Nothing Then
                    ' Each fit method keeps its own source setting, so the plotted data follows
                    ' the model currently selected for the soil. oneSoil.Compression is not
                    ' checked here; a missing one throws, and the empty catch leaves the lists
                    ' empty.
                    Select Case oneSoil.Compression.Compression_Fit_Method
                        Case MODEL_THEORY.PELTATRA
                            If oneSoil.SoilSettings_SD_FD IsNot Nothing Then
                                estimation = oneSoil.SoilSettings_SD_FD.Compression_Source
                            End If
                        Case MODEL_THEORY.NON_LINEAR_ELASTIC
                            If oneSoil.SoilSettings_SD_NE IsNot Nothing Then
                                estimation = oneSoil.SoilSettings_SD_NE.Two_Slope_Source
                            End If
                        Case MODEL_THEORY.WEIBULLFUNCTION
                            If oneSoil.SoilSettings_SD_WB IsNot Nothing Then
                                estimation = oneSoil.SoilSettings_SD_WB.Weibull_Source
                            End If
                        Case MODEL_THEORY.POWER_FUNCTION
                            If oneSoil.SoilSettings_SD_Power_Function IsNot Nothing Then
                                estimation = oneSoil.SoilSettings_SD_Power_Function.Power_Source
                            End If
                    End Select

                    Select Case estimation
                        Case Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL
                            ' The lab lists are copied, so the sort below reorders only the output
                            ' lists and not SoilData.
                            If oneSoil.SoilData.ComtNet_Normal_Stress IsNot Nothing Then
                                xValues.AddRange(oneSoil.SoilData.ComtNet_Normal_Stress)
                            End If
                            If oneSoil.SoilData.ComtVoid_Ratio IsNot Nothing Then
                                yValues.AddRange(oneSoil.SoilData.ComtVoid_Ratio)
                            End If
                            ' Both lists are passed to the increasing sort over their full index
                            ' range.
                            SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(xValues, yValues, 0, xValues.Count - 1)
                        Case Compression.COMPRESSION_ESTIMATION.CLASSIC
                            ' The classic estimator fills the lists only on success; on failure
                            ' they stay as cleared above.
                            oneSoil.Compression.Compression_Classic_Estimation.ClassicEstimation(oneSoil, xValues, yValues)
                        Case Compression.COMPRESSION_ESTIMATION.VERYSOFT
                            oneSoil.Compression.Compression_Verysoft_Estimation.VerysoftEstimation(oneSoil, xValues, yValues)
                    End Select

                    ' The name is set for every source that is reached, including USER_INPUT,
                    ' which adds no points here.
                    EstimatinName = Compression.GetEstimationName(estimation)
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Like the compression version, but always uses the lab rebound data with no source
        ''' selection; the lists are cleared or created first.
        ''' </summary>
        Public Shared Sub Get_Rebound_ExperimentalData(ByRef xValues As List(Of Double), ByRef yValues As List(Of Double), ByVal oneSoil As OneSoil)

            Try
                If xValues Is Nothing Then
                    xValues = New List(Of Double)
                Else
                    xValues.Clear()
                End If

                If yValues Is Nothing Then
                    yValues = New List(Of Double)
                Else
                    yValues.Clear()
                End If

                If oneSoil Is Nothing Then Exit Sub


                If oneSoil.SoilData IsNot Nothing Then
                    If oneSoil.SoilData.RebtNet_Normal_Stress IsNot Nothing Then
                        xValues.AddRange(oneSoil.SoilData.RebtNet_Normal_Stress)
                    End If
                    If oneSoil.SoilData.RebtVoid_Ratio IsNot Nothing Then
                        yValues.AddRange(oneSoil.SoilData.RebtVoid_Ratio)
                    End If
                    ' Both rebound lists are passed to the same increasing sort.
                    SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(xValues, yValues, 0, xValues.Count - 1)
                End If

            Catch ex As Exception

            End Try


        End Sub

        Public Shared Function GetCompressionLabDataFromDB(ByVal asoil As OneSoil) As Boolean
            If asoil Is Nothing Then Return False

            If asoil.SoilData Is Nothing Then asoil.SoilData = New Soil_Data

            ' The lists are replaced before the query, so any earlier lab data on the soil is
            ' dropped even when the query fails or returns no rows. Unlike the methods above,
            ' exceptions here are not caught.
            asoil.SoilData.ComtNet_Normal_Stress = New List(Of Double)
            asoil.SoilData.ComtVoid_Ratio = New List(Of Double)

            Dim dt As DataTable = RenleLor5.DBController.Instance().GetCompressionLabData(asoil.SoilGUID)
            If IsNothing(dt) Then
                Return False
            End If
            ' Only a non-empty result counts as success; each row adds one stress and its void
            ' ratio in the order the query returns them.
            If dt.Rows.Count > 0 Then
                For i As Integer = 0 To dt.Rows.Count - 1
                    asoil.SoilData.ComtNet_Normal_Stress.Add(RenleLor5.DBController.convertDBDouble(dt.Rows(i)("comoNet_Normal_Stress")))
                    asoil.SoilData.ComtVoid_Ratio.Add(RenleLor5.DBController.convertDBDouble(dt.Rows(i)("comoVoid_Ratio")))
                Next
                Return True
            Else
                Return False
            End If

        End Function

        Public Shared Function GetReboundLabDataFromDB(ByVal asoil As OneSoil) As Boolean
            If asoil Is Nothing Then Return False

            If asoil.SoilData Is Nothing Then asoil.SoilData = New Soil_Data

            ' Same replace-then-load pattern as the compression lab data: earlier rebound data is
            ' discarded before the query runs.
            asoil.SoilData.RebtNet_Normal_Stress = New List(Of Double)
            asoil.SoilData.RebtVoid_Ratio = New List(Of Double)

            Dim dt As DataTable = RenleLor5.DBController.Instance().GetReboundLabData(asoil.SoilGUID)
            If IsNothing(dt) Then
                Return False
            End If


            ' Returns True only when at least one rebound row was read.
            If dt.Rows.Count > 0 Then

                For i As Integer = 0 To dt.Rows.Count - 1
                    asoil.SoilData.RebtNet_Normal_Stress.Add(RenleLor5.DBController.convertDBDouble(dt.Rows(i)("reboNet_Normal_Stress")))
                    asoil.SoilData.RebtVoid_Ratio.Add(RenleLor5.DBController.convertDBDouble(dt.Rows(i)("reboVoid_Ratio")))
                Next
                Return True
            Else
                Return False
            End If


        End Function

        ''' <summary>
        ''' Both lab lists must exist; Nothing is rejected before any database work.
        ''' </summary>
        Public Shared Function InsertCompressionLabDataIntoDB(ByVal aSoil As OneSoil) As Boolean

            If aSoil Is Nothing Then Return False
            If aSoil.SoilData Is Nothing Then Return False

            If aSoil.SoilData.ComtNet_Normal_Stress Is Nothing OrElse aSoil.SoilData.ComtVoid_Ratio Is Nothing Then
                Return False
            End If


            ' The stored rows are deleted first so the insert replaces the whole set rather than
            ' adding to it; if the delete fails, nothing is inserted.
            If RenleLor5.DBController.Instance().DeleteCompressionLabData(aSoil.SoilGUID) Then

                If aSoil.SoilData.ComtNet_Normal_Stress.Count = 0 Then
                    ' deleted the data but we didn't insert new one, we just return true
                    Return True
                Else
                    Return RenleLor5.DBController.Instance().InsertCompressionLabData(aSoil)
                End If
            Else
                Return False
            End If


        End Function

        ''' <summary>
        ''' Same delete-then-insert replacement as the compression lab data, applied to the rebound
        ''' lists.
        ''' </summary>
        Public Shared Function InsertReboundLabDataIntoDB(ByVal aSoil As OneSoil) As Boolean

            If aSoil Is Nothing Then Return False
            If aSoil.SoilData Is Nothing Then Return False

            If aSoil.SoilData.RebtNet_Normal_Stress Is Nothing OrElse aSoil.SoilData.RebtVoid_Ratio Is Nothing Then
                Return False
            End If

            ' Nothing is inserted unless the delete of the existing rebound rows succeeds.
            If RenleLor5.DBController.Instance().DeleteReboundLabData(aSoil.SoilGUID) Then

                If aSoil.SoilData.RebtNet_Normal_Stress.Count = 0 Then
                    ' deleted the data but we didn't insert new one, we just return true
                    Return True
                Else
                    Return RenleLor5.DBController.Instance().InsertReboundLabData(aSoil)
                End If
            Else
                Return False
            End If


        End Function
    End Class

End Namespace
