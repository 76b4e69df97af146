' Stores seismic motions as time series and writes them to a text file. SeismicMotionArray keeps a
' list of DynamicMotionValue samples, each holding a time and X, Y and Z values. Its Update
' derives the peak absolute X value and the largest absolute time, and the two Modify methods
' divide by these when rescaling. SeismicBodyForce adds a sample sine generator and Write, which
' emits a header, one numbered row per sample with time rounded to six decimals, and an EndOfFile
' line.
Imports System.IO

Namespace TalbeNo

    ''' <summary>
    ''' Base array of Dynamic motions e.g. Accelerations | Forces | Velocities | Displacements
    ''' </summary>
    <Serializable>
    Public Class SeismicMotionArray

        Property MotionType() As SeismicMotionType = SeismicMotionType.BodyForce

        Property MotionUnits() As SeismicMotionUnits = SeismicMotionUnits.g

        Property MotionValues() As New List(Of DynamicMotionValue)

        Property MotionPeak() As Double

        Property MotionDuration() As Double   'Seconds

        Property MotionDimensions() As Integer = 2

        Property MotionName() As String = "Untitled"

        Property MotionUnitValue() As Double = 9.812

        ''' <summary>
        ''' Scans every sample for the largest absolute X value and the largest absolute time; Y and
        ''' Z are ignored. Example: samples (0, 0.2), (0.5, -0.8) and (1.0, 0.3) give MotionPeak 0.8
        ''' and MotionDuration 1.0. An empty list leaves both at 0.
        ''' </summary>
        Sub Update()

            MotionPeak = 0.0
            MotionDuration = 0.0

            For i = 0 To MotionValues.Count - 1
                Dim DX As Double = Math.Abs(MotionValues(i).ValueX)
                Dim DT As Double = Math.Abs(MotionValues(i).Time)
                If (MotionPeak < DX) Then MotionPeak = DX
                If (MotionDuration < DT) Then MotionDuration = DT
            Next

        End Sub

        Sub ModifyMotionPeak(ByVal newPeak As Double)

            ' Scales every X value by newPeak / MotionPeak, so MotionPeak must hold the current
            ' peak, as Update sets it; e.g. rescaling a peak of 0.8 to 0.4 gives k = 0.5, and -0.8
            ' becomes -0.4. With MotionPeak 0 the Double division gives infinity or NaN.
            ' MotionPeak itself is not updated, so call Update afterwards.
            Dim k As Double = newPeak / MotionPeak

            For i = 0 To MotionValues.Count - 1
                MotionValues(i).ValueX = k * MotionValues(i).ValueX
            Next

        End Sub

        Sub ModifyMotionDuration(ByVal mt As Double)
            ' Stretches every sample time by mt / MotionDuration, e.g. setting a 10 s record to 20
            ' s doubles each time. X, Y and Z are unchanged, and MotionDuration is refreshed only
            ' by Update.
            Dim k As Double = mt / MotionDuration

            For i = 0 To MotionValues.Count - 1
                MotionValues(i).Time = k * MotionValues(i).Time
            Next

        End Sub

    End Class

    ''' <summary>
    ''' Base content of Dynamic motions e.g. Accelerations | Forces | Velocities | Displacements
    ''' </summary>
    <Serializable>
    Public Class DynamicMotionValue

        Property Time() As Double
        Property ValueX() As Double
        Property ValueY() As Double
        Property ValueZ() As Double

        Public Sub New()

            Time = 0.0
            ValueX = 0.0
            ValueY = 0.0
            ValueZ = 0.0

        End Sub

        ''' <summary>
        ''' Y and Z keep their Double default of 0 in this constructor and in the three-argument
        ''' one.
        ''' </summary>
        Public Sub New(ByVal t As Double, ByVal v As Double)

            Time = t
            ValueX = v

        End Sub

        Public Sub New(ByVal t As Double, ByVal vx As Double, ByVal vy As Double)

            Time = t
            ValueX = vx
            ValueY = vy

        End Sub

        Public Sub New(ByVal t As Double, ByVal vx As Double, ByVal vy As Double, ByVal vz As Double)

            Time = t
            ValueX = vx
            ValueY = vy
            ValueZ = vz

        End Sub

        Function TimeRound(t As Double) As Double

            ' Rounds to six decimals with halves away from zero, e.g. 0.12345678 becomes 0.123457.
            Return Math.Round(t, 6, MidpointRounding.AwayFromZero)

        End Function

    End Class


    ''' <summary>
    ''' Class used to describe body force data, fairly simplistic
    ''' </summary>
    <Serializable>
    Public Class SeismicBodyForce
        Inherits SeismicMotionArray

        Property txtForceUnits() As List(Of String)


        '***************************************************************************************************************
        Public Sub BuildSampleDynamicBodyForce()   'Create a Sin wave generator for x-direction force at time t
            '***************************************************************************************************************

            MotionValues.Clear()
            MotionType = SeismicMotionType.BodyForce
            ' With 10 cycles, the loop below makes TT + 1 = 1001 samples spaced HT = 0.01 s apart,
            ' from 0 to 10 s. A 1 s period gives ten full sine waves of unit amplitude in X, which
            ' matches the peak and duration set below.
            Dim MT As Integer = 10  'Cycles in time t
            Dim PW As Double = 1.0
            Dim DT As Double = MT   'Don't forget to match these values
            Dim TT As Integer = MT * 100
            Dim HT As Double = PW / 100.0

            'Set geometry

            Dim GEOM As New SeismicBodyForce
            GEOM.MotionDimensions = 2
            MotionUnits = SeismicMotionUnits.g
            MotionPeak = 1.0
            MotionDuration = 10.0
            MotionDimensions = 2


            For n As Integer = 0 To TT
                Dim T As Double = HT * n
                Dim VX As Double = Math.Sin(((T / PW) * (2.0 * Math.PI)))
                Dim A As New DynamicMotionValue
                A.Time = T
                A.ValueX = VX
                A.ValueY = 0.0
                A.ValueZ = 0.0
                MotionValues.Add(A)
            Next

        End Sub

        '***************************************************************************************************************
        Public Function Write(objStreamWriter As StreamWriter, ByRef strDate As String) As Boolean
            '***************************************************************************************************************

            Dim strLine as String = ""
            Dim strTXTDynamic1 As String = " Step,    Time,    Value_X "
            Dim strTXTDynamic2 As String = " Step,    Time,    Value_X,    Value_Y "
            Dim strTXTDynamic3 As String = " Step,    Time,    Value_X     Value_Y,    Value_Z "

            Try

                ' The dimension count picks which row layout is written. A value other than 1, 2
                ' or 3 writes the header lines and EndOfFile but no sample rows.
                Dim NumSteps As Integer = MotionValues.Count
                Dim NumDimensions As Integer = MotionDimensions

                'Write the File header Data

                strLine = "Seismic Name: " & MotionName & " Date: " & strDate

                objStreamWriter.WriteLine(strLine)

                strLine = "Duration,   Motion Units "
                objStreamWriter.WriteLine(strLine)

                ' The header carries MotionUnitValue, not the MotionUnits enum.
                strLine = CStr(MotionDuration) & ",  " & CStr(MotionUnitValue)
                objStreamWriter.WriteLine(strLine)

                strLine = "Time Steps,   Dimensions "
                objStreamWriter.WriteLine(strLine)
                strLine = CStr(NumSteps) & ",  " & CStr(NumDimensions)
                objStreamWriter.WriteLine(strLine)
                Dim I As Integer, J As Integer
                Dim ZERO As Double = 0.0

                If NumDimensions = 1 Then

                    objStreamWriter.WriteLine(strTXTDynamic1)

                    For I = 0 To NumSteps - 1
                        ' Step numbers in the file start at 1, while list indexes start at 0.
                        J = I + 1
                        Dim BFV As DynamicMotionValue = MotionValues(I)
                        Dim Temp = BFV.Time
                        Dim T As Double = BFV.TimeRound(Temp)     'Round off the time decimal
                        strLine = CStr(J) & ", " & CStr(T) & ", " & CStr(BFV.ValueX) & ", " & CStr(ZERO) & ", " & CStr(ZERO)
                        objStreamWriter.WriteLine(strLine)
                    Next

                ElseIf NumDimensions = 2 Then

                    objStreamWriter.WriteLine(strTXTDynamic2)

                    For I = 0 To NumSteps - 1
                        J = I + 1
                        Dim BFV As DynamicMotionValue = MotionValues(I)
                        Dim Temp = BFV.Time
                        Dim T As Double = BFV.TimeRound(Temp)     'Round off the time decimal
                        strLine = CStr(J) & ", " & CStr(T) & ", " & CStr(BFV.ValueX) & ", " & CStr(BFV.ValueY) & ", " & CStr(ZERO)
                        objStreamWriter.WriteLine(strLine)
                    Next

                ElseIf NumDimensions = 3 Then

                    objStreamWriter.WriteLine(strTXTDynamic3)

                    For I = 0 To NumSteps - 1
                        J = I + 1
                        Dim BFV As DynamicMotionValue = MotionValues(I)
                        Dim Temp = BFV.Time
                        Dim T As Double = BFV.TimeRound(Temp)     'Round off the time decimal
                        strLine = CStr(J) & ", " & CStr(T) & ", " & CStr(BFV.ValueX) & ", " & CStr(BFV.ValueY) & ", " & CStr(BFV.ValueZ)
                        objStreamWriter.WriteLine(strLine)
                    Next

                End If

                strLine = "EndOfFile "
                objStreamWriter.WriteLine(strLine)

                ' Returns True once everything is written. Any exception from the writer or the
                ' data is caught and reported only as False, and lines already written are not
                ' removed.
                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

    End Class

End Namespace
