' Generates PDE script text for freezing behaviour in the heat model. GetFreezingDepression
' returns the m2f coefficient, passing it through a unit conversion when the model uses imperial
' units. GetPDESripts writes definitions for Tef, Tep and m2f with a units label.
' GetSuctionOfTemperature returns a Temp_suction expression that uses Te, Tef, m2f and, in some
' cases, uw, so Tef and m2f are names the GetPDESripts text defines.
Imports SYMENIA.GeneralFunctions

Namespace SVSFEModels.SVHeat.theory
    <Serializable()>
    Public Class ClapeyronEquation
#Region "Constants"
        ''' <summary>
        ''' Coefficient stored in SI units and converted only for imperial models.
        ''' </summary>
        Private Const m2f As Double = 1224
        Private Const freezingPointTemp As Single = -0.01 '0 deg celcius
        Private Const depressingTemperature As Single = -0.5
#End Region
#Region "Public Shared Functions"
        ''' <summary>
        ''' Any unit type other than IMPERIAL returns 1224 unchanged.
        ''' </summary>
        Public Shared Function GetFreezingDepression(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
            Dim freezingDepression As Double
            Dim bConvertUnits As Boolean = False
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                bConvertUnits = False
                freezingDepression = GeneralDEF.UNITS.ConvertUnits("m2f", bConvertUnits, m2f)
            Else
                freezingDepression = m2f
            End If
            Return freezingDepression
        End Function

        Public Shared Function GetPDESripts(ByVal svDataSource As SYMENIAFrontEndModelSource) As String
            Dim bConvertUnits As Boolean = False
            Dim tef As Single = ClapeyronEquation.freezingPointTemp
            Dim tep As Single = ClapeyronEquation.depressingTemperature
            ' This value already comes back in model units from GetFreezingDepression, so it is
            ' not converted again below, unlike tef and tep.
            Dim _m2f As Double = ClapeyronEquation.GetFreezingDepression(svDataSource)
            Dim timeUnits As String = svDataSource.GlobalModelSettings.UnitS.time

            'if in English, we need to convert to English Units from SI units that are hard coded into the class
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                'english unit is K Fahreneite
                bConvertUnits = False
                tef = GeneralDEF.UNITS.ConvertUnits("temperature", bConvertUnits, tef)
                tep = GeneralDEF.UNITS.ConvertUnits("temperature", bConvertUnits, tep)
            End If
            'change the unit names into proper unit output string name 
            Dim m2fUnits As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                    svDataSource.GlobalModelSettings.UnitType, timeUnits, "m2f", "")

            Dim str As New System.Text.StringBuilder
            str.Append("   {Clapeyron equation}")
            str.Append(vbCrLf)

            ' Numbers are concatenated with VB's default conversion, so the decimal separator
            ' follows the current culture.
            str.Append("   Tef = " & tef & "  {Temperature of soil freesing point }")
            str.Append(vbCrLf)
            str.Append("   Tep = " & tep & "  {Temperature of soil freesing point }")
            str.Append(vbCrLf)

            ' The fragment ends without a trailing line break.
            str.Append("   m2f = " & _m2f & "     {" + m2fUnits + "}")
            Return str.ToString
        End Function

        Public Shared Function GetSuctionOfTemperature(ByVal svDataSource As SYMENIAFrontEndModelSource) As String
            Dim GetTempSuction As String
            ' Unfrozen suction value in SI pressure units, converted for imperial models.
            Dim gap As Double = -0.1
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                gap = -0.1
                gap = GeneralDEF.UNITS.ConvertUnits("pressure", False, gap)
            End If
            ' With both heat and flux present, frozen suction is capped by uw. For example, Te =
            ' -2 gives min(-2448, uw) in SI units. Otherwise frozen suction is m2f*Te with no cap,
            ' and unfrozen suction is the fixed gap.
            If svDataSource.HasSVHeat() AndAlso svDataSource.HasSVFlux() Then
                GetTempSuction = "Temp_suction = if Te <= Tef then min(m2f*Te, uw) else uw"
            Else
                GetTempSuction = "Temp_suction = if Te <= Tef then m2f*Te else " & gap
            End If

            Return GetTempSuction
        End Function
#End Region

    End Class
End Namespace
