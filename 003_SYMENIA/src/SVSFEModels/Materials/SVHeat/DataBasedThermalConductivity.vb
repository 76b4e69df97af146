' Stores thermal conductivity as two lookup series of (x, conductivity) pairs, one keyed by
' temperature and one by volumetric water content. IsChangedWithTemperature picks which series
' ConductivityData returns. Adding, clearing, reading, writing, listing and validating act only on
' that active series, so the flag must be set before data is loaded or edited. Both list getters
' create an empty list on first access, so callers get a list rather than Nothing from them. Unit
' conversion is the exception and goes through both series.
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels


Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' This class defines the thermal conductivity changed with vwc or temperature based on lookup table. 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class DataBasedThermalConductivity

        ''' <summary>
        ''' Both backing lists stay Nothing until their property getter first runs.
        ''' </summary>
        Private _thermalCondDataWithTemp As List(Of SYMENIAUtilities.TimeSerialData)
        Private _thermalCondDataWithVWC As List(Of SYMENIAUtilities.TimeSerialData)
        ''' <summary>
        ''' Defaults to True, so a new instance works on the temperature series until the flag is
        ''' changed.
        ''' </summary>
        Private _isTemperature As Boolean = True

        ''' <summary>
        ''' Thermal conductivity data series changed with temperature
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlArray("ThermalConductiivtyDataWithTemp"), XmlArrayItem("ThermalConductivityData", GetType(SYMENIAUtilities.TimeSerialData))> _
        Public Property ConductivityDataWithTemperature() As List(Of SYMENIAUtilities.TimeSerialData)
            Get
                ' Lazy creation means that assigning Nothing through the setter leaves a fresh
                ' empty list on the next read, not a null.
                If Me._thermalCondDataWithTemp Is Nothing Then
                    Me._thermalCondDataWithTemp = New List(Of SYMENIAUtilities.TimeSerialData)
                End If
                Return Me._thermalCondDataWithTemp
            End Get
            Set(ByVal value As List(Of SYMENIAUtilities.TimeSerialData))
                Me._thermalCondDataWithTemp = value
            End Set
        End Property

        ''' <summary>
        ''' Thermal conductivity data series changed with vwc.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlArray("ThermalConductiivtyDataWithVWC"), XmlArrayItem("ThermalConductivityData", GetType(SYMENIAUtilities.TimeSerialData))> _
        Public Property ConductivityDataWithVWC() As List(Of SYMENIAUtilities.TimeSerialData)
            Get
                If Me._thermalCondDataWithVWC Is Nothing Then
                    Me._thermalCondDataWithVWC = New List(Of SYMENIAUtilities.TimeSerialData)
                End If
                Return Me._thermalCondDataWithVWC
            End Get
            Set(ByVal value As List(Of SYMENIAUtilities.TimeSerialData))
                Me._thermalCondDataWithVWC = value
            End Set
        End Property

        ''' <summary>
        ''' Thermal conductivity changed with temperature.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsChangedWithTemperature() As Boolean
            Get
                Return Me._isTemperature
            End Get
            Set(ByVal value As Boolean)
                Me._isTemperature = value
            End Set
        End Property

        ''' <summary>
        ''' Get the unfrozen thermal conductivity data series 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConductivityData() As List(Of SYMENIAUtilities.TimeSerialData)
            If (Me.IsChangedWithTemperature) Then
                Return Me.ConductivityDataWithTemperature
            Else
                Return Me.ConductivityDataWithVWC
            End If
        End Function


        ''' <summary>
        ''' The first argument is the x value of the active series, so it is a temperature when
        ''' IsChangedWithTemperature is True. Whether Contains treats two entries as duplicates
        ''' depends on how TimeSerialData defines equality. A duplicate leaves the list unchanged
        ''' and raises InvalidExpressionException, with the item's KeyValue appended to the
        ''' translated message.
        ''' </summary>
        Public Sub AddConductivityData(ByVal vwc As Double, ByVal conductivity As Double)
            'each temperature is unique
            Dim item As New SYMENIAUtilities.TimeSerialData(vwc, conductivity)
            If Not ConductivityData.Contains(item) Then
                ConductivityData.Add(item)
            Else
                Throw (New System.Data.InvalidExpressionException(GlobalSettings.Language.Translate("DuplicatedThermalConductivityData") + CType(item.KeyValue, String)))
            End If
        End Sub

        ''' <summary>
        ''' Only the active series is emptied; the other series keeps its points. The result is
        ''' always True.
        ''' </summary>
        Public Function ClearConductivityData() As Boolean
            ConductivityData.Clear()
            Return True
        End Function

        ''' <summary>
        ''' Loads the file into the active series, and isAppended is passed straight to the reader.
        ''' The result is always True, so a failure can only surface as an exception from the
        ''' reader.
        ''' </summary>
        Public Function ReadData(ByVal fullFilename As String, ByVal isAppended As Boolean) As Boolean
            SYMENIAUtilities.TimeSerialDataUtils.ReadData(fullFilename, Me.ConductivityData, isAppended)
            Return True
        End Function


        ''' <summary>
        ''' Both units come from the model's global unit type and time unit. For example, the y
        ''' header becomes "Therm_Conductivity(" plus the conductivity unit plus ")". Values are
        ''' written comma-separated from the active series only.
        ''' </summary>
        Public Function WriteData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal fullFilename As String) As Boolean

            Dim tempUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "temperature", "")
            Dim conductivityUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "conductivity", "")
            Dim tempLabel As String = "Temperature(" & tempUnit & ")"
            Dim conductLabel As String = "Therm_Conductivity(" & conductivityUnit & ")"

            If (Not Me.IsChangedWithTemperature) Then
                ' VWC has no unit to look up, so a fixed label replaces the temperature label.
                tempLabel = "VWC(m^3/m^3)"
            End If

            SYMENIAUtilities.TimeSerialDataUtils.WriteData(fullFilename, Me.ConductivityData, ",", tempLabel, conductLabel)
            Return True
        End Function


        ''' <summary>
        ''' Fills the caller's lists from the active series. The caller must pass non-null lists,
        ''' because this method never creates them.
        ''' </summary>
        Public Function ToDataList(ByVal xList As List(Of Double), ByVal yList As List(Of Double)) As Boolean
            SYMENIAUtilities.TimeSerialDataUtils.ToDataList(Me.ConductivityData, xList, yList)
            Return True
        End Function

        Public Function ToDataArrayList(ByVal xList As ArrayList, ByVal yList As ArrayList) As Boolean
            SYMENIAUtilities.TimeSerialDataUtils.ToDataArrayList(Me.ConductivityData, xList, yList)
            Return True
        End Function

        ''' <summary>
        ''' Nothing is converted when both the unit system and the time unit are unchanged.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                ' Both series are converted, so the inactive series also holds the new units.
                ' The x column is converted only when it holds temperatures, because VWC has no
                ' unit.
                For Each item As SYMENIAUtilities.TimeSerialData In Me.ConductivityDataWithTemperature
                    item.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit, False, "temperature", True, "conductivity")
                Next
                For Each item As SYMENIAUtilities.TimeSerialData In Me.ConductivityDataWithVWC
                    item.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit, False, Nothing, True, "conductivity")
                Next
            End If
        End Sub


        ''' <summary>
        ''' Only the active series is counted. For example, a VWC-based material with one VWC point
        ''' fails here even if the temperature series holds many points. On failure the exception
        ''' message ends with " - " and the material name, so the method never returns False.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            'At least two data points must be defined
            If (Me.ConductivityData.Count < 2) Then
                Throw New Exception(GlobalSettings.Language.Translate("TR_AtLeast2DataPointsRequiredForThermalConductivityData") + " - " + materialName)
            End If
            Return True
        End Function

    End Class
End Namespace
