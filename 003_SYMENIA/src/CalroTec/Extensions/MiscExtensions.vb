Imports System.Reflection

Namespace CalroTec.Extensions
Public Module MiscExtensions

    ''' <summary>
    ''' ByRef means this also rounds the caller's variable in place, not only the returned value.
    ''' Math.Round rounds midpoints to the even digit by default.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function RoundToGeoDec(ByRef num As Single) As Single
        ' The Single is widened to Double for rounding and then narrowed back, so the result
        ' carries Single precision of about 7 digits.
        num = Math.Round(num, 3)
        Return num
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function RoundToGeoDec(ByRef num As Double) As Double
        num = Math.Round(num, 3)
        Return num
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function RoundToFullDec(ByRef num As Single) As Single
        ' Nine decimals is beyond Single precision, so for Single this mostly just passes the
        ' value through the Double round trip.
        num = Math.Round(num, 9)
        Return num
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function RoundToFullDec(ByRef num As Double) As Double
        num = Math.Round(num, 9)
        Return num
    End Function

    ''' <summary>
    ''' The bound is inclusive, and the sign of the tolerance is ignored. A NaN in any argument
    ''' gives False.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function IsWithinTolerance(num1 As Double, num2 As Double, tolerance As Double) As Boolean
        Return Math.Abs(num1 - num2) <= Math.Abs(tolerance)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsWithinTolerance(num1 As Single, num2 As Single, tolerance As Single) As Boolean
        Return Math.Abs(num1 - num2) <= Math.Abs(tolerance)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsNaN(num As Double) As Boolean
        Return Double.IsNaN(num)
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function IsNaN(num As Single) As Boolean
        ' Widening to Double keeps NaN as NaN, so the Double check is exact for Single.
        Return Double.IsNaN(num)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Squared(ByVal num As Double) As Double
        Return num * num
    End Function
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Squared(ByVal num As Single) As Single
        Return num * num
    End Function

    ''' <summary>
    ''' Both arguments are ByRef, so the caller's two variables exchange contents.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub SwapWith(Of T)(ByRef a As T, ByRef b As T)
        Dim temp As T = a
        a = b
        b = temp
    End Sub

    ''' <summary>
    ''' Returns the Exception Message and all Messages of the Inner Exceptions combined into one full message.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function GetFullMessage(e As Exception) As String

        ' Recurses down the whole InnerException chain. An outer "A" with inner "B" gives "A -->
        ' B".
        If e.InnerException IsNot Nothing Then
            Return e.Message & " --> " & GetFullMessage(e.InnerException)
        Else
            Return e.Message
        End If
    End Function

    ''' <summary>
    ''' Enables Property: DoubleBuffered
    ''' </summary>
    ''' <param name="control">A Form or UserControl which contains all the child-controls to activate the double-buffer of.</param>
    <Runtime.CompilerServices.Extension()>
    Public Sub DoubleBuffering(ByVal control As Windows.Forms.Control, ByVal enable As Boolean)

        ' DoubleBuffered is protected on Control, so it can only be reached through a non-public
        ' reflection lookup.
        Dim doProp As Reflection.PropertyInfo = control.[GetType]().GetProperty("DoubleBuffered", BindingFlags.NonPublic Or BindingFlags.Instance)
        doProp.SetValue(control, enable, Nothing)

    End Sub

    ''' <summary>
    ''' Closes all Forms owned by this one.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub CloseAllTheForms(ByVal form As Windows.Forms.Form)
        ' Counts down because a closed form leaves OwnedForms, which is re-read on every access.
        ' Ascending indexes would skip forms or run past the end.
        For f = form.OwnedForms.Length - 1 To 0 Step -1
            form.OwnedForms(f).Close()
        Next
    End Sub

    ''' <summary>
    ''' Searches for a form of type T. If found and minimized the form will be restored.
    ''' </summary>
    ''' <returns>If found, the proper form(type) will be returned. If not found: Nothing is returned.</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function FindAndRestoreForm(Of T)(ByVal form As Windows.Forms.Form, Optional restore As Boolean = True) As Windows.Forms.Form
        ' Only the first owned form of type T is handled. With restore False this is a plain
        ' lookup that changes nothing.
        For f = 0 To form.OwnedForms.Length - 1
            If TypeOf (form.OwnedForms(f)) Is T Then
                If form.OwnedForms(f).WindowState = Windows.Forms.FormWindowState.Minimized Then
                    If restore Then
                        form.OwnedForms(f).WindowState = Windows.Forms.FormWindowState.Normal
                    End If
                End If
                If form.OwnedForms(f).Visible = False Then
                    If restore Then
                        form.OwnedForms(f).Visible = True
                    End If
                End If
                ' Focus comes last, after the form is restored and visible.
                If restore Then
                    form.OwnedForms(f).Focus()
                End If

                Return form.OwnedForms(f)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Gives a wrapper to the existing culture while getting the actual culture and setting it as the current one, the original is set back when disposing the wrapper.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function AsCurrentCulture(culture As Globalization.CultureInfo) As CultureRunner
        ' Use this in a Using block. Only CurrentCulture of the calling thread is swapped, and
        ' CurrentUICulture is left alone.
        Return New CultureRunner(culture)
    End Function

End Module
End Namespace
