' Holds a fluid's viscosity settings and turns them into a viscosity value for a given
' temperature. CurViscosityMethod selects the source: a constant, one of three equation objects,
' or a temperature–viscosity table. CalcViscosityWithTemperature dispatches on that choice. The
' table can be filled row by row, read from and written to delimited text files, and copied into
' x/y lists, and it is interpolated linearly. ConvertUnit rescales every stored value and passes
' the same unit change to each equation object and table row. Validate checks that the selected
' method has its inputs.
Imports System.IO
Imports System.Xml.Serialization
Imports SVCommon
Imports SVSolvers
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials.SVFluid.Viscosity
    <Serializable>
    Public Class FluidViscosityProperties

        '// Options for variable
        Public Const VAR_WATER_NORMAL_VISCOSITY As String = "water_mu20C"
        Public Const VAR_AIR_NORMAL_VISCOSITY As String = "air_mu20C"
        Public Const VAR_WATER_VISCOSITY As String = "water_mu"
        Public Const VAR_OIL_VISCOSITY As String = "oil_mu"
        Public Const VAR_AIR_VISCOSITY As String = "air_mu"
        Public Const VAR_GAS_VISCOSITY As String = "gas_mu"
        Public Const VAR_FLUID_VISCOSITY As String = "fluid_mu"
        '//Normal visocsity of water: Pa*s
        Public Const DEFAULT_WATER_NORMAL_VISCOSITY As Single = 0.001009

        '//Normal visocsity of air: pa.s
        Public Const DEFAULT_AIR_NORMAL_VISCOSITY As Single = 0.0000175

        Private _waterNormalViscosity As Single?
        Private _gasNormalViscosity As Single?
        ''' <summary>
        ''' Defaults to Constant, so a new instance needs FluidViscosityConstant set before
        ''' CalcViscosityWithTemperature or Validate can succeed.
        ''' </summary>
        Private _visicosityMethod As FLUID_VISCOSITY_TYPES = FLUID_VISCOSITY_TYPES.Constant

        Private _fluidViscosityConstant As Single?
        Private _waterViscosityEquation As WaterViscosityEquation
        Private _gasViscosityEquation As GasViscosityEquation
        Private _oilViscosityEquation As OilViscosityEquation
        ''' <summary>
        ''' Rows pair a temperature (KeyValue) with a viscosity (VarValue); interpolation uses them
        ''' in list order.
        ''' </summary>
        Private _fluidViscosityData As List(Of TimeSerialData)


        Public Property CurViscosityMethod() As FLUID_VISCOSITY_TYPES
            Get
                Return _visicosityMethod
            End Get
            Set(value As FLUID_VISCOSITY_TYPES)
                _visicosityMethod = value
            End Set
        End Property

        Public Property WaterNormalViscosity As Single?
            Get
                Return _waterNormalViscosity
            End Get
            Set(value As Single?)
                _waterNormalViscosity = value
            End Set
        End Property

        Public Property GasNormalViscosity As Single?
            Get
                Return _gasNormalViscosity
            End Get
            Set(value As Single?)
                _gasNormalViscosity = value
            End Set
        End Property
        Public Property FluidViscosityConstant As Single?
            Get
                Return _fluidViscosityConstant
            End Get
            Set(value As Single?)
                _fluidViscosityConstant = value
            End Set
        End Property

        <XmlArray("FluidViscosityData")>
        <XmlArrayItem("FluidViscosity", GetType(TimeSerialData))>
        Public Property FluidViscosityData() As List(Of TimeSerialData)
            Get
                ' Created on first read, so this getter never returns Nothing, even after the
                ' setter assigned Nothing; methods here add, clear and count it without a null
                ' check.
                If _fluidViscosityData Is Nothing Then
                    _fluidViscosityData = New List(Of TimeSerialData)
                End If
                Return _fluidViscosityData
            End Get
            Set(value As List(Of TimeSerialData))
                _fluidViscosityData = value
            End Set
        End Property
        Public Property WaterViscosityEquation() As WaterViscosityEquation
            Get
                ' Lazily created like the data list, so ConvertUnit and the dispatch in
                ' CalcViscosityWithTemperature can call into the equation even when none was
                ' assigned.
                If _waterViscosityEquation Is Nothing Then
                    _waterViscosityEquation = New WaterViscosityEquation
                End If
                Return _waterViscosityEquation
            End Get
            Set(value As WaterViscosityEquation)
                _waterViscosityEquation = value
            End Set
        End Property

        Public Property GasViscosityEquation() As GasViscosityEquation
            Get
                If _gasViscosityEquation Is Nothing Then
                    _gasViscosityEquation = New GasViscosityEquation
                End If
                Return _gasViscosityEquation
            End Get
            Set(value As GasViscosityEquation)
                _gasViscosityEquation = value
            End Set
        End Property
        Public Property OilViscosityEquation() As OilViscosityEquation
            Get
                If _oilViscosityEquation Is Nothing Then
                    _oilViscosityEquation = New OilViscosityEquation
                End If
                Return _oilViscosityEquation
            End Get
            Set(value As OilViscosityEquation)
                _oilViscosityEquation = value
            End Set
        End Property

        ''' <summary>
        ''' Rejects a row that the list already Contains, using TimeSerialData's own equality, and
        ''' reports the temperature in the error; ReadData relies on this throw to roll back a file
        ''' with repeated rows.
        ''' </summary>
        Public Sub AddViscosityData(temperature As Single, viscosity As Single)
            Dim data As New TimeSerialData(temperature, viscosity)
            If Not FluidViscosityData.Contains(data) Then
                FluidViscosityData.Add(data)
            Else
                Throw New SVMaterialException("Duplicated data found for the temperature viscosity:" & data.KeyValue)
            End If
        End Sub


        Public Sub ClearFulidViscosityData()
            FluidViscosityData.Clear()
        End Sub


        ''' <summary>
        ''' Appends each row's temperature to xList and the matching viscosity to yList in table
        ''' order, so index k of both lists describes the same row.
        ''' </summary>
        Public Function ToDataList(xList As List(Of Double), yList As List(Of Double), isFlexPDE As Boolean) As Boolean

            If xList Is Nothing Then xList = New List(Of Double)
            If yList Is Nothing Then yList = New List(Of Double)
            For Each tsDataItem As TimeSerialData In FluidViscosityData
                xList.Add(tsDataItem.KeyValue)
                yList.Add(tsDataItem.VarValue)
            Next
            Return True
        End Function

        Public Function ReadData(fileFullName As String, isAppended As Boolean) As Boolean
            Dim reader As StreamReader = Nothing
            Dim lineArray() As String
            Dim delimitedList As New List(Of String)
            ' When the culture writes decimals with a comma, the comma is left out of the
            ' delimiters so a value such as 1,5 stays one token; otherwise the comma separates
            ' columns.
            If Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
                delimitedList.Add(" ")
                delimitedList.Add(vbTab)
                delimitedList.Add(";")
                delimitedList.Add("|")
            Else
                delimitedList.Add(" ")
                delimitedList.Add(vbTab)
                delimitedList.Add(",")
                delimitedList.Add(";")
                delimitedList.Add("|")
            End If

            Dim spliter() As String = delimitedList.ToArray
            ' A separate list holding the same row objects, so clearing FluidViscosityData does
            ' not empty it.
            Dim backupData As New List(Of TimeSerialData)(FluidViscosityData)

            Try
                reader = New StreamReader(fileFullName)
                Dim i As Integer = 0
                Dim addData As Boolean = False
                ' The clear happens before any line is parsed. A file that fails partway restores
                ' the rows held before the read.
                If Not isAppended Then
                    Call ClearFulidViscosityData()
                End If
                Do While Not reader.EndOfStream
                    Dim line As String = reader.ReadLine.Trim
                    i += 1

                    ' RemoveEmptyEntries collapses runs of delimiters, e.g. "10 , 0.0013" gives
                    ' two tokens under a dot-decimal culture, and a blank line gives zero tokens
                    ' and is skipped.
                    lineArray = line.Split(spliter, StringSplitOptions.RemoveEmptyEntries)
                    If lineArray.Length = 0 Then Continue Do
                    For j = 0 To lineArray.Length - 1
                        If Not Validator.ValidateNumber(lineArray(j)) Then
                            If i > 1 Then
                                Throw New InvalidDataException(GlobalSettings.Language.Translate("InvalidDataInFile") & "{" & line & "}")
                            Else
                                'first line may be a title line, skip
                                addData = True
                            End If
                        Else
                            addData = False
                        End If
                    Next
                    If Not addData Then
                        ' Only the first two tokens are used; a line with a single number fails on
                        ' lineArray(1) and, like a duplicate temperature, ends in the catch block.
                        Call AddViscosityData(CSng(lineArray(0)), CSng(lineArray(1)))
                    End If
                Loop
            Catch ex As Exception
                ' The specific cause is discarded: the caller only sees a generic translated read
                ' error that names the file.
                FluidViscosityData.Clear()
                FluidViscosityData.AddRange(backupData)
                Throw New Exception(GlobalSettings.Language.Translate("FailedToReadDataFromFile") & ": " & fileFullName)
            Finally
                If Not reader Is Nothing Then
                    reader.Close()
                End If
            End Try
            Return True
        End Function


        Public Function WriteData(svDataSource As SYMENIAFrontEndModelSource, fileFullName As String) As Boolean
            Dim writer As StreamWriter = Nothing
            ' Unit labels for the header come from the model's unit settings; the header is a
            ' non-numeric first line, which ReadData skips when the file is read back.
            Dim tUnits As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "temperature", "")
            Dim vUnits As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "viscosity", "")

            Try
                writer = New StreamWriter(fileFullName, False)
                writer.WriteLine("temperature(" & tUnits & ") viscosity(" & vUnits & ")")
                For Each tsDataItem As TimeSerialData In FluidViscosityData
                    ' Columns are separated by a tab when the culture uses comma decimals and by
                    ' ", " otherwise, matching the delimiters ReadData accepts for that culture.
                    writer.WriteLine(tsDataItem.KeyValue & If(Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",", vbTab, ", ") & tsDataItem.VarValue)
                Next

            Catch ex As Exception
                Throw New Exception(GlobalSettings.Language.Translate("FailedToWriteSnowDataToFile") & ": " & fileFullName)
            Finally
                If Not writer Is Nothing Then
                    writer.Close()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Constant reads the nullable value directly, which throws InvalidOperationException when
        ''' it was never set. A method not matched here, such as Water_Viscosity_Temperature_FEHM,
        ''' reaches the end of the function and returns 0.
        ''' </summary>
        Public Function CalcViscosityWithTemperature(svDataSource As SYMENIAFrontEndModelSource, temperature As Single) As Single
            If Me.CurViscosityMethod = FLUID_VISCOSITY_TYPES.Constant Then
                Return _fluidViscosityConstant.Value
            ElseIf CurViscosityMethod = FLUID_VISCOSITY_TYPES.Water_Viscosity_Equation Then
                Return Me.WaterViscosityEquation.CalcViscosityWithTempeature(svDataSource, temperature)
            ElseIf CurViscosityMethod = FLUID_VISCOSITY_TYPES.Gas_Viscosity_Equation Then
                Return Me.GasViscosityEquation.CalcViscosityWithTemperature(svDataSource, temperature)
            ElseIf CurViscosityMethod = FLUID_VISCOSITY_TYPES.Oil_Viscosity_Equation Then
                Return Me.OilViscosityEquation.CalcViscosityWithTemperature(temperature)
            ElseIf CurViscosityMethod = FLUID_VISCOSITY_TYPES.Data Then
                Return Me.InterpolateViscosityData(temperature)
            End If
        End Function


        Public Function InterpolateViscosityData(temperature As Single) As Single
            ' Two rows are required because both interpolation and extrapolation use a pair of
            ' neighbouring rows.
            If FluidViscosityData.Count < 2 Then
                Throw New SVMaterialException("AtLeastTwoDataRequiredForViscosityDataRelatedToTemperature", True)
            End If

            Dim viscosity As Single
            Dim dataItem As TimeSerialData = Nothing
            Dim lastDataItem As TimeSerialData = Nothing

            ' Above the last temperature, the line through the last two rows is extended; with
            ' rows (10, 2) and (20, 1) at 30: 2 − (2 − 1)/(10 − 20)·(10 − 30) = 0.
            If temperature > FluidViscosityData.Item(FluidViscosityData.Count - 1).KeyValue Then
                lastDataItem = FluidViscosityData.Item(FluidViscosityData.Count - 2)
                dataItem = FluidViscosityData.Item(FluidViscosityData.Count - 1)
                viscosity = lastDataItem.VarValue - (lastDataItem.VarValue - dataItem.VarValue) / (lastDataItem.KeyValue - dataItem.KeyValue) * (lastDataItem.KeyValue - temperature)
            Else
                ' Walks rows in list order, so keys must ascend. An exact key returns its value;
                ' the first larger key that has a predecessor interpolates between the two, e.g.
                ' 15 gives 1 + (15 − 20)·(2 − 1)/(10 − 20) = 1.5. Below the first key the first
                ' row has no predecessor, so rows one and two extrapolate: 0 gives 3.
                For i As Integer = 0 To FluidViscosityData.Count - 1
                    dataItem = FluidViscosityData(i)
                    If dataItem.KeyValue = temperature Then
                        viscosity = dataItem.VarValue
                        Exit For
                    ElseIf dataItem.KeyValue > temperature AndAlso Not lastDataItem Is Nothing Then
                        viscosity = dataItem.VarValue + (temperature - dataItem.KeyValue) * (lastDataItem.VarValue - dataItem.VarValue) / (lastDataItem.KeyValue - dataItem.KeyValue)
                        Exit For
                    End If
                    lastDataItem = dataItem
                Next
            End If
            Return viscosity
        End Function

        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)

            ' Nothing changes when both the unit system and the time unit are the same.
            If oldUnit <> newUnit OrElse Not oldTimeUnit = newTimeUnit Then

                ' The factor for one viscosity unit is applied by multiplication to each nullable
                ' scalar that holds a value; unset values stay unset.
                Dim factor As Single = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1.0F, "", "")
                If WaterNormalViscosity.HasValue Then
                    WaterNormalViscosity = factor * WaterNormalViscosity
                End If
                If GasNormalViscosity.HasValue Then
                    GasNormalViscosity = factor * GasNormalViscosity
                End If

                If FluidViscosityConstant.HasValue Then
                    FluidViscosityConstant = factor * FluidViscosityConstant
                End If

                ' The getters create missing equation objects, so each one is converted even when
                ' the selected method does not use it; each handles its own temperature
                ' parameters.
                Me.WaterViscosityEquation.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)

                Me.GasViscosityEquation.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                Me.OilViscosityEquation.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)

                '//Convert units
                For Each dataItem As TimeSerialData In FluidViscosityData
                    ' Each row converts both its temperature key and its viscosity value, named by
                    ' the two quantity strings.
                    dataItem.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit, False, "temperature", True, "viscosity")
                Next

            End If
        End Sub

        ''' <summary>
        ''' Checks only what the selected method needs and throws SVMaterialException on the first
        ''' gap; it never returns False. Gas, oil and any other methods pass without checks here.
        ''' </summary>
        Public Function Validate() As Boolean
            If Me.CurViscosityMethod = FLUID_VISCOSITY_TYPES.Constant Then
                If Not _fluidViscosityConstant.HasValue Then
                    Throw New SVMaterialException("MissingNormalViscosity", True)
                End If
            ElseIf Me.CurViscosityMethod = FLUID_VISCOSITY_TYPES.Water_Viscosity_Equation Then
                If Not WaterViscosityEquation.Validate Then
                    Throw New SVMaterialException("MissingParametersInViscosityAsTemperatureFunction", True)
                End If
            ElseIf Me.CurViscosityMethod = FLUID_VISCOSITY_TYPES.Data Then
                If Me.FluidViscosityData.Count < 2 Then
                    Throw New SVMaterialException("AtLeast2DataForViscosityChangingWithTemperature", True)
                End If
            End If
            Return True
        End Function
        ''' <summary>
        ''' FEHM models get the FEHM temperature option in place of Constant. Only models with heat
        ''' get Data, plus the equation that matches the running software: water for SVFLUX, gas for
        ''' SVAIRFLOW.
        ''' </summary>
        Public Shared Function GetViscosityOptions(svDataSource As SYMENIAFrontEndModelSource) As SVOptions(Of FLUID_VISCOSITY_TYPES)
            Dim optsList As New SVOptions(Of FLUID_VISCOSITY_TYPES)
            If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then
                optsList.Add(FLUID_VISCOSITY_TYPES.Water_Viscosity_Temperature_FEHM, "TR_Temperature")
            Else
                optsList.Add(FLUID_VISCOSITY_TYPES.Constant, "TR_Constant")
            End If
            If svDataSource.HasSVHeat Then
                optsList.Add(FLUID_VISCOSITY_TYPES.Data, "TR_Data")
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                    optsList.Add(FLUID_VISCOSITY_TYPES.Water_Viscosity_Equation, "WaterViscosityEquation")
                ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                    optsList.Add(FLUID_VISCOSITY_TYPES.Gas_Viscosity_Equation, "GasViscosityEquation")
                End If
            End If
            Return optsList
        End Function
    End Class
End Namespace
