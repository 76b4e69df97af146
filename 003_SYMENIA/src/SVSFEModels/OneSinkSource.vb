' Holds one sink setting: the chosen option, plus the constant, expression or time and data series
' that option may use. The time and data arrays are serialized to XML with each item typed as
' Single. SinkTimeList and SinkDataList turn those ArrayLists into Double lists for callers. The
' SinkConstant setter replaces NaN with the default. Two shared helpers give a translated name for
' an option and report whether any region of a model source has a non-NONE sink for a chosen
' product.
Namespace SVSFEModels
    <Serializable>
    Public Class OneSinkSource
        ''' <summary>
        ''' Only NONE is pinned to 0; the rest take 1, 2 and 3 in declared order, so reordering
        ''' members changes their numeric values.
        ''' </summary>
        Public Enum SINK_OPTION
            NONE = 0
            EXPRESSION
            DATA
            CONSTANT


        End Enum

        Public Const DefaultSinkConstant As Single = 0.0F

        <Xml.Serialization.XmlArray("Seep_Sink_Times")>
        <Xml.Serialization.XmlArrayItem("Seep_Sink_Time", GetType(Single))> Public SinkTime As ArrayList
        <Xml.Serialization.XmlArray("Seep_Sink_Data")>
        <Xml.Serialization.XmlArrayItem("Seep_Sink_Datum", GetType(Single))> Public SinkData As ArrayList
        Public expression As String
        Public sinkoption As SINK_OPTION = SINK_OPTION.NONE
        ''' <summary>
        ''' Setting the property stores the value first and then validates this field, because
        ''' IsSinkConstantValid reads the field rather than the incoming value.
        ''' </summary>
        Private _SinkConstant As Single = 0.0F


        Public Property SinkConstant As Single
            Get
                Return (_SinkConstant)
            End Get
            Set(ByVal value As Single)
                _SinkConstant = value
                ' Only NaN is rejected and replaced by 0; infinities and negative values are kept
                ' as given.
                If IsSinkConstantValid() = False Then
                    _SinkConstant = DefaultSinkConstant
                End If

            End Set
        End Property
        Public Function IsSinkConstantValid() As Boolean
            Return (Not Single.IsNaN(_SinkConstant))

        End Function

        ''' <summary>
        ''' Builds a new list on each call by converting every element with CDbl, so changes to the
        ''' result do not reach SinkTime; Nothing or an empty array gives an empty list.
        ''' </summary>
        Public Function SinkTimeList() As List(Of Double)
            Dim theTimeList As New List(Of Double)
            If SinkTime IsNot Nothing Then
                If SinkTime.Count > 0 Then
                    For K As Integer = 0 To SinkTime.Count - 1 Step 1
                        theTimeList.Add(CDbl(SinkTime.Item(K)))
                    Next
                End If
            End If

            Return (theTimeList)

        End Function

        ''' <summary>
        ''' Same conversion as SinkTimeList, applied to SinkData; the two lists are not checked to
        ''' have equal length.
        ''' </summary>
        Public Function SinkDataList() As List(Of Double)
            Dim theDataList As New List(Of Double)
            If SinkData IsNot Nothing Then
                If SinkData.Count > 0 Then
                    For K As Integer = 0 To SinkData.Count - 1 Step 1
                        theDataList.Add(CDbl(SinkData.Item(K)))
                    Next
                End If
            End If
            Return (theDataList)
        End Function

        ''' <summary>
        ''' Returns the language text for the option; a value outside the four members falls through
        ''' to an empty string.
        ''' </summary>
        Public Shared Function Get_SinkOptionName(ByVal theSinkOption As SINK_OPTION) As String
            Select Case theSinkOption
                Case SINK_OPTION.NONE
                    Return (GlobalSettings.Language.Translate("TR_None", Nothing, Nothing, Nothing, Nothing, Nothing))

                Case SINK_OPTION.CONSTANT
                    Return (GlobalSettings.Language.Translate("TR_Constant", Nothing, Nothing, Nothing, Nothing, Nothing))

                Case SINK_OPTION.EXPRESSION
                    Return (GlobalSettings.Language.Translate("TR_Expression", Nothing, Nothing, Nothing, Nothing, Nothing))
                Case SINK_OPTION.DATA
                    Return (GlobalSettings.Language.Translate("TR_Data", Nothing, Nothing, Nothing, Nothing, Nothing))
            End Select
            Return ("")

        End Function

        Public Shared Function Check_SinkSourceApplied(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim K As Integer

            Dim theRegion As OneRegion
            ' Outside 3D this stays 2, giving one pass with n = 0; in 3D it becomes the surface
            ' count, so 4 surfaces give n = 0, 1, 2, and 0 or 1 surfaces give no passes.
            Dim nSurfaces As Integer = 2

            Dim appliedSVFlux As Boolean = False
            Dim appliedSVAirFlow As Boolean = False
            Dim appliedSVHeat As Boolean = False

            ' With none of the three products present there is nothing to check, so the answer is
            ' False at once.
            If svDataSource.HasSVFlux() = False AndAlso svDataSource.HasSVAirFlow() = False AndAlso svDataSource.HasSVHeat() = False Then
                Return (False)
            End If
            If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                nSurfaces = svDataSource.SurfaceInfoList.Count
            End If
            For K = 0 To svDataSource.RegionInfoList.Count - 1 Step 1
                theRegion = svDataSource.RegionInfoList.Item(K)
                ' Regions with neither polygons nor circles are skipped and never index their sink
                ' lists.
                If theRegion.PolygonList.Count > 0 Or theRegion.CircleList.Count > 0 Then
                    For n = 0 To nSurfaces - 2 Step 1
                        ' Only the list that matches softwareID is read, and the loops keep
                        ' running after the first match because the flag just stays True.
                        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                            If svDataSource.HasSVFlux = True Then

                                If theRegion.SinkSourceList_SVFlux(n).sinkoption <> SINK_OPTION.NONE Then
                                    appliedSVFlux = True
                                End If
                            End If
                        End If
                        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                            If svDataSource.HasSVAirFlow = True Then

                                If theRegion.SinkSourceList_SVAirFlow(n).sinkoption <> SINK_OPTION.NONE Then
                                    appliedSVAirFlow = True
                                End If
                            End If
                        End If
                        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                            If svDataSource.HasSVHeat = True Then

                                If theRegion.SinkSourceList_SVHeat(n).sinkoption <> SINK_OPTION.NONE Then
                                    appliedSVHeat = True
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' Any softwareID other than the three products returns False, whatever the regions
            ' hold.
            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX

                    Return (appliedSVFlux)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW

                    Return (appliedSVAirFlow)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT

                    Return (appliedSVHeat)
            End Select
            Return (False)
        End Function

    End Class
End Namespace
