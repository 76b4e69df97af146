' Copies individual settings from an imported model into fixed XPath locations of the target XML
' model, with one routine per setting. Each routine builds its XPath string, maps or converts the
' incoming text where the two formats differ, and passes the result to ChangeElementNode.
' ProcessMethods also uses ChangeElementNodeChildN to address numbered children of one element.
' The routines keep no state of their own, so they can run in any order, but each one overwrites
' what an earlier call put at the same path.
Namespace SlideConverter
Module Md
    ''' <summary>
    ''' C'est le numéro de version de EvneRa
    ''' </summary>
    ''' <param name="slideVersion"></param>
    Friend Sub ProcessVersion(ByVal slideVersion As String)
        ' The version text is prefixed with a line break and a note, and this is the only call in
        ' the module that passes True as the third argument.
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/ModelSettings/Description", vbCrLf & " Note: Imported From Slide Version: " & slideVersion, True)
    End Sub
    ''' <summary>
    ''' C'est le poids unitaire de l'eau
    ''' </summary>
    ''' <param name="gammaw"></param>
    ''' <param name="slideUnit"></param>
    Friend Sub ProcessGammaw(ByVal gammaw As String, ByVal slideUnit As String)
        Dim xpathG0 As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/ModelSettings/G0"
        Dim xpathGWW As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/ModelSettings/GWW"
        Dim xpathPW As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/ModelSettings/PW"
        ' GWW always receives the raw text, but G0 and PW are set only for the two recognised unit
        ' strings, so any other unit leaves them untouched.
        ChangeElementNode(xpathGWW, gammaw, False)
        If slideUnit = "metric" Then
            ' The unit weight is multiplied by 1000 and divided by 9.807, so "9.807" gives 1000
            ' and "9.81" gives about 1000.3. Double.Parse follows the current culture, so the text
            ' must use its decimal separator.
            Dim pw As Double = Double.Parse(gammaw) * 1000 / 9.807
            ChangeElementNode(xpathG0, "9.807", False)
            ChangeElementNode(xpathPW, pw, False)
        End If
        If slideUnit = "imperial" Then
            ChangeElementNode(xpathG0, "32.2", False)
            ' For imperial units, PW takes the unit weight text unchanged, with no division by the
            ' 32.2 written to G0.
            ChangeElementNode(xpathPW, gammaw, False)
        End If
    End Sub
    ''' <summary>
    ''' C'est le succion maximum autorisé (dans EvneRa c'est 0, mais le value='1500' par défaut), le max suction si c'est -2 on a pas de succion
    ''' </summary>
    ''' <param name="maxneg"></param>
    Friend Sub ProcessMaxNegPorePressure(ByVal maxneg As String)
        Dim xpath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/Max_Suction"
        Dim value As String = maxneg
        ChangeElementNode(xpath, value, False)
    End Sub

    Friend Sub ProcessUseMaxNegPorePressure(ByVal maxneg As String)
        Dim xpath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/Suction_Option"
        Dim value As String = ""

        ' Only "0" and "1" are mapped. Any other input leaves value as the empty string, and that
        ' empty string is still passed to ChangeElementNode.
        If maxneg = "0" Then
            value = "no_maximum"
        End If
        If maxneg = "1" Then
            value = "constant_suction_above_max"
        End If
        ChangeElementNode(xpath, value, False)

    End Sub

    ''' <summary>
    '''  Pour la direction
    ''' </summary>
    ''' <param name="dir"></param>
    Friend Sub ProcessDirection(ByVal dir As String)
        Dim xpath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SlipSurfaceDirection"
        Dim value As String = dir
        ' Only the two exact lower-case phrases are renamed. Any other text, including other
        ' capitalisation, passes through unchanged because value starts as dir.
        If dir = "right to left" Then
            value = "Right_To_Left"
        End If
        If dir = "left to right" Then
            value = "Left_To_Right"
        End If
        ChangeElementNode(xpath, value, False)
    End Sub

    ''' <summary>
    ''' Iterations minimum et maximum
    ''' </summary>
    ''' <param name="maxiter"></param>
    Friend Sub ProcessMaxIter(ByVal maxiter As String)
        Dim xpath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/MaxIterations"
        Dim value As String = maxiter
        ChangeElementNode(xpath, value, False)
    End Sub

    ''' <summary>
    ''' C'est tolerence
    ''' </summary>
    ''' <param name="tolerence"></param>
    Friend Sub ProcessTolerence(ByVal tolerence As String)
        Dim xpath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/ConvergenceTolerance"
        Dim value As String = tolerence
        ChangeElementNode(xpath, value, False)
    End Sub

    ''' <summary>
    ''' Pour methods
    ''' </summary>
    ''' <param name="methods"></param>
    Friend Sub ProcessMethods(ByVal methods As String)
        Dim xpath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnAnalysisMethodSelected"
        ' methods is read as a bit mask, where each set bit among 1 through 256 marks one selected
        ' method. Integer.Parse throws on non-numeric text.
        Dim methodsNum As Integer = Integer.Parse(methods)
        Dim methodsDic As New Dictionary(Of String, Boolean)
        methodsDic.Add(2, False)
        methodsDic.Add(16, False)
        methodsDic.Add(32, False)
        methodsDic.Add(128, False)
        methodsDic.Add(4, False)
        methodsDic.Add(256, False)
        methodsDic.Add(64, False)
        methodsDic.Add(1, False)
        methodsDic.Add(8, False)

        ' Convert the number to binary string
        Dim s As String = Convert.ToString(methodsNum, 2)

        ' Loop through the string
        For i As Integer = s.Length - 1 To 0 Step -1
            ' The binary string is read from its last character, which is bit 0, so position i
            ' maps to 2^(Length-1-i). For example, 37 gives "100101", which sets keys 1, 4 and 32.
            If s.Substring(i, 1) = "1" Then
                methodsDic(Math.Pow(2, s.Length - i - 1)) = True
            End If
        Next
        'if 2 Bishop Simplified has a number of children: i 0 to 13
        '0 Bishop Corrected
        '2 Lowe-Karafiath(super)
        '4 Spencer
        '5 Corps of Engineers
        '8 Sarma Vertical Slices
        '9 Revised Bishop
        '2 Janbu simplified
        '6 Janbu corrected
        '1 Ordinary( fellenius)
        '7 Generalized
        'at first set all children to false
        For i As Integer = 0 To 13
            ' All fourteen children, at indexes 0 through 13, are cleared first, so only the flags
            ' present in this mask end up true, whatever the template held.
            ChangeElementNodeChildN(xpath, "false", i)
        Next
        ' Flags map to children as follows: 1→0, 2→1, 4→2, 8→7, 16→4, 32→5, 64→6, 128→8 and 9, and
        ' 256→2. Child 3 and children 10 to 13 are never set true here.
        If methodsDic(2) Then ChangeElementNodeChildN(xpath, "true", 1)
        If methodsDic(16) Then ChangeElementNodeChildN(xpath, "true", 4)
        If methodsDic(32) Then ChangeElementNodeChildN(xpath, "true", 5)
        If methodsDic(128) Then
            ChangeElementNodeChildN(xpath, "true", 8)
            ChangeElementNodeChildN(xpath, "true", 9)
        End If
        If methodsDic(4) Then ChangeElementNodeChildN(xpath, "true", 2)
        'methodsDic(256) pas disponible
        If methodsDic(256) Then
            ImportSlideFile.MakeLog("Janbu Corrected method not available, will use Janbu Simplified instead.")
            ChangeElementNodeChildN(xpath, "true", 2)
        End If
        If methodsDic(64) Then ChangeElementNodeChildN(xpath, "true", 6)
        If methodsDic(1) Then ChangeElementNodeChildN(xpath, "true", 0)
        If methodsDic(8) Then ChangeElementNodeChildN(xpath, "true", 7)
    End Sub

    ''' <summary>
    ''' Valeurs du seismic: a verifier
    ''' </summary>
    ''' <param name="seismic"></param>
    ''' <param name="seismicv"></param>
    Friend Sub ProcessSeismic(ByVal seismic As String, ByVal seismicv As String)
        Dim xpathH As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SeismicLoad/SeismicCoefficient_H"
        Dim xpathV As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SeismicLoad/SeismicCoefficient_V"
        Dim xpathX As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SeismicLoad/legendBox/legendX1"
        Dim xpathY As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SeismicLoad/legendBox/legendY1"
        ChangeElementNode(xpathH, seismic, False)
        ChangeElementNode(xpathV, seismicv, False)
        ' The legend position is zeroed only when both coefficients are exactly the text "0".
        ' Values such as "0.0", or any nonzero value, leave legendX1 and legendY1 untouched by
        ' this method.
        If seismic = "0" AndAlso seismicv = "0" Then
            ChangeElementNode(xpathX, "0", False)
            ChangeElementNode(xpathY, "0", False)
        End If
    End Sub

    ''' <summary>
    ''' L'unite
    ''' </summary>
    ''' <param name="unit"></param>
    Friend Sub ProcessUnit(ByVal unit As String)
        Dim xpathU As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/UnitType"
        Dim xpathP1 As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Output_Settings/Plot_Setting_List/Plot_Settings[1]/PlotIndex"
        Dim xpathP2 As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Output_Settings/Plot_Setting_List/Plot_Settings[2]/PlotIndex"
        ' Each recognised unit sets UnitType and fixed PlotIndex values for the first two
        ' Plot_Settings entries, since XPath positions [1] and [2] count from one. Any other unit
        ' string changes nothing.
        If unit = "metric" Then
            ChangeElementNode(xpathU, "METRIC", False)
            ChangeElementNode(xpathP1, "104536", False)
            ChangeElementNode(xpathP2, "460224", False)
        End If
        If unit = "imperial" Then
            ChangeElementNode(xpathU, "IMPERIAL", False)
            ChangeElementNode(xpathP1, "710035", False)
            ChangeElementNode(xpathP2, "550252", False)
        End If
    End Sub

End Module
End Namespace
