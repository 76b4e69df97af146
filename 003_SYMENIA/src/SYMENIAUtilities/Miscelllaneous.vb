Imports System.Collections.Generic
Imports System.Linq
Imports System.Net
Imports SYMENIA.SVSFEModels, SYMENIA.GlobalSettings
Imports System.Management
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports SYMENIA.CalroTec.Geometry
Imports Ionic.Zip
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Threading
Imports System.ComponentModel
Imports System.Globalization
Imports System.Net.Http
Imports Newtonsoft.Json

Namespace SYMENIAUtilities
    Public Class Miscelllaneous

        ''' <summary>
        ''' Lower-cased executable names, without extension or folder, that
        ''' EnsureProcessCanRunThroughSymlink has already copied in this process. The key ignores
        ''' the directory, so two links with the same name in different folders share one entry.
        ''' Reads and writes happen inside SyncLock on this set.
        ''' </summary>
        Private Shared copiedFiles As New HashSet(Of String)
        ''' <summary>
        ''' Win32 import used only by GetShortPathFromLongPath. A return of 0 means failure, and
        ''' SetLastError lets the Win32Exception thrown there pick up the error code.
        ''' </summary>
        <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
        Private Shared Function GetShortPathName(<MarshalAs(UnmanagedType.LPTStr)> ByVal longPath As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal shortPath As Text.StringBuilder, ByVal bufSize As UInt32) As UInt32
        End Function

        ''' <summary>
        ''' Reports nested progress through one callback: each sub-task sees its own 0-100 scale,
        ''' and the stack of ranges translates that into an overall percentage.
        ''' </summary>
        Public Class CalculationProgressCallback
            'progress reporting, based on the callback from solver
            '===== progress and progress callback =====
            '_progress is used to keep track of the progress of the current range being processed.
            '_currentRange keeps track of the current range. The range has 2 elements, startProgress and endProgress.
            '   When there is only one element on top of the stack, it holds the whole range (0, 100).
            'The progress is mapped as follows:   _progress  :  0  ...  100
            '                                     _currentRange.Peek(0)  _currentRange.Peek(1)
            'Use SetProgress to update the progress on the current range.
            'Use PushRange and PopRange to create a sub-range.
            '=========================================
            Dim _progress As Integer = 0
            ''' <summary>
            ''' Each entry is {start, end} in overall percent. The constructor pushes {0, 100} as
            ''' the bottom entry; popping that entry would make every later Peek throw, so PopRange
            ''' calls must not outnumber PushRange calls.
            ''' </summary>
            Dim _currentRange As New Stack(Of Integer())
            ''' <summary>
            ''' May be Nothing; SetProgress checks before invoking it.
            ''' </summary>
            Dim _progressCallback As ProgressCallback

            Public Delegate Sub ProgressCallback(progress As Integer)

            Public Sub New(ByVal progressCallback As ProgressCallback)
                ' The whole scale is the outermost range, so SetProgress(p) reports p unchanged
                ' until a sub-range is pushed.
                _currentRange.Push(New Integer() {0, 100})
                _progressCallback = progressCallback
            End Sub

            ''' <summary>
            ''' Maps a local percentage onto the top range and notifies the callback only when the
            ''' mapped integer changes.
            ''' </summary>
            Public Sub SetProgress(progress As Integer)
                'the progress is mapped to the range that is on the top of the stack
                Dim oldProgress As Integer = _progress
                ' Any negative input is passed on as the sentinel -1 instead of being mapped into
                ' the range.
                If progress >= 0 Then
                    ' Multiplication runs before the integer division. With the top range {20, 60}
                    ' and progress 50: 20 + (40 * 50) \ 100 = 40. Only the overall cap of 100
                    ' applies, so progress 150 in {20, 60} gives 80, past the range end.
                    _progress = Math.Min(_currentRange.Peek(0) + (_currentRange.Peek(1) - _currentRange.Peek(0)) * progress \ 100, 100)
                Else
                    _progress = -1
                End If
                ' Suppresses repeats: with range {20, 60}, inputs 50 and 51 both map to 40, so the
                ' second call raises no callback.
                If oldProgress <> _progress AndAlso _progressCallback IsNot Nothing Then
                    _progressCallback(_progress)
                End If
            End Sub

            ''' <summary>
            ''' Sub-range bounds are percentages of the current range, not of the whole scale.
            ''' </summary>
            Sub PushRange(startProgress As Integer, endProgress As Integer)
                ' Example: with the top range {20, 60}, PushRange(50, 100) pushes {40, 60}. Both
                ' ends pass through the same integer mapping and cap as SetProgress.
                _currentRange.Push(New Integer() {Math.Min(_currentRange.Peek(0) + (_currentRange.Peek(1) - _currentRange.Peek(0)) * startProgress \ 100, 100),
                                                  Math.Min(_currentRange.Peek(0) + (_currentRange.Peek(1) - _currentRange.Peek(0)) * endProgress \ 100, 100)})
                ' Moves the overall value to the new range's start, so the bar jumps to 40 in the
                ' example above.
                Call SetProgress(0)
            End Sub
            ''' <summary>
            ''' Closes the most recent PushRange.
            ''' </summary>
            Sub PopRange()
                ' Reports 100 while the sub-range is still on top, so the overall value lands on
                ' that sub-range's end (60 in the example) before returning to the parent range.
                Call SetProgress(100)
                _currentRange.Pop()
            End Sub
        End Class

        ''' <summary>
        ''' Exposed for callers that poll the keyboard; the Win32 call sets the high bit of the
        ''' returned Short while the key is down.
        ''' </summary>
        <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Auto)>
        Public Shared Function GetAsyncKeyState(ByVal vkey As System.Int32) As Short
        End Function

        ''' <summary>
        ''' Decides from Environment.OSVersion: 6.3 and any major version of 7 or more give True;
        ''' 6.2, 6.1 and every version 5.x give False.
        ''' </summary>
        Public Shared Function IsWin81OrLater() As Boolean
            Dim os As OperatingSystem = Environment.OSVersion
            ' The Win32Windows platform family is rejected before the version numbers are looked
            ' at.
            If (os.Platform = PlatformID.Win32Windows) Then
                Return False ' too old
            End If
            If (os.Version.Major < 6) Then
                Return False
            End If
            If (os.Version.Major = 6) AndAlso (os.Version.Minor <= 2) Then
                Return False
            End If
            Return True ' win8.1 or later
        End Function

        ''' <summary>
        ''' For shell-executed .exe targets that are reparse points (symbolic links or junctions),
        ''' starts a real copy next to the link instead. For example C:\bin\tool.exe is copied to
        ''' C:\bin\tool_.exe and StartInfo.FileName is changed to that name.
        ''' </summary>
        Public Shared Sub EnsureProcessCanRunThroughSymlink(ByVal process As Process)
            ' Processes started without the shell are left as they are.
            If Not process.StartInfo.UseShellExecute Then Exit Sub
            Dim fileName As String = process.StartInfo.FileName
            ' The extension is lower-cased before comparing, so TOOL.EXE is handled too.
            If Not (Path.GetExtension(Path.GetFileName(fileName).ToLower()) = ".exe") Then Exit Sub
            ' Only links are redirected; an ordinary file passes through with its FileName
            ' unchanged.
            If ((New FileInfo(fileName)).Attributes And FileAttributes.ReparsePoint) <> 0 Then
                Dim fnakedname As String = Path.GetFileNameWithoutExtension(fileName).ToLower()
                Dim fnewfilename As String = Path.Combine(Path.GetDirectoryName(fileName), $"{fnakedname}_.exe")
                ' The lock stops two callers from copying the same file at once, and the set entry
                ' skips the copy for the rest of the process. Overwrite is True, so a copy left by
                ' an earlier session is replaced the first time.
                SyncLock copiedFiles
                    If Not copiedFiles.Contains(fnakedname) Then
                        Try
                            File.Copy(fileName, fnewfilename, True)
                            copiedFiles.Add(fnakedname)
                        Catch ex As Exception
                        End Try
                    End If
                End SyncLock
                ' The process is pointed at the sibling copy after the lock is released.
                process.StartInfo.FileName = fnewfilename
            End If
        End Sub

        ' Returns the path of the system's default browser
        Public Shared Function GetDefaultBrowserPath() As String
            ' Reads the per-user UserChoice ProgId first and then that ProgId's shell\open\command
            ' default value. Without a UserChoice key it falls back to the HTTP class command and
            ' then to the per-user http association key.
            Dim defaultWebBrowser As String = ""
            Dim defaultWebBrowserKey As Microsoft.Win32.RegistryKey = Nothing

            Try
                defaultWebBrowserKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(
                "Software\Microsoft\Windows\Shell\Associations\UrlAssociations\http\UserChoice", False)
                If defaultWebBrowserKey Is Nothing Then
                    Dim keyHttp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(
                    "HTTP\shell\open\command", False)
                    If (keyHttp Is Nothing) Then
                        keyHttp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(
                        "Software\Microsoft\Windows\Shell\Associations\UrlAssociations\http", False)
                    End If

                    ' If neither fallback key exists, keyHttp is Nothing here, the call throws,
                    ' and the outer Catch returns an empty string.
                    Dim Value As Object = keyHttp.GetValue(Nothing)
                    If (Value Is Nothing) Then
                        Return String.Empty
                    End If

                    defaultWebBrowser = Value.ToString()
                    keyHttp.Close()
                Else
                    ' A UserChoice key without a ProgId value throws here and also ends in the
                    ' empty result.
                    Dim progId As String = defaultWebBrowserKey.GetValue("ProgId").ToString()
                    defaultWebBrowserKey.Close()

                    Dim progIdPath As String = "$BROWSER$\shell\open\command"
                    progIdPath = progIdPath.Replace("$BROWSER$", progId)

                    Dim progIdKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(
                    progIdPath, False)

                    defaultWebBrowser = progIdKey.GetValue(Nothing).ToString()
                    progIdKey.Close()
                End If
                ' Command strings look like "path\browser.exe" --args "%1", so element 1 of a
                ' split on the quote character is the text between the first pair of quotes. A
                ' command without quotes yields one element, the index throws, and the Catch
                ' returns an empty string.
                Return defaultWebBrowser.Split(New Char() {""""c})(1)
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ' Opens url with the system's default browser 
        Public Shared Sub OpenURL(ByVal url As String)
            ' An empty or Nothing url does nothing. Any failure to start a process is swallowed
            ' without a message.
            Try
                If Not String.IsNullOrEmpty(url) Then
                    Dim defaultWebBrowserPath As String = GetDefaultBrowserPath()
                    If String.IsNullOrEmpty(defaultWebBrowserPath) Then
                        ' With no browser path found, the URL itself is handed to Process.Start,
                        ' which relies on the shell's URL association.
                        Process.Start(url)
                    Else
                        Process.Start(defaultWebBrowserPath, url)
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub


        Public Shared Function GetColor(oldColor As Drawing.Color) As System.Drawing.Color
            ' Opens a ColorDialog preset with the current colour and returns the chosen colour, or
            ' oldColor when the dialog is cancelled or fails.
            Dim cDlg As New ColorDialog()
            Dim newColor As Drawing.Color
            Dim customColors(15) As Integer
            Dim i As Integer = 0

            ' Custom slots 0 to 14 take every third SOIL_COLOR value (0, 3, ..., 42), so the
            ' dialog offers a spread of the soil palette.
            For i = 0 To 14
                Dim theColor As Drawing.Color = SYMENIASoilColors.ColorFromName(CType(i * 3, SOIL_COLOR))
                ' VB RGB packs red in the low byte, then green, then blue, which is the integer
                ' order ColorDialog.CustomColors uses.
                customColors(i) = RGB(theColor.R, theColor.G, theColor.B)
            Next

            ' The last of the 16 custom slots always holds the colour being edited.
            customColors(15) = RGB(oldColor.R, oldColor.G, oldColor.B)

            newColor = oldColor

            Try
                Dim ctrlColorDialog As ColorDialog = cDlg
                With ctrlColorDialog
                    .Color = oldColor
                    .CustomColors = customColors
                    .AllowFullOpen = True
                    .AnyColor = True
                    .FullOpen = False
                    .SolidColorOnly = True
                    .ShowHelp = True
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        newColor = .Color
                        customColors = .CustomColors
                    End If
                End With
                ' Reset returns the dialog to its defaults after use.
                cDlg.Reset()
                ctrlColorDialog = Nothing
            Catch ex As Exception
                ' Errors go to a message box titled with the translated "ColorSettings" caption;
                ' newColor still holds oldColor.
                MessageBox.Show(ex.Message, GlobalSettings.language.Translate("ColorSettings"))
            End Try

            Return newColor
        End Function

        ' add zebra stripes to listview
        Public Shared Sub PaintAlternatingBackColor(ByVal lv As ListView, ByVal color1 As Color, ByVal color2 As Color)
            ' Even item indexes get color1 and odd ones color2, counted from 0. Every sub-item
            ' takes the row colour so columns match.
            For Each lvi As ListViewItem In lv.Items
                If lvi.Index Mod 2 = 0 Then
                    lvi.BackColor = color1
                Else
                    lvi.BackColor = color2
                End If
                For Each lvs As ListViewItem.ListViewSubItem In lvi.SubItems
                    lvs.BackColor = lvi.BackColor
                Next
            Next
        End Sub

        ''' <summary>
        ''' Same striping, except the sub-item at cIndex keeps its own BackColor, for example a
        ''' column coloured elsewhere. A cIndex outside 0 to SubItems.Count - 1 leaves every
        ''' sub-item painted.
        ''' </summary>
        Public Shared Sub PaintAlternatingBackColor(ByVal lv As ListView, ByVal color1 As Color, ByVal color2 As Color, ByVal cIndex As Integer)
            For Each lvi As ListViewItem In lv.Items
                If lvi.Index Mod 2 = 0 Then
                    lvi.BackColor = color1
                Else
                    lvi.BackColor = color2
                End If

                For j As Integer = 0 To lvi.SubItems.Count - 1
                    If j <> cIndex Then
                        lvi.SubItems(j).BackColor = lvi.BackColor
                    End If
                Next

            Next
        End Sub

        ' add row numbers to the row headers of a data grid view
        Public Shared Sub AddRowNumber(ByVal DataGridView1 As DataGridView)
            ' Numbers data rows 1, 2, 3... in the order of the Rows collection. The placeholder
            ' new row is skipped so it gets no number and doesn't shift the count.
            Try
                Dim intRowNumber As Integer = 1

                For Each dgrow As DataGridViewRow In DataGridView1.Rows
                    If Not dgrow.IsNewRow Then
                        'Add the row number to each row header, starting with 1.
                        dgrow.HeaderCell.Value = intRowNumber.ToString()
                        intRowNumber = intRowNumber + 1
                    End If
                Next
                ' A fixed header width of 71 pixels is set after numbering so the numbers are not
                ' clipped.
                DataGridView1.RowHeadersWidth = 71

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.language.Translate("AddRowNumber"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Variant for the sensitivity run list. Rows 1 and 2 get no header, row 3 is labelled "Run
        ''' #", and row 4 onward is numbered from 1, so the fifth data row shows "2".
        ''' </summary>
        Public Shared Sub AddRowNumber_EvneRa_Sensitivity_RunList(ByVal DataGridView1 As DataGridView)
            Try
                Dim intRowNumber As Integer = 1

                For Each dgrow As DataGridViewRow In DataGridView1.Rows
                    If Not dgrow.IsNewRow Then 'Ignore the last special empty row
                        If intRowNumber >= 3 Then
                            'For Sensitivity run list table first row is header 1, second row is header 2 and third row is the start value row, so the real run list start from the 4th row
                            'Add the row number to each row header, starting with 1.
                            If intRowNumber = 3 Then
                                dgrow.HeaderCell.Value = "Run #"
                            Else
                                dgrow.HeaderCell.Value = (intRowNumber - 3).ToString
                            End If
                        End If
                        intRowNumber += 1
                    End If
                Next
                DataGridView1.RowHeadersWidth = 71

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.language.Translate("AddRowNumber"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ' set the drop down width for the combo box control which takes a list of colors
        Public Shared Sub SetContourColorCombo(ByVal theColorCombo As ComboBox)
            ' Fills the combo with colour-scheme names and widens the drop-down to the widest name
            ' plus a scroll-bar width. The width only grows: a wider value set earlier is kept.
            Using g As Graphics = theColorCombo.CreateGraphics()
                theColorCombo.Items.Clear()
                Dim i As Integer
                Dim colorNames As ArrayList = GeneralDEF.GetColorSchemeNames()
                For i = 0 To colorNames.Count - 1
                    theColorCombo.Items.Add(CStr(colorNames(i)))
                    Dim myWidth As Integer = CInt(g.MeasureString(CStr(colorNames(i)), theColorCombo.Font).Width) + SystemInformation.VerticalScrollBarWidth
                    If myWidth > theColorCombo.DropDownWidth Then
                        theColorCombo.DropDownWidth = myWidth
                    End If
                Next
                ' MaxDropDownItems is set to the item count so the list opens at full length.
                theColorCombo.MaxDropDownItems = theColorCombo.Items.Count
            End Using
        End Sub
        ''' <summary>
        ''' Clears the combo and lists every soil colour name in the order SYMENIASoilColors returns
        ''' them.
        ''' </summary>
        Public Shared Sub SetSoilColorCombo(ByVal theColorCombo As ComboBox)
            theColorCombo.Items.Clear()
            Dim colorNames = SYMENIASoilColors.GetAllSoilColorNames()
            For Each aColorName As String In colorNames
                theColorCombo.Items.Add(aColorName)
            Next

        End Sub

        ' return an array of pivots (RGB) for the n-th color scheme
        Public Shared Function GetContourColorPivots(ByVal theCase As GeneralDEF.COLOR_SCHEME) As Byte(,)
            ' Six pivot colours by three channels: row k is pivot k and columns 0, 1 and 2 are
            ' red, green and blue. The rows are read by GetSoilFillColor. TEMPERATURE holds the
            ' same rows as GREEN_BROWN, and BLUE_BROWN shares its first four rows with them, so
            ' editing one case leaves the others as they are.
            Dim pivots(5, 2) As Byte
            Select Case theCase
                Case GeneralDEF.COLOR_SCHEME.GREY
                    pivots(0, 0) = 10 : pivots(0, 1) = 10 : pivots(0, 2) = 10
                    pivots(1, 0) = 55 : pivots(1, 1) = 55 : pivots(1, 2) = 55
                    pivots(2, 0) = 100 : pivots(2, 1) = 100 : pivots(2, 2) = 100
                    pivots(3, 0) = 145 : pivots(3, 1) = 145 : pivots(3, 2) = 145
                    pivots(4, 0) = 190 : pivots(4, 1) = 190 : pivots(4, 2) = 190
                    pivots(5, 0) = 230 : pivots(5, 1) = 230 : pivots(5, 2) = 230
                Case GeneralDEF.COLOR_SCHEME.AUTUMN
                    pivots(0, 0) = 190 : pivots(0, 1) = 25 : pivots(0, 2) = 25
                    pivots(1, 0) = 170 : pivots(1, 1) = 65 : pivots(1, 2) = 53
                    pivots(2, 0) = 255 : pivots(2, 1) = 200 : pivots(2, 2) = 0
                    pivots(3, 0) = 60 : pivots(3, 1) = 159 : pivots(3, 2) = 45
                    pivots(4, 0) = 0 : pivots(4, 1) = 125 : pivots(4, 2) = 255
                    pivots(5, 0) = 39 : pivots(5, 1) = 102 : pivots(5, 2) = 139
                Case GeneralDEF.COLOR_SCHEME.PASTELS
                    pivots(0, 0) = 231 : pivots(0, 1) = 67 : pivots(0, 2) = 67
                    pivots(1, 0) = 255 : pivots(1, 1) = 128 : pivots(1, 2) = 128
                    pivots(2, 0) = 255 : pivots(2, 1) = 200 : pivots(2, 2) = 0
                    pivots(3, 0) = 142 : pivots(3, 1) = 250 : pivots(3, 2) = 116
                    pivots(4, 0) = 0 : pivots(4, 1) = 125 : pivots(4, 2) = 255
                    pivots(5, 0) = 132 : pivots(5, 1) = 132 : pivots(5, 2) = 255
                Case GeneralDEF.COLOR_SCHEME.BLUE_BROWN
                    pivots(0, 0) = 108 : pivots(0, 1) = 101 : pivots(0, 2) = 70
                    pivots(1, 0) = 64 : pivots(1, 1) = 0 : pivots(1, 2) = 0
                    pivots(2, 0) = 187 : pivots(2, 1) = 172 : pivots(2, 2) = 68
                    pivots(3, 0) = 128 : pivots(3, 1) = 128 : pivots(3, 2) = 0
                    pivots(4, 0) = 0 : pivots(4, 1) = 64 : pivots(4, 2) = 128
                    pivots(5, 0) = 0 : pivots(5, 1) = 0 : pivots(5, 2) = 128
                Case GeneralDEF.COLOR_SCHEME.GREEN_BROWN
                    pivots(0, 0) = 108 : pivots(0, 1) = 101 : pivots(0, 2) = 70
                    pivots(1, 0) = 64 : pivots(1, 1) = 0 : pivots(1, 2) = 0
                    pivots(2, 0) = 187 : pivots(2, 1) = 172 : pivots(2, 2) = 68
                    pivots(3, 0) = 128 : pivots(3, 1) = 128 : pivots(3, 2) = 0
                    pivots(4, 0) = 0 : pivots(4, 1) = 128 : pivots(4, 2) = 0
                    pivots(5, 0) = 0 : pivots(5, 1) = 64 : pivots(5, 2) = 0
                Case GeneralDEF.COLOR_SCHEME.BLUE_GREEN
                    pivots(0, 0) = 0 : pivots(0, 1) = 255 : pivots(0, 2) = 0
                    pivots(1, 0) = 0 : pivots(1, 1) = 210 : pivots(1, 2) = 0
                    pivots(2, 0) = 0 : pivots(2, 1) = 172 : pivots(2, 2) = 0
                    pivots(3, 0) = 0 : pivots(3, 1) = 128 : pivots(3, 2) = 0
                    pivots(4, 0) = 0 : pivots(4, 1) = 64 : pivots(4, 2) = 128
                    pivots(5, 0) = 0 : pivots(5, 1) = 0 : pivots(5, 2) = 128
                Case GeneralDEF.COLOR_SCHEME.TEMPERATURE
                    pivots(0, 0) = 108 : pivots(0, 1) = 101 : pivots(0, 2) = 70
                    pivots(1, 0) = 64 : pivots(1, 1) = 0 : pivots(1, 2) = 0
                    pivots(2, 0) = 187 : pivots(2, 1) = 172 : pivots(2, 2) = 68
                    pivots(3, 0) = 128 : pivots(3, 1) = 128 : pivots(3, 2) = 0
                    pivots(4, 0) = 0 : pivots(4, 1) = 128 : pivots(4, 2) = 0
                    pivots(5, 0) = 0 : pivots(5, 1) = 64 : pivots(5, 2) = 0
                Case GeneralDEF.COLOR_SCHEME.RED
                    pivots(0, 0) = 10 : pivots(0, 1) = 0 : pivots(0, 2) = 0
                    pivots(1, 0) = 55 : pivots(1, 1) = 0 : pivots(1, 2) = 0
                    pivots(2, 0) = 100 : pivots(2, 1) = 0 : pivots(2, 2) = 0
                    pivots(3, 0) = 145 : pivots(3, 1) = 0 : pivots(3, 2) = 0
                    pivots(4, 0) = 190 : pivots(4, 1) = 0 : pivots(4, 2) = 0
                    pivots(5, 0) = 230 : pivots(5, 1) = 0 : pivots(5, 2) = 0
                ' Any scheme not listed above, including values outside the enum, gets this
                ' blue-to-red ramp.
                Case Else
                    pivots(0, 0) = 0 : pivots(0, 1) = 0 : pivots(0, 2) = 230
                    pivots(1, 0) = 0 : pivots(1, 1) = 125 : pivots(1, 2) = 255
                    pivots(2, 0) = 0 : pivots(2, 1) = 255 : pivots(2, 2) = 0
                    pivots(3, 0) = 255 : pivots(3, 1) = 200 : pivots(3, 2) = 0
                    pivots(4, 0) = 255 : pivots(4, 1) = 50 : pivots(4, 2) = 0
                    pivots(5, 0) = 190 : pivots(5, 1) = 25 : pivots(5, 2) = 25
            End Select
            Return pivots
        End Function

        ''' <summary>
        ''' Expects channels scaled to 0-1, as InvertColor passes them. Value is the largest channel
        ''' and saturation is the spread divided by it.
        ''' </summary>
        Public Shared Sub RGBtoHSV(ByVal r As Double, ByVal g As Double, ByVal b As Double, ByRef h As Double, ByRef s As Double, ByRef v As Double)
            'hue 0-360, saturation (0-1), value (0-1)
            Dim min As Double
            Dim max As Double
            Dim delta As Double

            min = Math.Min(r, Math.Min(g, b))
            max = Math.Max(r, Math.Max(g, b))
            v = max
            delta = max - min

            ' Pure black has no hue: s is 0 and h is set to the sentinel -1.
            If max <> 0 Then
                s = delta / max
            Else
                s = 0
                h = -1
                Exit Sub
            End If

            ' Greys (spread below 0.0001) return hue 0 and saturation 0. Both this case and black
            ' leave s = 0, which makes HSVtoRGB take its grey branch.
            If Math.Abs(delta) < 0.0001 Then
                s = 0
                h = 0
                Exit Sub
            End If

            ' The largest channel picks a 120-degree sector. For r = 1, g = 0.5, b = 0: r is max,
            ' delta = 1, h = 0.5, and after the 60-degree scaling the hue is 30.
            If r = max Then
                h = (g - b) / delta
            ElseIf g = max Then
                h = 2 + (b - r) / delta
            Else
                h = 4 + (r - g) / delta
            End If

            h = h * 60
            ' Negative hues arise when red is max and blue exceeds green. For r = 1, g = 0, b =
            ' 0.5: h = -0.5 * 60 = -30, wrapped to 330.
            If h < 0 Then h = h + 360

        End Sub

        ''' <summary>
        ''' Hue in degrees, s and v in 0-1, outputs in 0-1. Zero saturation returns grey at level v,
        ''' so the h = -1 sentinel from RGBtoHSV never reaches the sector switch.
        ''' </summary>
        Public Shared Sub HSVtoRGB(ByVal h As Double, ByVal s As Double, ByVal v As Double, ByRef r As Double, ByRef g As Double, ByRef b As Double)
            Dim i As Integer
            Dim f As Double
            Dim p As Double
            Dim q As Double
            Dim t As Double

            If s = 0 Then
                r = v
                g = v
                b = v
                Exit Sub
            End If

            ' i is the 60-degree sector and f the position inside it. p, q and t are the low,
            ' falling and rising channel levels.
            h = h / 60
            i = CInt(Math.Floor(h))
            f = h - i
            p = v * (1 - s)
            q = v * (1 - (s * f))
            t = v * (1 - (s * (1 - f)))

            ' Example h = 30, s = 1, v = 1: i = 0, f = 0.5, p = 0, t = 0.5, giving (1, 0.5, 0),
            ' the inverse of the RGBtoHSV example. Case Else handles sector 5 (300 up to 360
            ' degrees).
            Select Case i
                Case 0
                    r = v
                    g = t
                    b = p
                Case 1
                    r = q
                    g = v
                    b = p
                Case 2
                    r = p
                    g = v
                    b = t
                Case 3
                    r = p
                    g = q
                    b = v
                Case 4
                    r = t
                    g = p
                    b = v
                Case Else
                    r = v
                    g = p
                    b = q
            End Select

        End Sub

        ''' <summary>
        ''' Lightness is the mean of the largest and smallest channels. Spreads below 0.0005 are
        ''' treated as grey with s = 0 and h = 0.
        ''' </summary>
        Public Shared Sub RGBtoHSL(ByVal r As Double, ByVal g As Double, ByVal b As Double, ByRef h As Double, ByRef s As Double, ByRef l As Double)
            'hue 0-360, saturation (0-1), luminance (0-1)
            Dim min As Double
            Dim max As Double
            Dim delta As Double

            min = Math.Min(r, Math.Min(g, b))
            max = Math.Max(r, Math.Max(g, b))
            l = (max + min) / 2
            delta = max - min

            If delta < 0.0005 Then
                s = 0
                h = 0
                Exit Sub
            End If

            ' The saturation denominator depends on which half of the lightness range the colour
            ' is in. For r = 1, g = 0.5, b = 0: l = 0.5, so the second form gives 1 / (2 - 1 - 0)
            ' = 1. The hue is 30, as in RGBtoHSV.
            If l < 0.5 Then
                s = delta / (max + min)
            Else
                s = delta / (2 - max - min)
            End If

            If r = max Then
                h = (g - b) / delta
            ElseIf g = max Then
                h = 2 + (b - r) / delta
            Else
                h = 4 + (r - g) / delta
            End If

            h = h * 60
            If h < 0 Then h = h + 360

        End Sub

        ''' <summary>
        ''' Inverse of RGBtoHSL using the two levels m1 and m2. Each channel samples the hue at an
        ''' offset of +1/3, 0 and -1/3 of a full turn.
        ''' </summary>
        Public Shared Sub HSLtoRGB(ByVal h As Double, ByVal s As Double, ByVal l As Double, ByRef r As Double, ByRef g As Double, ByRef b As Double)
            Dim m1 As Double
            Dim m2 As Double

            If s = 0 Then
                r = l
                g = l
                b = l
            Else
                If l < 0.5 Then
                    m2 = l * (1 + s)
                Else
                    m2 = l + s - l * s
                End If

                m1 = 2 * l - m2
                r = h / 360 + 1 / 3
                g = h / 360
                b = h / 360 - 1 / 3

                ' Offsets are wrapped into 0-1 before the piecewise ramp below.
                If r < 0 Then
                    r = r + 1
                End If
                If g < 0 Then
                    g = g + 1
                End If
                If b < 0 Then
                    b = b + 1
                End If

                If r > 1 Then
                    r = r - 1
                End If
                If g > 1 Then
                    g = g - 1
                End If
                If b > 1 Then
                    b = b - 1
                End If

                ' The ramp for one channel is: rising from m1 to m2 in the first sixth, flat at m2
                ' up to one half, falling back to m1 until two thirds, then m1. For h = 30, s = 1,
                ' l = 0.5: m2 = 1, m1 = 0, r = 0.417 gives 1, g = 0.083 gives 0.5, and b wraps to
                ' 0.75 and gives 0, which is (1, 0.5, 0).
                If 6 * r < 1 Then
                    r = m1 + (m2 - m1) * 6 * r
                ElseIf 2 * r < 1 Then
                    r = m2
                ElseIf 3 * r < 2 Then
                    r = m1 + (m2 - m1) * (2 / 3 - r) * 6
                Else
                    r = m1
                End If

                If 6 * g < 1 Then
                    g = m1 + (m2 - m1) * 6 * g
                ElseIf 2 * g < 1 Then
                    g = m2
                ElseIf 3 * g < 2 Then
                    g = m1 + (m2 - m1) * (2 / 3 - g) * 6
                Else
                    g = m1
                End If

                If 6 * b < 1 Then
                    b = m1 + (m2 - m1) * 6 * b
                ElseIf 2 * b < 1 Then
                    b = m2
                ElseIf 3 * b < 2 Then
                    b = m1 + (m2 - m1) * (2 / 3 - b) * 6
                Else
                    b = m1
                End If

            End If

        End Sub


        ''' <summary>
        ''' Works in HSV even though the third variable is named l. It turns the hue half a circle
        ''' and pushes saturation and value to opposite extremes, keeping alpha.
        ''' </summary>
        Public Shared Function InvertColor(ByVal c As Drawing.Color) As [Color]
            Dim r As Double, g As Double, b As Double
            Dim h As Double, s As Double, l As Double
            Call RGBtoHSV(CDbl(c.R) / 255, CDbl(c.G) / 255, CDbl(c.B) / 255, h, s, l)

            'invert the color
            h = (h + 180) Mod 360
            s = CDbl(IIf(s > 0.5, 0, 1))
            l = CDbl(IIf(l > 0.5, 0, 1))
            Call HSVtoRGB(h, s, l, r, g, b)
            Return Color.FromArgb(c.A, CInt(Math.Round(r * 255)), CInt(Math.Round(g * 255)), CInt(Math.Round(b * 255)))
        End Function

        ' clamp a color component to the range 0 to 255
        Private Shared Function GetRightValue(ByVal dblColor As Double) As Byte
            ' Clamps to 0-255 before CByte. Inside the range CByte rounds half to even, so 126.5
            ' gives 126 and 127.5 gives 128.
            If dblColor <= 0.0 Then
                Return 0
            ElseIf dblColor >= 255.0 Then
                Return 255
            Else
                Return CByte(dblColor)
            End If
        End Function

        ' Return the fill color for a soil given its index and the color scheme
        Public Shared Function GetSoilFillColor(ByVal totalSoils As Integer, ByVal colorScheme As GeneralDEF.COLOR_SCHEME) As Drawing.Color
            ' The parameter is used as a zero-based soil index, not as a count. Indexes 0 to 5
            ' return the scheme's pivots directly. A negative index also falls into the first case
            ' and throws IndexOutOfRangeException.
            Dim colorPivots As Byte(,) = GetContourColorPivots(colorScheme)
            Dim nr_color As Integer
            Dim nr_val As Integer

            Select Case totalSoils
                Case Is < 6
                    Return Color.FromArgb(colorPivots(totalSoils, 0), colorPivots(totalSoils, 1), colorPivots(totalSoils, 2))

                Case Else
                    Dim z1(3) As Integer
                    Dim z2(3) As Integer

                    ' Higher indices blend two neighbouring pivots. Index mod 6 picks the pair,
                    ' and the whole quotient index \ 6 picks how far along the blend goes, so 9
                    ' gives 1 and 15 gives 2.
                    nr_color = totalSoils Mod 6
                    nr_val = totalSoils \ 6

                    ' to prevent purple and brown next to each other
                    Select Case nr_color
                        Case 0 To 4
                            z1(0) = colorPivots(nr_color, 0)
                            z1(1) = colorPivots(nr_color, 1)
                            z1(2) = colorPivots(nr_color, 2)

                            z2(0) = colorPivots(nr_color + 1, 0)
                            z2(1) = colorPivots(nr_color + 1, 1)
                            z2(2) = colorPivots(nr_color + 1, 2)

                        ' Pair index 5 wraps around to pivot 0 because no sixth neighbour exists.
                        Case 5
                            z1(0) = colorPivots(5, 0)
                            z1(1) = colorPivots(5, 1)
                            z1(2) = colorPivots(5, 2)

                            z2(0) = colorPivots(0, 0)
                            z2(1) = colorPivots(0, 1)
                            z2(2) = colorPivots(0, 2)
                    End Select

                    Dim cr, cg, cb As Integer
                    ' An even quotient moves from z1 toward z2 by nr_val / (1 + nr_val), and an
                    ' odd quotient steps back from z2 by 1 / (1 + nr_val). With the GREY scheme:
                    ' index 8 (pair 2, quotient 1) gives 145 - 45 * 0.5 = 122.5, stored as 122 by
                    ' GetRightValue. Index 14 (quotient 2) gives 100 + 45 * 2/3 = 130.
                    If (nr_val Mod 2) = 0 Then
                        cr = GetRightValue(z1(0) + (z2(0) - z1(0)) * CSng(nr_val / (1 + nr_val)))
                        cg = GetRightValue(z1(1) + (z2(1) - z1(1)) * CSng(nr_val / (1 + nr_val)))
                        cb = GetRightValue(z1(2) + (z2(2) - z1(2)) * CSng(nr_val / (1 + nr_val)))
                    Else
                        cr = GetRightValue(z2(0) - (z2(0) - z1(0)) * CSng(1 / (1 + nr_val)))
                        cg = GetRightValue(z2(1) - (z2(1) - z1(1)) * CSng(1 / (1 + nr_val)))
                        cb = GetRightValue(z2(2) - (z2(2) - z1(2)) * CSng(1 / (1 + nr_val)))
                    End If

                    Return Color.FromArgb(cr, cg, cb)
            End Select
        End Function

        ''' <summary>
        ''' Finds if a given String is a number
        ''' </summary>
        ''' <param name="oneString"></param>
        ''' <returns></returns>
        ''' <remarks>Function AllNumbers</remarks>
        Public Shared Function AllNumbers(ByVal oneString As String) As Boolean
            Try
                Convert.ToDouble(oneString)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Clean up a string. Retain only characters which are alpha
        ''' numeric (from 0 to 9, A to Z) or underscore (_). (That is,
        ''' remove the control characters, !,@,#,$,%,^,&amp;,*,(,),-,+,=,~,[,],{,},
        ''' and so on. Also remove everything from the first control character
        ''' on (a semi-colon, for example). Save the removed substring
        ''' in an optional variable.
        ''' </summary>
        ''' <param name="strLong">String to be cleaned</param>
        ''' <param name="strShort">Characters removed</param>
        ''' <returns>original string with non-underscore non-alphanumeric characters
        ''' removed</returns>
        Public Shared Function Trim_String(ByVal strLong As String, ByRef strShort As String) As String
            ' Walks the string from the start and stops before the first character that breaks a
            ' run of letters, digits and underscore. "abc;def" returns "abc" with strShort ";def".
            ' A non-matching first character is still kept: ";abc" returns ";" and strShort "abc".
            Dim lngCh, i As Integer
            Dim done As Boolean, single_char, strNext As String
            Dim end_of_string As Boolean
            Dim strTrimmed As String
            done = False
            i = 1
            strTrimmed = ""
            ' end_of_string is decided by looking ahead at the next character, so the loop ends
            ' before a non-matching character is appended.
            While ((Not done) And (i <= Len(strLong)) And (Not end_of_string))
                single_char = Mid(strLong, i, 1)
                lngCh = Asc(single_char)
                strTrimmed = strTrimmed + single_char
                ' keep going       Accept 0-9, A-Z, Underscore _, a-z
                If ((lngCh >= 48 And lngCh <= 57) Or
                    (lngCh >= 65 And lngCh <= 90) Or (lngCh = 95) Or (lngCh >= 97 And lngCh <= 122)) Then
                    done = False 'keep going
                Else 'done. Just return
                    done = True
                End If

                ' Mid past the end gives "", so the look-ahead for the last character leaves
                ' end_of_string unchanged.
                strNext = Mid(strLong, i + 1, 1)
                If (strNext) <> "" Then
                    lngCh = Asc(strNext)
                    If ((lngCh >= 48 And lngCh <= 57) Or
                        (lngCh >= 65 And lngCh <= 90) Or (lngCh = 95) Or (lngCh >= 97 And lngCh <= 122)) Then
                        end_of_string = False
                    Else 'end of string
                        end_of_string = True
                    End If
                End If
                i = i + 1
            End While


            ' strShort gets whatever follows the kept prefix; it is empty when the whole input was
            ' kept.
            strShort = Mid(strLong, Len(strTrimmed) + 1, Len(strLong) - Len(strTrimmed))
            Trim_String = strTrimmed
        End Function


        ''' <summary>
        ''' The first character comes from letters only and the rest from letters and digits. length
        ''' must be at least 1, because the first slot is written unconditionally.
        ''' </summary>
        Public Shared Function GeneratePseudoRandomLabel(ByVal length As Integer) As String
            Const start As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
            Const letters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
            Dim pseudoRandomString As Char() = New Char(length - 1) {}
            Dim random As Random = New Random()

            pseudoRandomString(0) = start(random.[Next](start.Length))

            For i As Integer = 1 To length - 1
                pseudoRandomString(i) = letters(random.[Next](letters.Length))
            Next

            Return New [String](pseudoRandomString)
        End Function

        ''' <summary>
        ''' Strips a root prefix case-insensitively but returns the rest in the file name's own
        ''' casing. Root "C:\Proj" and file "c:\proj\in\a.dat" give "in\a.dat". strRootPath must not
        ''' be Nothing, since ToUpper runs before the Nothing check.
        ''' </summary>
        Public Shared Function Relative_File_Path(ByVal strRootPath As String, ByVal strFileName As String) As String
            Dim strRP As String = strRootPath.ToUpper

            If (strRP Is Nothing) Then
                GoTo Do_Return
            End If

            ' A trailing backslash is ensured so that root C:\Proj does not match C:\Project\x.
            If Not strRP.EndsWith("\") Then
                strRP = strRP & "\"
            End If

            If (strFileName Is Nothing) Then
                GoTo Do_Return
            End If

            ' Names outside the root, and a Nothing file name, are returned unchanged through the
            ' Do_Return label.
            If Not strFileName.ToUpper.StartsWith(strRP) Then
                GoTo Do_Return
            End If

            Relative_File_Path = strFileName.Remove(0, strRP.Length)
            Exit Function

Do_Return:
            Relative_File_Path = strFileName
        End Function

        ''' <summary>
        ''' Adds one to the whole trailing number and drops its leading zeros: "tank009.dat" gives
        ''' "tank10.dat", "tank" gives "tank1", and "5" gives "6". Only a three-letter extension is
        ''' recognised; "a.de" is treated as having no extension and gives "a.de1".
        ''' </summary>
        Public Shared Function IncrementFileNameEx(ByVal strFileName As String) As String
            If (strFileName = "") Then
                IncrementFileNameEx = ""
                Exit Function
            End If

            Dim maxFileName As Integer
            Dim strExt As String

            If (strFileName.Length >= 4) AndAlso (strFileName.Substring(strFileName.Length - 4, 1) = ".") Then
                maxFileName = strFileName.Length - 5
                strExt = strFileName.Substring(maxFileName + 1, 4)
            Else
                maxFileName = strFileName.Length - 1
                strExt = ""
            End If

            ' Input made only of an extension, such as ".dat", has no base part and is returned
            ' unchanged.
            If maxFileName < 0 Then
                IncrementFileNameEx = strFileName
                Exit Function
            End If

            ' scan positions in string until the first non-digit is found
            Dim i As Integer = maxFileName
            Dim ch As Char
            ' Scans left from the last base character while digits continue. i ends on the last
            ' non-digit, or -1 when the whole base is digits.
            While i >= 0
                ch = strFileName.Chars(i)
                If ch < "0"c OrElse ch > "9"c Then
                    Exit While
                End If
                i = i - 1
            End While

            ' if there are no digits at the end of the file name, append "1"
            Dim trailingNumber As Integer
            If i = maxFileName Then
                trailingNumber = 0
            Else
                ' CInt over the whole digit run throws OverflowException when the run is longer
                ' than Int32 allows; nothing here catches it.
                trailingNumber = CInt(strFileName.Substring(i + 1))
            End If
            IncrementFileNameEx = strFileName.Substring(0, i + 1) + CStr((trailingNumber + 1)) + strExt
        End Function

        ' Given the filename, increment it such that: tank0 becomes tank1, 
        ' tank001 becomes tank002, tank009 becomes tank010, but tank999 becomes tank_1000.
        '
        ' tank becomes tank_1, file.001 becomes file.002,
        '
        ' Slightly different from IncrementFileNameEx
        Public Shared Function IncrementFileName(ByVal strFileName As String) As String

            ' Looks only at the last one or two base characters, unlike IncrementFileNameEx.
            ' "tank3" gives "tank4", "tank9" gives "tank10", "tank19" gives "tank20", "tank99"
            ' gives "tank100", and "tank" gives "tank_1". Extensions are recognised as in
            ' IncrementFileNameEx.
            If (strFileName = "") Then
                IncrementFileName = ""
                Exit Function
            End If

            Dim maxFileName As Integer
            Dim strExt As String

            If (strFileName.Length >= 4) AndAlso (strFileName.Substring(strFileName.Length - 4, 1) = ".") Then
                maxFileName = strFileName.Length - 5
                strExt = strFileName.Substring(maxFileName + 1, 4)
            Else
                maxFileName = strFileName.Length - 1
                strExt = ""
            End If

            If maxFileName < 0 Then
                IncrementFileName = strFileName
                Exit Function
            End If

            Dim ch As Char = strFileName.Chars(maxFileName)
            If (ch < "0"c OrElse ch > "9"c) Then
                IncrementFileName = strFileName.Substring(0, maxFileName + 1) + "_1" + strExt

            ElseIf (ch < "9"c) Then
                IncrementFileName = strFileName.Substring(0, maxFileName) + CStr((Val(ch) + 1)) + strExt

            ElseIf maxFileName = 0 Then
                IncrementFileName = "10" + strExt

            Else
                Dim ch1 As Char = strFileName.Chars(maxFileName - 1)
                If (ch1 < "0"c OrElse ch1 > "9"c) Then
                    IncrementFileName = strFileName.Substring(0, maxFileName) + "10" + strExt

                ElseIf (ch1 < "9"c) Then
                    IncrementFileName = strFileName.Substring(0, maxFileName - 1) + CStr((Val(ch1) + 1)) + "0" + strExt
                Else
                    IncrementFileName = strFileName.Substring(0, maxFileName - 1) + "100" + strExt
                End If
            End If
        End Function

        ''' <summary>
        ''' Repeatedly opens the file for exclusive read and write and reads a byte as the readiness
        ''' test. The counter is raised before each try, so up to 11 attempts are made with 10
        ''' pauses of 500 ms, about five seconds, before False. A missing file, or one without write
        ''' access, also fails every attempt.
        ''' </summary>
        Public Shared Function WaitForFile(ByVal fileName As String) As Boolean

            Dim retries As Integer = 0

            While True

                retries += 1

                Try
                    ' Attempt to open the file exclusively. 
                    Using fs As New FileStream(
                                              fileName, FileMode.Open,
                                              FileAccess.ReadWrite, FileShare.None, 100)
                        fs.ReadByte()

                        ' If we got this far the file is ready 
                        Exit While
                    End Using
                Catch ex As Exception
                    If retries > 10 Then
                        Return False
                    End If

                    ' Wait for the lock to be released 
                    System.Threading.Thread.Sleep(500)
                End Try
            End While
            Return True
        End Function

        ''' <summary>
        ''' Default overload: a 4096-byte buffer, and the file is removed when the stream closes.
        ''' </summary>
        Public Shared Function GetSecureDeleteOnCloseTempFileStream(Optional ByVal bufferSize As Integer = 4096) As FileStream
            Return GetSecureDeleteOnCloseTempFileStream(bufferSize, FileOptions.DeleteOnClose)
        End Function

        Public Shared Function GetSecureDeleteOnCloseTempFileStream(ByVal bufferSize As Integer, ByVal options As FileOptions) As FileStream
            ' DeleteOnClose is OR-ed into whatever the caller passes, so this overload cannot turn
            ' it off.
            Return GetSecureTempFileStream(bufferSize, options Or FileOptions.DeleteOnClose)
        End Function

        ''' <summary>
        ''' Creates a uniquely named file in the temp folder with an access list granting only the
        ''' current user full control.
        ''' </summary>
        Public Shared Function GetSecureTempFileStream(Optional ByVal bufferSize As Integer = 4096, Optional ByVal options As FileOptions = FileOptions.None) As FileStream
            Dim tempPath As String = IO.Path.GetTempPath()

            If String.IsNullOrEmpty(tempPath) Then
                Throw New ArgumentNullException("path")
            End If

            If bufferSize <= 0 Then
                Throw New ArgumentNullException("bufferSize")
            End If

            ' reject unsupported option flags
            If (options And CType(603963391, FileOptions)) <> 0 Then
                Throw New ArgumentOutOfRangeException("options")
            End If

            Dim permission As New FileIOPermission(FileIOPermissionAccess.Write, tempPath)
            permission.Demand()

            Dim userOnly As SecurityIdentifier = WindowsIdentity.GetCurrent().User
            Dim security As New FileSecurity()
            ' SetAccessRuleProtection(True, False) drops inherited rules, so the single allow rule
            ' for the current user is the whole list.
            security.AddAccessRule(New FileSystemAccessRule(userOnly, FileSystemRights.FullControl, AccessControlType.Allow))
            security.SetAccessRuleProtection(True, False)
            security.SetOwner(userOnly)

            ' Up to three random names are tried; CreateNew throws IOException when a name is
            ' taken, and the third failure is rethrown.
            For attempt As Integer = 0 To 2
                Try
                    Dim stream As New FileStream(Path.Combine(tempPath, Path.GetRandomFileName()), FileMode.CreateNew, FileSystemRights.FullControl, FileShare.None, bufferSize, options, security)
                    ' The Temporary and NotContentIndexed attributes are added to the attributes
                    ' the file already has.
                    File.SetAttributes(stream.Name, File.GetAttributes(stream.Name) Or FileAttributes.NotContentIndexed Or FileAttributes.Temporary)
                    Return stream
                Catch ex As IOException
                    If attempt = 2 Then
                        Throw
                    End If
                End Try
            Next attempt
            Throw New IOException()
        End Function

        ''' <summary>
        ''' Convert the color code to RGB
        ''' </summary>
        ''' <param name="nColor">color code</param>
        ''' <param name="nRed">The red property value of the Color structure.</param>
        ''' <param name="nBlue">The blue property value of the Color structure.</param>
        ''' <param name="nGreen">The green property value of the Color structure.</param>
        ''' <returns>true if success, false otherwise</returns>
        ''' <remarks></remarks>
        Public Shared Function Convert_Color(ByVal nColor As Integer, ByRef nRed As Integer, ByRef nGreen As Integer, ByRef nBlue As Integer) As Boolean
            ' Maps palette codes 0 to 20 to fixed RGB triples. Any other code returns False and
            ' leaves the three ByRef outputs as they were.
            Select Case nColor

                Case 0
                    nRed = 0 : nGreen = 0 : nBlue = 0
                Case 1
                    nRed = 0 : nGreen = 0 : nBlue = 128
                Case 2
                    nRed = 0 : nGreen = 128 : nBlue = 0
                Case 3
                    nRed = 64 : nGreen = 128 : nBlue = 128
                Case 4
                    nRed = 128 : nGreen = 0 : nBlue = 0
                Case 5
                    nRed = 128 : nGreen = 0 : nBlue = 128
                Case 6
                    nRed = 128 : nGreen = 128 : nBlue = 0
                Case 7
                    nRed = 128 : nGreen = 128 : nBlue = 128
                Case 8
                    nRed = 0 : nGreen = 0 : nBlue = 255
                Case 9
                    nRed = 0 : nGreen = 255 : nBlue = 0
                Case 10
                    nRed = 128 : nGreen = 0 : nBlue = 255
                Case 11
                    nRed = 255 : nGreen = 0 : nBlue = 0
                Case 12
                    nRed = 255 : nGreen = 0 : nBlue = 255
                Case 13
                    nRed = 255 : nGreen = 255 : nBlue = 0
                Case 14
                    nRed = 0 : nGreen = 128 : nBlue = 255
                Case 15
                    nRed = 128 : nGreen = 128 : nBlue = 255
                Case 16
                    nRed = 0 : nGreen = 64 : nBlue = 0
                Case 17
                    nRed = 255 : nGreen = 128 : nBlue = 128
                Case 18
                    nRed = 255 : nGreen = 128 : nBlue = 0
                Case 19
                    nRed = 128 : nGreen = 128 : nBlue = 192
                Case 20
                    nRed = 255 : nGreen = 255 : nBlue = 255
                Case Else
                    Convert_Color = False : Exit Function
            End Select

            Convert_Color = True
        End Function

        ''' <summary>
        ''' Shared scratch buffer for CloneObject with an initial capacity of 81,920,000 bytes
        ''' (80000 * 1024); MemoryStream grows past that if needed.
        ''' </summary>
        Private Shared _cloneObjectMS As New MemoryStream(CInt(CLng(80000) * 1024))
        ''' <summary>
        ''' Deep copy by binary serialization and deserialization. The object graph must be
        ''' serializable. Nothing returns Nothing, and any failure shows a message box and returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function CloneObject(obj As Object) As Object

            If obj Is Nothing Then
                Return Nothing
            End If

            Try
                ' Monitor on the shared stream lets only one clone use the buffer at a time;
                ' Finally releases it.
                Monitor.Enter(_cloneObjectMS)
                ' serialize the current instance into serializeMS
                Dim serializer As New BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Clone))
                ' Writing restarts at offset 0 without truncating, so bytes from a larger earlier
                ' clone may lie beyond; Deserialize reads one graph from the start and does not
                ' reach them.
                _cloneObjectMS.Seek(0, SeekOrigin.Begin)
                serializer.Serialize(_cloneObjectMS, obj)

                ' move to the byte at position offset
                _cloneObjectMS.Seek(0, SeekOrigin.Begin)

                ' create an instance of a structure of the same type as the serialized instance and deserialize serializeMS into it
                CloneObject = serializer.Deserialize(_cloneObjectMS)

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "CloneObject", MessageBoxButtons.OK, MessageBoxIcon.Error)
                CloneObject = Nothing
            Finally
                Monitor.Exit(_cloneObjectMS)
            End Try
        End Function

        Public Shared Function YesorNo(ByVal blnBLN As Boolean) As String
            If blnBLN Then
                YesorNo = "Yes"
            Else
                YesorNo = "No"
            End If
        End Function

        ''' <summary>
        ''' Labels the running OS from Environment.OSVersion. An NT 5.x or 6.x minor number that is
        ''' not listed leaves its inner Select with no match and reaches the final Return "Unknown".
        ''' </summary>
        Public Shared Function GetOSVersion() As String
            Select Case Environment.OSVersion.Platform
                Case PlatformID.Win32S
                    Return "Win 3.1"
                Case PlatformID.Win32Windows
                    Select Case Environment.OSVersion.Version.Minor
                        Case 0
                            Return "Win95"
                        Case 10
                            Return "Win98"
                        Case 90
                            Return "WinME"
                        Case Else
                            Return "Unknown"
                    End Select
                Case PlatformID.Win32NT
                    Select Case Environment.OSVersion.Version.Major
                        Case 3
                            Return "NT 3.51"
                        Case 4
                            Return "NT 4.0"
                        Case 5
                            Select Case Environment.OSVersion.Version.Minor
                                Case 0
                                    Return "Win2000"
                                Case 1
                                    Return "WinXP"
                                Case 2
                                    Return "Win2003"
                            End Select
                        Case 6
                            Select Case Environment.OSVersion.Version.Minor
                                Case 0
                                    Return "WinVista"
                                Case 1
                                    Return "Win7"
                                Case 2
                                    Return "Win8"
                                Case 3
                                    Return "Win8.1"
                            End Select
                        Case 10
                            Return "Windows 10"
                        Case Else
                            Return "Unknown"
                    End Select
                Case PlatformID.WinCE
                    Return "Win CE"
                Case Else
                    Return "Unknown"
            End Select

            Return "Unknown"
        End Function

        ''' <summary>
        ''' Builds a multi-line report from WMI, the registry and MemoryStatus. The WMI query runs
        ''' twice, once for the name and once for the locale, and where several objects come back
        ''' the last one wins.
        ''' </summary>
        Public Shared Function GetOSInformation() As String
            Dim myQuery As New WqlObjectQuery("select * from win32_OperatingSystem")
            Dim mySearcher As New ManagementObjectSearcher(myQuery)
            Dim strTemp, strName, strLocale As String

            ' Default OS Name and Language, in case failed to retrieve from WMI.
            strName = "Unknown"
            strLocale = "Unknown"
            Dim OSLanguage As String = "Unknown"
            For Each myObject As ManagementObject In mySearcher.Get()
                strTemp = CStr(myObject("Name"))
                ' The WMI Name value is a caption followed by "|" and further parts; only the
                ' caption before the first "|" is kept.
                strName = Split(strTemp, "|")(0)
            Next

            Dim cpuSpeed As String
            For Each myObject As ManagementObject In mySearcher.Get()
                ' Get the OS Language
                strTemp = CStr(myObject("Locale"))
                ' Check to see if we got it within range
                Select Case strTemp
                    Case "0401", "0c01", "3401"
                        OSLanguage = "Arabic"
                    Case "0409"
                        OSLanguage = "English"
                    Case "0407"
                        OSLanguage = "German"
                    Case "040a"
                        OSLanguage = "Spanish"
                    Case "040c"
                        OSLanguage = "French"
                    Case "0416"
                        OSLanguage = "PortBraz"
                    Case "0419"
                        OSLanguage = "Russian"
                    Case "0410"
                        OSLanguage = "Italian"
                    Case "0415"
                        OSLanguage = "Polish"
                    Case "0804"
                        OSLanguage = "Chinese_PRC"
                    Case "0404"
                        OSLanguage = "Chinese_TaiWan"
                    Case "0c04"
                        OSLanguage = "Chinese_HK"
                    Case "0413"
                        OSLanguage = "Dutch"
                    Case "0408"
                        OSLanguage = "Greek"
                    Case "0411"
                        OSLanguage = "Japanese"
                End Select
            Next

            ' Get CPU Speed

            Dim reg As Microsoft.Win32.RegistryKey =
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey("HARDWARE\DESCRIPTION\SYSTEM\CentralProcessor\0")
            ' Processor 0's "~Mhz" value is used for the speed, and its Identifier text containing
            ' "x86" gives the 32-bit label. No Try surrounds this, so a missing key or value
            ' throws to the caller.
            cpuSpeed = reg.GetValue("~Mhz").ToString()
            If reg.GetValue("Identifier").ToString().Contains("x86") Then
                strName &= " (32-bit)"
            Else
                strName &= " (64-bit)"
            End If
            reg.Close()

            ' Each MemoryStatus figure is divided by 1024 and then by 1000 before printing with
            ' the MB label, so 8,192,000 prints as 8.
            GetOSInformation = "Operating System is " & strName & Environment.NewLine &
                "OS Language is " & OSLanguage & Environment.NewLine &
                "CPU speed is " & cpuSpeed & " Mhz" & Environment.NewLine &
                "Total Physical Memory is " & (CInt((CDbl(MemoryStatus.TotalPhysical) / CDbl(1024)) / CDbl(1000))).ToString & " MB" & Environment.NewLine &
                "Available Physical Memory is " & (CInt((CDbl(MemoryStatus.AvaliablePhysical) / CDbl(1024)) / CDbl(1000))).ToString & " MB" & Environment.NewLine &
                "Total Virtual Memory is " & (CInt((CDbl(MemoryStatus.TotalVirtual) / CDbl(1024)) / CDbl(1000))).ToString & " MB"

        End Function

        Public Shared Sub EnableTLS1p2ForLegacySystems()
            ' Runs only on NT-family systems that report a major version below 10. The setting is
            ' process-wide and replaces the protocol set already in use instead of adding to it.
            If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major < 10 Then
                Net.ServicePointManager.SecurityProtocol = CType(&HC00, Net.SecurityProtocolType)
            End If
        End Sub

        Public Shared Function ValidMinMax(ByVal min As Double, ByVal max As Double) As String
            ' Passes min as the middle value, so only the min > max test can fire.
            Return ValidMinMidMax(min, min, max)
        End Function

        ''' <summary>
        ''' Returns "" when the values are in order, or the first failed rule as a message. Tests
        ''' run in order: min 5, mid 3, max 10 gives "Minimum value cannot be greater than 3!". The
        ''' numbers are inserted with current-culture formatting.
        ''' </summary>
        Public Shared Function ValidMinMidMax(ByVal min As Double, ByVal mid As Double, ByVal max As Double) As String
            If min > mid Then
                Return "Minimum value cannot be greater than " & mid & "!"
            ElseIf min > max Then
                Return "Minimum value cannot be greater than " & max & "!"
            ElseIf max < mid Then
                Return "Maximum value cannot be less than " & mid & "!"
            End If

            Return ""
        End Function

        Public Shared Function ValidSingle(ByVal num As Single) As Boolean

            ' False for NaN and for either infinity; every finite value, including zero, is
            ' accepted.
            If Single.IsNaN(num) OrElse Single.IsInfinity(num) Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Picks decimal places from the span: a span of 0.5 gives 3, a span of 25 gives 1, and any
        ''' span of 0.001 or less, including zero and negative spans, gives 5. A NaN span fails
        ''' every test and returns the default 0.
        ''' </summary>
        Public Shared Function GetDecimalNumbers(ByVal minVal As Double, ByVal maxVal As Double) As Integer

            Dim delta As Double = maxVal - minVal

            If (delta <= 0.001) Then
                GetDecimalNumbers = 5 ' 0.00001 
            ElseIf (delta > 0.001 And delta <= 0.01) Then
                GetDecimalNumbers = 5
            ElseIf (delta > 0.01 And delta <= 0.1) Then
                GetDecimalNumbers = 4
            ElseIf (delta > 0.1 And delta <= 1) Then
                GetDecimalNumbers = 3
            ElseIf (delta > 1 And delta <= 10) Then
                GetDecimalNumbers = 2
            ElseIf (delta > 10 And delta <= 50) Then
                GetDecimalNumbers = 1
            ElseIf (delta > 50 And delta <= 100) Then
                GetDecimalNumbers = 0
            ElseIf (delta > 100 And delta <= 200) Then
                GetDecimalNumbers = 0
            ElseIf (delta > 200 And delta <= 400) Then
                GetDecimalNumbers = 0
            ElseIf (delta > 400 And delta <= 800) Then
                GetDecimalNumbers = 0
            ElseIf (delta > 800 And delta <= 1000) Then
                GetDecimalNumbers = 0
            ElseIf (delta > 1000 And delta <= 2147483647) Then
                GetDecimalNumbers = 0
            ElseIf (delta > 2147483647) Then
                GetDecimalNumbers = 0
            End If
        End Function

        ''' <summary>
        ''' Formats a value with a step chosen from the span. Up to 0.1 the value is scaled, rounded
        ''' with CInt and scaled back; spans of 1 to 10 format to one decimal; wider spans snap to
        ''' multiples of 5, 10, 20, 40, 50, 100 or 1000. For a span of 30, the value 37 gives
        ''' CInt(37 / 5) * 5 = 35. A NaN span leaves strVal as it was.
        ''' </summary>
        Public Shared Sub RoundCoords(ByVal minVal As Double, ByVal maxVal As Double, ByVal sngVal As Double, ByRef strVal As String)

            Dim delta As Double = maxVal - minVal


            ' now determine how many decimal places to round to
            If (delta <= 0.001) Then
                strVal = String.Format("{0:0.#####}", (CInt(sngVal * 100000)) / 100000.0F) 'round to 5 decimal places
            ElseIf (delta > 0.001 And delta <= 0.01) Then
                strVal = String.Format("{0:0.####}", (CInt(sngVal * 10000)) / 10000.0F) 'round to 4 decimal places
            ElseIf (delta > 0.01 And delta <= 0.1) Then
                strVal = String.Format("{0:0.###}", (CInt(sngVal * 1000)) / 1000.0F) 'round to 3 decimal places
            ElseIf (delta > 0.1 And delta <= 1) Then
                strVal = String.Format("{0:0.##}", (CInt(sngVal * 100)) / 100.0F) 'round to 2 decimal places
            ElseIf (delta > 1 And delta <= 10) Then
                strVal = String.Format("{0:0.#}", sngVal)  'round to 1 decimal place
            ElseIf (delta > 10 And delta <= 50) Then
                ' CInt rounds half to even, so 12.5 first becomes 12 and then snaps to 10. Values
                ' whose scaled form leaves the Int32 range throw OverflowException.
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 5)) * 5)
            ElseIf (delta > 50 And delta <= 100) Then
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 10) * 10))
            ElseIf (delta > 100 And delta <= 200) Then
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 20)) * 20)
            ElseIf (delta > 200 And delta <= 400) Then
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 40)) * 40)
            ElseIf (delta > 400 And delta <= 800) Then
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 50)) * 50)
            ElseIf (delta > 800 And delta <= 1000) Then
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 100)) * 100)
            ElseIf (delta > 1000 And delta <= 2147483647) Then
                strVal = String.Format("{0:0}", (CInt(CInt(sngVal) / 1000)) * 1000)
            ElseIf (delta > 2147483647) Then
                strVal = String.Format("{0:0}", CInt(sngVal / 10000000) * 10000000)
            End If
        End Sub

        ''' <summary>
        ''' Rounds min and max with the same bands as RoundCoords and then moves each end one
        ''' major-grid step inward if rounding put it outside the data. majorGrid must be positive;
        ''' zero turns the step into an infinity or NaN.
        ''' </summary>
        Public Shared Sub RoundCoords_min_max(ByVal minVal As Double, ByVal maxVal As Double, ByVal majorGrid As Integer, ByRef rMin As Double, ByRef rMax As Double)

            Dim delta As Double = maxVal - minVal

            ' now determine round min and max for scale to make scale clean
            If (delta <= 0.001) Then

                rMin = (CInt(minVal * 100000)) / 100000.0F 'round to 5 decimal places 
                rMax = (CInt(maxVal * 100000)) / 100000.0F

            ElseIf (delta > 0.001 And delta <= 0.01) Then

                rMin = (CInt(minVal * 10000)) / 10000.0F 'round to 4 decimal places 
                rMax = (CInt(maxVal * 10000)) / 10000.0F

            ElseIf (delta > 0.01 And delta <= 0.1) Then

                rMin = (CInt(minVal * 1000)) / 1000.0F 'round to 3 decimal places
                rMax = (CInt(maxVal * 1000)) / 1000.0F

            ElseIf (delta > 0.1 And delta <= 1) Then

                rMin = (CInt(minVal * 100)) / 100.0F 'round to 2 decimal places
                rMax = (CInt(maxVal * 100)) / 100.0F

            ElseIf (delta > 1 And delta <= 10) Then

                ' The round trip through a formatted string and CSng uses the current culture both
                ' ways, so the separator matches.
                rMin = CSng(String.Format("{0:0.#}", minVal)) 'round to 1 decimal places
                rMax = CSng(String.Format("{0:0.#}", maxVal))

            ElseIf (delta > 10 And delta <= 50) Then

                rMin = (CInt((CInt(minVal) / 5)) * 5)
                rMax = (CInt((CInt(maxVal) / 5)) * 5)

            ElseIf (delta > 50 And delta <= 100) Then

                rMin = (CInt((CInt(minVal) / 10)) * 10)
                rMax = (CInt((CInt(maxVal) / 10)) * 10)

            ElseIf (delta > 100 And delta <= 200) Then

                rMin = (CInt((CInt(minVal) / 20)) * 20)
                rMax = (CInt((CInt(maxVal) / 20)) * 20)

            ElseIf (delta > 200 And delta <= 400) Then

                rMin = (CInt((CInt(minVal) / 40)) * 40)
                rMax = (CInt((CInt(maxVal) / 40)) * 40)

            ElseIf (delta > 400 And delta <= 800) Then

                rMin = (CInt((CInt(minVal) / 50)) * 50)
                rMax = (CInt((CInt(maxVal) / 50)) * 50)

            ElseIf (delta > 800 And delta <= 1000) Then

                rMin = (CInt((CInt(minVal) / 100)) * 100)
                rMax = (CInt((CInt(maxVal) / 100)) * 100)

            ElseIf (delta > 1000 And delta <= 2147483647) Then

                rMin = (CInt((CInt(minVal) / 1000)) * 1000)
                rMax = (CInt((CInt(maxVal) / 1000)) * 1000)

            ElseIf (delta > 2147483647) Then

                rMin = CInt(minVal / 10000000) * 10000000
                rMax = CInt(maxVal / 10000000) * 10000000

            End If

            ' Example: min 3, max 97 (span 94, step 10) rounds to 0 and 100. With majorGrid 5 the
            ' step is 20, so 0 < 3 moves rMin to 20 and 100 > 97 moves rMax to 80.
            delta = (rMax - rMin) / majorGrid

            If rMin < minVal Then
                rMin = rMin + delta
            End If

            If rMax > maxVal Then
                rMax = rMax - delta
            End If
        End Sub

        ''' <summary>
        ''' Chooses the number of optional decimals from the contour interval, one more for each
        ''' tenfold drop. Interval 0.5 and value 3.14159 give "3.142".
        ''' </summary>
        Public Shared Function FormatContourData(ByVal value As Double, ByVal delta As Double) As String

            If (delta >= 10) Then
                FormatContourData = String.Format("{0:0.#}", (value))
            ElseIf (delta >= 1 And delta < 10) Then
                FormatContourData = String.Format("{0:0.##}", (value))
            ElseIf (delta >= 0.1 And delta < 1) Then
                FormatContourData = String.Format("{0:0.###}", (value))
            ElseIf (delta >= 0.01 And delta < 0.1) Then
                FormatContourData = String.Format("{0:0.####}", (value))
            ElseIf (delta >= 0.001 And delta < 0.01) Then
                FormatContourData = String.Format("{0:0.#####}", (value))
            ElseIf (delta >= 0.0001 And delta < 0.001) Then
                FormatContourData = String.Format("{0:0.######}", (value))
            ElseIf (delta >= 0.00001 And delta < 0.0001) Then
                FormatContourData = String.Format("{0:0.#######}", (value))
            Else
                ' A step that is zero, negative, NaN or below 0.00001 falls to four
                ' significant digits, so 12345.6 shows "1.235E+04".
                FormatContourData = String.Format("{0:G4}", (value))
            End If

        End Function

        ''' <summary>
        ''' Single overload with the same bands. The Single values are compared against Double
        ''' literals, so a value like 0.1F that sits just above 0.1 is placed by its widened value.
        ''' </summary>
        Public Shared Function FormatContourData(ByVal value As Single, ByVal delta As Single) As String

            If (delta >= 10) Then
                FormatContourData = String.Format("{0:0.#}", (value))
            ElseIf (delta >= 1 And delta < 10) Then
                FormatContourData = String.Format("{0:0.##}", (value))
            ElseIf (delta >= 0.1 And delta < 1) Then
                FormatContourData = String.Format("{0:0.###}", (value))
            ElseIf (delta >= 0.01 And delta < 0.1) Then
                FormatContourData = String.Format("{0:0.####}", (value))
            ElseIf (delta >= 0.001 And delta < 0.01) Then
                FormatContourData = String.Format("{0:0.#####}", (value))
            ElseIf (delta >= 0.0001 And delta < 0.001) Then
                FormatContourData = String.Format("{0:0.######}", (value))
            ElseIf (delta >= 0.00001 And delta < 0.0001) Then
                FormatContourData = String.Format("{0:0.#######}", (value))

            Else
                ' This overload follows the same bands as the Double version.
                FormatContourData = String.Format("{0:G4}", (value))
            End If

        End Function

        ''' <summary>
        ''' Keeps the default text when it is four characters or fewer, or five with no "." (12.5
        ''' stays "12.5", 12345 stays "12345"). Otherwise six significant digits are used, so
        ''' 1.234567 gives "1.23457". The tests run on current-culture text, so a comma decimal
        ''' separator never matches the "." test.
        ''' </summary>
        Public Shared Function FormatLoadData(ByVal sngVal As Double) As String

            If sngVal.ToString().Length <= 4 Then
                Return sngVal.ToString()
            ElseIf Not sngVal.ToString().Contains(".") AndAlso sngVal.ToString().Length <= 5 Then
                Return sngVal.ToString()
            End If

            Return String.Format("{0:G6}", (sngVal))

        End Function

        'Return the value of myObject if it is a 1d array whose elements are Byte, Integer, Single, Double, ArrayList
        Private Shared _myStringBuilder As New Text.StringBuilder(1000)
        ''' <summary>
        ''' Accepts only these exact runtime types: Byte(), Int32(), Single(), Double() and
        ''' ArrayList. Any other object leaves arrayLength at -1 and returns "". Each element is
        ''' followed by the separator, trailing one included, so a rounded Double array {1.23456, 2}
        ''' gives "1.235 2 ". The shared builder is cleared at the start of each call, and the
        ''' returned string is a copy taken at the end.
        ''' </summary>
        Public Shared Function Array1DToString(theObject As Object, Optional round As Boolean = False, Optional separator As String = " ") As String
            If theObject Is Nothing Then
                Return Nothing
            End If

            Dim myByteArray As Byte() = Nothing
            Dim myIntArray As Int32() = Nothing
            Dim mySngArray As Single() = Nothing
            Dim myDblArray As Double() = Nothing
            Dim myArrayList As ArrayList = Nothing
            Dim arrayLength As Int32 = -1

            If (theObject.GetType() Is GetType(Byte())) Then
                myByteArray = CType(theObject, Byte())
                arrayLength = myByteArray.GetUpperBound(0)
            ElseIf (theObject.GetType() Is GetType(Int32())) Then
                myIntArray = CType(theObject, Int32())
                arrayLength = myIntArray.GetUpperBound(0)
            ElseIf (theObject.GetType() Is GetType(Single())) Then
                mySngArray = CType(theObject, Single())
                arrayLength = mySngArray.GetUpperBound(0)
            ElseIf (theObject.GetType() Is GetType(Double())) Then
                myDblArray = CType(theObject, Double())
                arrayLength = myDblArray.GetUpperBound(0)
            ElseIf (theObject.GetType() Is GetType(ArrayList)) Then
                myArrayList = CType(theObject, ArrayList)
                arrayLength = myArrayList.Count - 1
            End If

            _myStringBuilder.Remove(0, _myStringBuilder.Length)
            Try
                For i As Integer = 0 To arrayLength ' Do not use for-each
                    If (myByteArray IsNot Nothing) Then
                        _myStringBuilder.Append(myByteArray(i))
                    ElseIf (myIntArray IsNot Nothing) Then
                        _myStringBuilder.Append(myIntArray(i))
                    ElseIf (mySngArray IsNot Nothing) Then
                        ' round only affects Single and Double arrays, giving three decimals with
                        ' Math.Round's default half-to-even rule.
                        If (round) Then
                            _myStringBuilder.Append(Math.Round(CDbl(mySngArray(i)), 3))
                        Else
                            _myStringBuilder.Append(mySngArray(i).ToString())
                        End If
                    ElseIf (myDblArray IsNot Nothing) Then
                        If (round) Then
                            _myStringBuilder.Append(Math.Round(myDblArray(i), 3))
                        Else
                            _myStringBuilder.Append(myDblArray(i).ToString())
                        End If
                    ElseIf (myArrayList IsNot Nothing) Then
                        _myStringBuilder.Append(myArrayList(i))
                    End If

                    ' After elements 100, 200 and so on a line break is added before that
                    ' element's separator, so the next line starts with the separator.
                    If i > 0 AndAlso i Mod 100 = 0 Then
                        _myStringBuilder.Append(Environment.NewLine)
                    End If

                    _myStringBuilder.Append(separator)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("ArrayToString"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return _myStringBuilder.ToString()
        End Function

        ''' <summary>
        ''' Trims spaces from both ends (VB Trim removes spaces only) and splits on one character
        ''' without dropping empty parts: "a  b" gives {"a", "", "b"}, and "   " gives a list
        ''' holding one empty string. Nothing or "" returns Nothing, not an empty list.
        ''' </summary>
        Public Shared Function StringToList1D_String(theString As String, Optional separater As Char = " "c) As List(Of String)

            If (theString Is Nothing) OrElse (theString = "") Then
                Return Nothing
            End If

            Try

                Dim theArray As String() = Strings.Trim(theString).Split(separater)
                Dim N As Integer = theArray.Length - 1
                Dim myList As New List(Of String)

                For i As Integer = 0 To N
                    myList.Add(theArray(i))
                Next
                Return myList
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("StringToArray"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return Nothing

        End Function

        ''' <summary>
        ''' Input is in minutes and the output uses h, m and s parts with a trailing space. 125.5
        ''' gives hours 2 (the rounded 126 divided by 60), minutes 5 and seconds 30, so "2h 5m 30s
        ''' ". 0.25 gives "15s ", 0.001 gives "&lt; 1s", 0 gives "0s", and a negative input gives
        ''' "".
        ''' </summary>
        Public Shared Function FormatTime(ByVal theTimeInMinutes As Double) As String
            If theTimeInMinutes < 0 Then Return ""

            Try
                Dim theHours As Integer = CInt(Math.Round(theTimeInMinutes) \ 60)
                Dim theMinutes As Integer = CInt(Fix(theTimeInMinutes - (theHours * 60)))
                Dim theSeconds As Integer = CInt(Math.Round((theTimeInMinutes - (theHours * 60) - theMinutes) * 60))
                Dim strTime As String = ""

                If theHours <> 0 Then strTime = theHours.ToString & "h "
                If theMinutes <> 0 Then strTime = strTime & theMinutes.ToString & "m "
                If theSeconds <> 0 Then strTime = strTime & theSeconds.ToString & "s "
                If theTimeInMinutes > 0 AndAlso strTime = "" Then strTime = "< 1s"
                If theTimeInMinutes = 0 AndAlso strTime = "" Then strTime = "0s"
                Return strTime
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Input is in seconds. 3725 gives 1 hour, CInt(62.08 - 60) = 2 minutes and 3725 - 3600 -
        ''' 120 = 5 seconds, so "1h 2m 5s ". CInt rounds half to even, so 1800 seconds gives 0 hours
        ''' and "30m ".
        ''' </summary>
        Public Shared Function FormatTime_Fehm(ByVal theTime As Double) As String

            Dim theHours As Integer = CInt(Math.Round(theTime) / 3600)
            Dim theMinutes As Integer = CInt((theTime / 60) - (theHours * 60))
            Dim theSeconds As Integer = CInt(theTime - (theHours * 3600) - (theMinutes * 60))
            Dim strTime As String = ""

            If theHours <> 0 Then strTime = theHours.ToString & "h "
            If theMinutes <> 0 Then strTime = strTime & theMinutes.ToString & "m "
            If theSeconds <> 0 Then strTime = strTime & theSeconds.ToString & "s "
            If theTime > 0 AndAlso strTime = "" Then strTime = "< 1s"
            If theTime = 0 AndAlso strTime = "" Then strTime = "0s"
            Return strTime
        End Function

        ''' <summary>
        ''' An end before the start is clamped, giving a zero span. The span is rebuilt from whole
        ''' days, hours, minutes and seconds to drop fractions, then printed in the short general
        ''' format: 1 day 2 h 3 min 4.7 s gives "1:2:03:04".
        ''' </summary>
        Public Shared Function FormatTime_Slope(startDate As Date, endDate As Date) As String
            If endDate.CompareTo(startDate) < 0 Then endDate = startDate

            Dim span As TimeSpan = endDate.Subtract(startDate)

            Dim theTimeSpan As New TimeSpan(span.Days, span.Hours, span.Minutes, span.Seconds)
            Return theTimeSpan.ToString("g")
        End Function

        ' Check the Log file to see if a Run has finished
        Public Shared Function Check_FlexPDECompletion(objSYMENIAModel As Model.LanroRenModel, blnRunTimeUpdate As Boolean) As Boolean
            ' Returns True when the log shows a finished run not yet recorded, and False
            ' otherwise, including on any exception. The log is copied and the copy is read, so
            ' this method holds no handle on the live file; Finally closes the reader and deletes
            ' the copy.
            Dim ds As SYMENIAFrontEndModelSource = objSYMENIAModel.svFEModelDataSource
            Dim asw As StreamReader = Nothing
            Dim strPath As String = ""
            Dim strFileName As String
            Dim strTempFileName As String = ""
            Dim strOneLine As String
            Dim strLogVersion As String = ""
            Dim EndTime As DateTime = DateTime.MinValue

            Try
                Dim LogExtension As String = objSYMENIAModel.SolverLOGextension(Nothing, Nothing)

                strPath = ds.GlobalModelSettings.Get_InputFolderPath()
                strFileName = ds.ModelID & LogExtension
                ' Folder and file name are joined by plain concatenation, so Get_InputFolderPath
                ' must end with a separator.
                If File.Exists(strPath & strFileName) Then
                    strTempFileName = ds.ModelID & "TEMP" & LogExtension
                    File.Copy(strPath & strFileName, (strPath & strTempFileName), True)

                    If (New FileInfo(strPath & strTempFileName).Exists = True) Then
                        Dim fs As New System.IO.FileStream(strPath & strTempFileName, FileMode.Open, System.IO.FileAccess.Read)
                        asw = New StreamReader(fs)
                        Do Until asw.Peek() = -1
                            strOneLine = Strings.Trim(asw.ReadLine())
                            ' Version lines are recorded in strLogVersion and excluded from the
                            ' START and DONE tests.
                            If Not IsFlexPDELogVersionLine(strOneLine, strLogVersion) Then ' record the version of PDE compiler
                                If IsFlexPDELogSTARTLine(strOneLine) Then
                                    ' record the date for this run.
                                    EndTime = Parse_FlexPDELogDate(strOneLine)
                                    ' A START date equal to the DateExecuted already stored means
                                    ' the log describes the run on record, so there is nothing new
                                    ' and the method returns False.
                                    If Not IsNothing(ds.DateExecuted) AndAlso Date.Compare(ds.DateExecuted, EndTime) = 0 Then
                                        asw.Close()
                                        Return False
                                    Else
                                        Continue Do
                                    End If
                                ElseIf IsFlexPDELogDONELine(strOneLine) Then
                                    ' If a previous run was done and we hit another DONE before hitting the start line for this run,
                                    ' Then this previous run crashed out without a DONE. Exit out, deciding the project does not match.
                                    If blnRunTimeUpdate Then
                                        ' With blnRunTimeUpdate set, the run time, both execution
                                        ' dates and the log version are copied into the data
                                        ' source; the method returns True at the first DONE line
                                        ' either way.
                                        ds.FlexPDETotalRunTime = Parse_FlexPDERuntimeLine(strOneLine)
                                        ds.DateExecuted = EndTime
                                        ds.FlexPDEDateExecuted = EndTime
                                        ds.FlexPDELogVersion = strLogVersion
                                        ds.FlexPDEVersion = GetFlexPDEVersionString()
                                    End If
                                    asw.Close()
                                    Return True
                                End If
                            End If
                        Loop

                    End If
                End If
            Catch ex As Exception
                ' exit when not found
            Finally
                If Not (asw Is Nothing) Then asw.Close()
                If strTempFileName <> "" AndAlso File.Exists(strPath & strTempFileName) Then
                    File.Delete(strPath & strTempFileName)
                End If
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Case-insensitive search; strLogVersion is written only when the line matches.
        ''' </summary>
        Public Shared Function IsFlexPDELogVersionLine(ByVal strOneLine As String, ByRef strLogVersion As String) As Boolean
            If strOneLine.ToLower.Contains("flexpde version") Then
                strLogVersion = strOneLine
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Case-insensitive test on the start of the already trimmed line.
        ''' </summary>
        Public Shared Function IsFlexPDELogSTARTLine(ByVal strOneLine As String) As Boolean
            If strOneLine.ToUpper.StartsWith("START") Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Takes the text after the last ".pde": LastIndexOf is zero-based and Mid one-based, so
        ''' the +5 lands on the first character after the extension. It tries the current culture
        ''' first and then the exact invariant pattern HH:mm:ss M/d/yy. If both fail,
        ''' DateTime.MinValue is returned.
        ''' </summary>
        Public Shared Function Parse_FlexPDELogDate(ByVal strOneLine As String) As DateTime
            Dim d As DateTime = DateTime.MinValue
            If strOneLine.ToUpper.Contains("START") Then
                Dim strDate As String = Strings.Trim(Strings.Mid(strOneLine, strOneLine.LastIndexOf(".pde") + 5))
                If Not DateTime.TryParse(strDate, d) Then
                    DateTime.TryParseExact(strDate, "HH:mm:ss M/d/yy", CultureInfo.InvariantCulture, DateTimeStyles.None, d)
                End If
            End If
            Return d
        End Function

        Public Shared Function IsFlexPDELogDONELine(ByVal strOneLine As String) As Boolean
            If strOneLine.Contains("--DONE--") Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Takes the text from index 1 up to two characters before the marker. "(3:25) --DONE--"
        ''' has the marker at 7, so Substring(1, 4) is "3:25", which gives 3.42 minutes. Lines
        ''' without a colon in that part return -1.
        ''' </summary>
        Public Shared Function Parse_FlexPDERuntimeLine(ByVal strOneLine As String) As Double
            If strOneLine.Contains("--DONE--") Then
                Dim runTimeIndex As Integer = strOneLine.IndexOf("--DONE--")
                If runTimeIndex > 3 Then
                    Dim theTime As String = Strings.Trim(strOneLine.Substring(1, runTimeIndex - 3))
                    If theTime <> "" AndAlso theTime.Contains(":") Then Return Parse_FlexPDERuntime(theTime)
                End If
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Returns minutes. With one colon the part before it is minutes and the two characters
        ''' after it are seconds, so "3:25" gives 3 + round(25 / 60, 2) = 3.42. With two colons
        ''' fixed positions hh:mm:ss are read, so "01:02:30" gives 62.5. Non-numeric parts, or fewer
        ''' than two characters after the colon, throw.
        ''' </summary>
        Public Shared Function Parse_FlexPDERuntime(ByVal strTime As String) As Double
            ' Look for the last ":" to see which part is for minutes
            If strTime.IndexOf(":") = strTime.LastIndexOf(":") Then
                ' only one ":". It means only minutes and seconds.
                ' CSng to accommodate sessions of > 24 sec that are not in the result file.
                Return CSng(strTime.Substring(0, strTime.LastIndexOf(":"))) + Math.Round(CSng(strTime.Substring(strTime.LastIndexOf(":") + 1, 2)) / 60, 2)
            Else
                ' two ":". It means hours minutes and seconds
                Return CSng(strTime.Substring(0, 2)) * 60 + CSng(strTime.Substring(3, 2)) + Math.Round(CSng(strTime.Substring(6, 2)) / 60, 2)
            End If

        End Function

        ' parse the model from the PDE file: "file.pde" from "C:\...Project\Steadystate\file.pde"
        Public Shared Function Parse_FlexPDEModel(ByVal strOneline As String) As String

            ' Returns the file name without the ".pde" extension: for "C:\a\file.pde" the slash is
            ' at 4 and the extension at 9, so Mid(s, 6, 4) is "file".
            Dim indexOfFirstSlash As Integer = strOneline.LastIndexOf("\")
            Dim indexOfExt As Integer = strOneline.LastIndexOf(".pde")

            Parse_FlexPDEModel = Mid(strOneline, indexOfFirstSlash + 2, indexOfExt - indexOfFirstSlash - 1)
        End Function

        ' parse the project from the directory: "Project" from "C:\...Project\Physical Model\Steadystate\file.pde"
        Public Shared Function Parse_FlexPDEProject(ByVal strOneline As String) As String
            ' The model name must also appear in the folder part of the path, or LastIndexOf
            ' returns -1 and Remove throws. For "C:\X\Project\Transient\file\file.pde": the folder
            ' part is cut at the "file" folder, leaving "C:\X\Project\Transient\". The known mode
            ' folder "\transient\" is removed down to "C:\X\Project\", and the last segment gives
            ' "Project". The search is case-sensitive.
            Dim modelName As String = Parse_FlexPDEModel(strOneline)
            Dim indexOfFirstSlash As Integer = strOneline.LastIndexOf("\")
            Dim name As String = strOneline.Remove(indexOfFirstSlash + 1) ' remove the file name to get the path
            Dim indexOfModelName As Integer = name.LastIndexOf(modelName)
            name = name.Remove(indexOfModelName) ' remove the model name and the extension (trailing backslash also).
            ' Each Remove keeps the suffix's leading backslash; the Remove after the list strips
            ' that one character before the last segment is taken.
            If name.ToLower.EndsWith("\steadystate\") Then name = name.Remove(name.Length - "\steadystate\".Length + 1)
            If name.ToLower.EndsWith("\transient\") Then name = name.Remove(name.Length - "\transient\".Length + 1)
            If name.ToLower.EndsWith("\1d_vertical\") Then name = name.Remove(name.Length - "\1d_vertical\".Length + 1)
            If name.ToLower.EndsWith("\1d_horizontal\") Then name = name.Remove(name.Length - "\1d_horizontal\".Length + 1)
            If name.ToLower.EndsWith("\2d\") Then name = name.Remove(name.Length - "\2d\".Length + 1)
            If name.ToLower.EndsWith("\axisymmetric\") Then name = name.Remove(name.Length - "\axisymmetric\".Length + 1)
            If name.ToLower.EndsWith("\plan\") Then name = name.Remove(name.Length - "\plan\".Length + 1)
            If name.ToLower.EndsWith("\3d\") Then name = name.Remove(name.Length - "\3d\".Length + 1)
            name = name.Remove(name.Length - 1)
            indexOfFirstSlash = name.LastIndexOf("\")
            name = Mid(name, indexOfFirstSlash + 2)
            Return name

        End Function

        ' Check the model.out file in the output folder to see if a Run has finished
        Public Shared Function Check_FEHMCompletion(svDataSource As SYMENIAFrontEndModelSource, blnRunTimeUpdate As Boolean) As Boolean
            ' Reads ModelID.out in the output folder through a temporary copy. Unlike the other
            ' checkers it reads to the end of the file and returns True whenever the copy could be
            ' read and no START date matched the recorded FEHMDateExecuted, whether or not a DONE
            ' line was seen.
            Dim asw As StreamReader = Nothing
            Dim fs As System.IO.FileStream
            Dim strPath As String = "", strFileName As String = "" ' erasing compiler warning " in class library
            Dim strTempFileName As String = "", strOneLine As String = "" ' erasing compiler warning " in class library
            Dim EndTime As DateTime = DateTime.MinValue

            Try

                strPath = svDataSource.GlobalModelSettings.Get_OutputFolderPath()
                strFileName = svDataSource.ModelID & ".out"
                If IO.File.Exists(strPath & strFileName) Then
                    strTempFileName = svDataSource.ModelID & "TEMP.out"
                    File.Copy(strPath & strFileName, (strPath & strTempFileName), True)
                    If (New FileInfo(strPath & strTempFileName).Exists = True) Then
                        fs = New System.IO.FileStream(strPath & strTempFileName, FileMode.Open, System.IO.FileAccess.Read)
                        asw = New StreamReader(fs)
                        Do Until asw.Peek() = -1
                            strOneLine = Strings.Trim(asw.ReadLine)
                            ' The success flag is only ever set to True here and is never cleared
                            ' by this method.
                            If IsFEHMSuccessfullyFinished(strOneLine) Then
                                svDataSource.IsFEHMSuccessfullyFinished = True
                            End If
                            If IsFEHMOutputSTARTLine(strOneLine) Then
                                EndTime = Parse_FEHMOutputDate(strOneLine)
                                If Not IsNothing(svDataSource.FEHMDateExecuted) AndAlso Date.Compare(svDataSource.FEHMDateExecuted, EndTime) = 0 Then
                                    asw.Close()
                                    Return False
                                End If
                            End If
                            If IsFEHMOutputDONELine(strOneLine) Then
                                If blnRunTimeUpdate Then
                                    ' Each DONE line overwrites the run time and dates, so with
                                    ' several runs in the file the last one wins.
                                    svDataSource.FEHMTotalRunTime = Parse_FEHMRuntimeLine(strOneLine)
                                    svDataSource.DateExecuted = EndTime
                                    svDataSource.FEHMDateExecuted = EndTime
                                End If
                            End If
                        Loop
                        asw.Close()
                        Return True
                    End If
                End If
            Catch ex As Exception
                ' exit when not found
            Finally
                If Not (asw Is Nothing) Then asw.Close()
                If strTempFileName <> "" AndAlso File.Exists(strPath & strTempFileName) Then
                    File.Delete(strPath & strTempFileName)
                End If
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Needs at least eight characters; an exact seven-character match fails the Length &gt; 7
        ''' test. Comparison is on the upper-cased start of the line.
        ''' </summary>
        Public Shared Function IsFEHMOutputSTARTLine(ByVal strOneLine As String) As Boolean

            ' Example version line: " FEHM V3.2 Compiled 2/17/16"
            ' Sometimes next line contains the path of the model.
            If strOneLine.Length > 7 AndAlso strOneLine.ToUpper.Substring(0, 7) = "FEHM V3" Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Case-sensitive substring test for the marker text.
        ''' </summary>
        Public Shared Function IsFEHMOutputDONELine(ByVal strOneLine As String) As Boolean

            ' If strOneline contains the runtime line, then the format is like this:
            ' total simulation time(seconds) = 6.000000e+00, total code time(timesteps) = 160. 
            If strOneLine.Contains("total code time(timesteps) =") Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Exact, case-sensitive match of the banner text, including its inner runs of spaces.
        ''' </summary>
        Public Shared Function IsFEHMSuccessfullyFinished(ByVal strOneLine As String) As Boolean

            If strOneLine.Contains("****   Finite Element Heat and Mass Transfer in porous media ****") Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Collapses each run of whitespace (other than line feeds) or periods into one space,
        ''' splits on spaces, and joins the last two tokens as date and time with four spaces
        ''' between them. At least four tokens are needed; otherwise the empty date string fails to
        ''' parse and DateTime.MinValue is returned. Periods also become spaces, so a dotted date
        ''' splits into separate tokens.
        ''' </summary>
        Public Shared Function Parse_FEHMOutputDate(ByVal strOneLine As String) As DateTime
            Dim result As DateTime = DateTime.MinValue
            If strOneLine.Length > 7 AndAlso strOneLine.ToUpper.Substring(0, 7) = "FEHM V3" Then
                Dim regEx As New Text.RegularExpressions.Regex("((?!\n)[\s.])+")
                Dim strArray As String() = regEx.Replace(strOneLine, " ").Split(" "c)
                Dim strDate As String = ""
                If strArray.Length > 3 Then strDate = strArray(strArray.Length - 2) & "    " & strArray(strArray.Length - 1)
                If Not DateTime.TryParse(strDate, result) Then
                    DateTime.TryParseExact(strDate, "M/d/yy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, result)
                End If
            End If
            Return result
        End Function

        'If strOneline contains the runtime line, it returns the time in minutes, -1 otherwise.
        Public Shared Function Parse_FEHMRuntimeLine(ByVal strOneLine As String) As Double
            ' The marker is 28 characters long, so LastIndexOf + 29 in one-based Mid starts right
            ' after the "=". For the example format "... = 160." the text is "160.", IsNumeric
            ' accepts it, and 160 / 60 = 2.67 is returned. Anything else gives -1.
            If strOneLine.Contains("total code time(timesteps) =") Then
                Dim strTime As String = Strings.Trim(Strings.Mid(strOneLine, strOneLine.LastIndexOf("total code time(timesteps) =") + 29))
                If IsNumeric(strTime.Trim) Then
                    Return CSng(strTime) / 60
                End If
            End If

            Return -1
        End Function

        Public Shared Function Parse_FEHMRuntime(ByVal strTime As String) As Double
            Return 0
        End Function

        ' Read the run time from ProcessFinished.txt and return it in minutes.
        Public Shared Function Parse_SVSEISMICRunTime(ByVal ModelOutputFolder As String) As Double
            ' The time is taken from lines containing "Run Time", and the last such line wins.
            ' Returns minutes, or 0 when the file is missing, has no such line, or cannot be read.
            ' The file is read through a .tmp copy that Finally deletes.
            Dim StrExeFinishedFilePath As String = Path.Combine(ModelOutputFolder, "output", "ProcessFinished.txt")
            Dim runTime As Double = 0
            Dim strTime As String = ""
            Dim strTempFileName As String = StrExeFinishedFilePath.Replace(".txt", ".tmp")
            Dim asw As StreamReader = Nothing

            If IO.File.Exists(StrExeFinishedFilePath) Then
                Try
                    File.Copy(StrExeFinishedFilePath, strTempFileName, True)
                    If (New FileInfo(strTempFileName).Exists = True) Then
                        Dim fs As New System.IO.FileStream(strTempFileName, FileMode.Open, System.IO.FileAccess.Read)
                        asw = New StreamReader(fs)
                        Do Until asw.Peek() = -1
                            Dim strOneLine = Strings.Trim(asw.ReadLine)
                            If strOneLine.Contains("Run Time") Then
                                ' The first ten characters are assumed to be the label, as in "Run
                                ' Time: 05:30", leaving "05:30".
                                strTime = strOneLine.Substring(10, strOneLine.Length - 10)
                                If Not String.IsNullOrEmpty(strTime) Then
                                    ' A two-part value is taken as minutes and seconds;
                                    ' TimeSpan.Parse would read "05:30" as hours and minutes, so
                                    ' "00:" is prefixed and 330 seconds (5.5 minutes) results.
                                    If strTime.Split(":"c).Length = 2 Then
                                        strTime = "00:" & strTime.Trim
                                    End If
                                    runTime = TimeSpan.Parse(strTime).TotalSeconds
                                End If
                            End If
                        Loop
                    End If

                Catch ex As Exception
                Finally
                    If Not (asw Is Nothing) Then asw.Close()
                    If strTempFileName <> "" AndAlso File.Exists(strTempFileName) Then
                        File.Delete(strTempFileName)
                    End If
                End Try
            End If

            Return runTime / 60.0
        End Function

        ''' <summary>
        '''  read EvneRa Run time and updated GP total run time and Date executed from .svm file
        ''' </summary>
        ''' <param name="strXMLFileName_AcuMesh">svm file</param>
        ''' <param name="runTime">output. total run time in minutes</param>
        ''' <param name="runDate">output. date executed</param>
        Public Shared Sub Parse_EVNERARunTime(strXMLFileName_AcuMesh As String, ByRef runTime As Double, ByRef runDate As Date)

            ' Elements that are missing leave the ByRef outputs unchanged. A file that exists but
            ' cannot be read or converted (CDbl and CDate use the current culture) raises
            ' FormatException, with the cause as the inner exception.
            Try
                If File.Exists(strXMLFileName_AcuMesh) Then
                    Dim xfile As New XPath.XPathDocument(strXMLFileName_AcuMesh)
                    Dim nav As XPath.XPathNavigator = xfile.CreateNavigator()
                    ' The path walked is SVSXMLModel, then SYMENIA_Back_End_Model, then each value
                    ' element, returning to the parent after each read.
                    If nav.MoveToChild("SVSXMLModel", "") Then
                        If nav.MoveToChild("SYMENIA_Back_End_Model", "") Then
                            If nav.MoveToChild("EvneRaTotalRunTime", "") Then
                                runTime = CDbl(nav.Value)
                                nav.MoveToParent()
                            End If

                            If nav.MoveToChild("GPDateExecuted", "") Then
                                runDate = CDate(nav.Value)
                                nav.MoveToParent()
                            End If
                        End If
                        nav.MoveToParent()

                    End If
                    nav.MoveToRoot()

                End If

            Catch ex As Exception
                Throw New FormatException(String.Format("{0} is in an unrecognized file format", strXMLFileName_AcuMesh), ex)
            End Try

        End Sub

        ''' <summary>
        ''' Reads slope-runtime.txt through a .tmp copy; the last line that IsNumeric accepts wins,
        ''' and the value is divided by 60, so 90 returns 1.5. A missing file returns 0.
        ''' </summary>
        Public Shared Function Parse_EVNERARunTime(ByVal ModelOutputFolder As String) As Double
            Dim EvneRaRunTimeFilePath As String = Path.Combine(ModelOutputFolder, "slope-runtime.txt")
            Dim runTime As Double = 0
            Dim strTempFileName As String = EvneRaRunTimeFilePath.Replace(".txt", ".tmp")
            Dim asw As StreamReader = Nothing

            If IO.File.Exists(EvneRaRunTimeFilePath) Then
                Try
                    File.Copy(EvneRaRunTimeFilePath, strTempFileName, True)
                    If (New FileInfo(strTempFileName).Exists = True) Then
                        Dim fs As New System.IO.FileStream(strTempFileName, FileMode.Open, System.IO.FileAccess.Read)
                        asw = New StreamReader(fs)
                        Do Until asw.Peek() = -1
                            Dim strOneLine = Strings.Trim(asw.ReadLine)
                            If IsNumeric(strOneLine) Then
                                runTime = CDbl(strOneLine)
                            End If

                        Loop
                    End If

                Catch ex As Exception
                    '  File access error, or a non-numeric data line, or EndOfStream.
                Finally
                    If Not (asw Is Nothing) Then asw.Close()
                    If strTempFileName <> "" AndAlso File.Exists(strTempFileName) Then
                        File.Delete(strTempFileName)
                    End If
                End Try
            End If

            Return runTime / 60
        End Function

        ''' <summary>
        ''' Read the EvneRa FoS from the source model and update the target model
        ''' </summary>
        ''' <param name="theSourceModel">input model.</param>
        ''' <param name="theModelToUpdate">the model to updated.</param>
        Public Shared Sub ParseAndUpdate_EVNERAFOS(theSourceModel As Model.LanroRenModel, theModelToUpdate As Model.LanroRenModel)
            ' Writes a summary such as " Name1: 1.42; Name2: 1.38" into EvneRaMinFOS. Each method
            ' contributes the larger of its force and moment values from the last entry of its
            ' result list, and methods where both are zero or blank are skipped. Exceptions are
            ' swallowed, which can leave a partly built string.
            Dim minFoSStr As String = ""
            Dim emptyFoS As String = ""
            If Not IsNothing(theSourceModel) AndAlso Not IsNothing(theSourceModel.svBEModelDataSource) AndAlso
                Not IsNothing(theSourceModel.svBEModelDataSource.svBESlopeDataSource) AndAlso
                Not IsNothing(theSourceModel.svBEModelDataSource.svBESlopeDataSource.methodIndexList) AndAlso
                Not IsNothing(theModelToUpdate) AndAlso Not IsNothing(theModelToUpdate.svFEModelDataSource) AndAlso
                theModelToUpdate.svFEModelDataSource.HasEvneRa Then
                Try
                    theModelToUpdate.svFEModelDataSource.EvneRaMinFOS = ""
                    For j As Integer = 0 To theSourceModel.svBEModelDataSource.svBESlopeDataSource.methodIndexList.Count - 1
                        Dim methodIndex = CType(theSourceModel.svBEModelDataSource.svBESlopeDataSource.methodIndexList(j), SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX)
                        Dim analysisName As String =
                            SVSFEModels.EvneRa.Common.Constant.getAanalysisName(methodIndex)
                        Dim idx = theSourceModel.svBEModelDataSource.svBESlopeDataSource.FOSAnalysisMethod(methodIndex).Count - 1
                        Dim fostype As SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS = New SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS
                        Dim foS As String
                        Dim foSForce As String
                        ' The SAFE method has no moment value here, so only its force value is
                        ' compared.
                        If methodIndex = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
                            foSForce = theSourceModel.svBEModelDataSource.svBESlopeDataSource.FOSAnalysisMethod(methodIndex)(idx).Get_FoS_Force(methodIndex)
                            foS = emptyFoS
                        Else
                            foS = theSourceModel.svBEModelDataSource.svBESlopeDataSource.FOSAnalysisMethod(methodIndex)(idx).get_FoS_Moment(methodIndex)
                            foSForce = theSourceModel.svBEModelDataSource.svBESlopeDataSource.FOSAnalysisMethod(methodIndex)(idx).Get_FoS_Force(methodIndex)
                        End If

                        ' Blank strings become "0"; CDbl parses with the current culture.
                        fostype.ffos = CDbl(IIf(foSForce = "", "0", foSForce))
                        fostype.mfos = CDbl(IIf(foS = "", "0", foS))
                        minFoSStr = ""
                        If fostype.ffos > 0 OrElse fostype.mfos > 0 Then
                            minFoSStr = analysisName & ": " & (Math.Max(fostype.ffos, fostype.mfos).ToString)
                        End If
                        If Not String.IsNullOrEmpty(minFoSStr) Then
                            ' Entries are appended as " " + text + ";", so the string starts with
                            ' a space and the last ";" is cut off after the loop.
                            theModelToUpdate.svFEModelDataSource.EvneRaMinFOS = theModelToUpdate.svFEModelDataSource.EvneRaMinFOS & " " & minFoSStr & ";"
                        End If
                    Next
                    If String.IsNullOrEmpty(theModelToUpdate.svFEModelDataSource.EvneRaMinFOS) Then Exit Sub
                    theModelToUpdate.svFEModelDataSource.EvneRaMinFOS = theModelToUpdate.svFEModelDataSource.EvneRaMinFOS.Substring(0, theModelToUpdate.svFEModelDataSource.EvneRaMinFOS.Length - 1)
                    ' Displacement takes priority over Ky, and FOS is the label when neither
                    ' seismic flag is set.
                    If theSourceModel.svBEModelDataSource.svBESlopeDataSource.Seismic_DisplacementCalculationUsed Then
                        theModelToUpdate.svFEModelDataSource.EvneRaMinFOSType = "Displacement"
                    ElseIf theSourceModel.svBEModelDataSource.svBESlopeDataSource.Seismic_KyCalculationUsed Then
                        theModelToUpdate.svFEModelDataSource.EvneRaMinFOSType = "Ky"
                    Else
                        theModelToUpdate.svFEModelDataSource.EvneRaMinFOSType = "FOS"
                    End If

                Catch

                End Try
            End If

        End Sub

        ' Check the Log file to see if a Run has finished
        Public Shared Function Check_SVCoreCompletion(svDataSource As SYMENIAFrontEndModelSource, blnRunTimeUpdate As Boolean) As Boolean
            ' Reads FEMOUT.txt from the input folder through a copy named ModelID + "FEMOUT.txt".
            ' Returns True at the first completion line, or False when a START date matches the
            ' recorded DateExecuted, the file is absent or any step throws.
            Dim asw As StreamReader = Nothing
            Dim fs As System.IO.FileStream

            Dim strPath As String = svDataSource.GlobalModelSettings.Get_InputFolderPath()
            Dim strFileName As String = "FEMOUT.txt" ' erasing compiler warning " in class library
            Dim strTempFileName As String = "" ' erasing compiler warning " in class library
            Dim strOneLine As String
            Dim EndTime As DateTime = DateTime.MinValue

            Try
                If IO.File.Exists(strPath & strFileName) Then
                    strTempFileName = svDataSource.ModelID & "FEMOUT.txt"
                    File.Copy(strPath & strFileName, (strPath & strTempFileName), True)
                    If (New FileInfo(strPath & strTempFileName).Exists = True) Then
                        fs = New System.IO.FileStream(strPath & strTempFileName, FileMode.Open, System.IO.FileAccess.Read)
                        asw = New StreamReader(fs)
                        Do Until asw.Peek() = -1
                            strOneLine = Strings.Trim(asw.ReadLine)
                            If IsSVCoreLogSTARTLine(strOneLine) Then
                                EndTime = Parse_SVCoreLogDate(strOneLine)
                                If Not IsNothing(svDataSource.DateExecuted) AndAlso Date.Compare(svDataSource.DateExecuted, EndTime) = 0 Then
                                    asw.Close()
                                    Return False
                                End If
                            End If
                            If IsSVCoreLogDONELine(strOneLine) Then
                                If blnRunTimeUpdate Then
                                    Dim finishedTime As DateTime = Parse_SVCoreLogDate(strOneLine)
                                    ' The run time is the gap between the completion and start
                                    ' stamps in minutes: a start at 10:00:00 and completion at
                                    ' 10:45:30 give 45.5.
                                    svDataSource.GPTotalRunTime = (finishedTime - EndTime).TotalSeconds / 60 ' minutes
                                    svDataSource.GPDateExecuted = EndTime ' the date read from the log file, not DateTime.Now
                                End If

                                asw.Close()
                                Return True
                            End If
                        Loop
                    End If

                End If
            Catch ex As Exception
                ' exit when not found
            Finally
                If Not (asw Is Nothing) Then asw.Close()
                If strTempFileName <> "" AndAlso File.Exists(strPath & strTempFileName) Then
                    File.Delete(strPath & strTempFileName)
                End If
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Case-insensitive substring test.
        ''' </summary>
        Public Shared Function IsSVCoreLogSTARTLine(ByVal strOneLine As String) As Boolean
            If strOneLine.ToUpper.Contains("JOB STARTED AT") Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Case-insensitive substring test.
        ''' </summary>
        Public Shared Function IsSVCoreLogDONELine(ByVal strOneLine As String) As Boolean
            If strOneLine.ToUpper.Contains("JOB SUCCESSFULLY COMPLETED AT") Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Cuts the stamp by fixed positions (0-3, 4-5, 6-7, then 9-10, 11-12 and the four
        ''' characters from 13) and joins them as aaaa-bb-cc dd:ee:ffff for DateTime.TryParse.
        ''' Position 8 is skipped. A stamp shorter than 17 characters throws
        ''' ArgumentOutOfRangeException to the caller. If both parses fail the result is
        ''' DateTime.MinValue.
        ''' </summary>
        Public Shared Function Parse_SVCoreLogDate(ByVal strOneLine As String) As DateTime
            Dim theDateString As String = ""
            Dim theDate As DateTime = DateTime.MinValue

            If strOneLine.ToUpper.Contains("JOB STARTED AT") Then
                theDateString = strOneLine.ToUpper.Replace("JOB STARTED AT", "").Trim()
            ElseIf strOneLine.ToUpper.Contains("JOB SUCCESSFULLY COMPLETED AT") Then
                theDateString = strOneLine.ToUpper.Replace("JOB SUCCESSFULLY COMPLETED AT", "").Trim()
            End If

            ' Converting yyyyMMDDD0HH:mm:ss to standard culture info so DateTime.Parse() can 
            ' be used to convert it to a valid DateTime variable.

            Dim strDate As String = theDateString.Substring(0, 4) & "-" & theDateString.Substring(4, 2) & "-" & theDateString.Substring(6, 2) & " " &
                theDateString.Substring(9, 2) & ":" & theDateString.Substring(11, 2) & ":" & theDateString.Substring(13, 4)

            If Not DateTime.TryParse(strDate, theDate) Then
                DateTime.TryParseExact(strDate, "yyyyMMdd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, theDate)
            End If

            Return theDate

        End Function

        ''' <summary>
        ''' Compares the upper-cased type string with fixed names, each paired with one SoftwareID
        ''' value, except the first name, which accepts either of two. The result depends on the
        ''' global SoftwareID, not on svDataSource.
        ''' </summary>
        Public Shared Function GSIModelTypeMatchLanroRen(ByVal GSIType As String, ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            If (GSIType.ToUpper = "SEEP/W" AndAlso SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) _
                 OrElse (GSIType.ToUpper = "SEEP/W" AndAlso SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) _
                OrElse (GSIType.ToUpper = "CTRAN/W" AndAlso SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) _
                OrElse (GSIType.ToUpper = "SLOPE/W" AndAlso SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA) _
                OrElse (GSIType.ToUpper = "TEMP/W" AndAlso SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) _
                OrElse (GSIType.ToUpper = "SIGMA/W" AndAlso SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then

                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Replaces any existing archive with a new one holding those listed files that exist;
        ''' missing ones are skipped without notice. Ionic.Zip's AddFile(name) stores each entry
        ''' under its directory path. A Nothing or empty list does nothing, and errors go to a
        ''' message box.
        ''' </summary>
        Public Shared Sub ZipFiles(ZipFileName As String, FileList As List(Of String))
            Dim fileName As String = Nothing
            If FileList Is Nothing OrElse FileList.Count = 0 Then
                Exit Sub
            End If
            Try
                If File.Exists(ZipFileName) Then
                    File.Delete(ZipFileName)
                End If

                Dim zip As New ZipFile(ZipFileName)

                For Each fileName In FileList
                    If File.Exists(fileName) Then
                        zip.AddFile(fileName)
                    End If
                Next
                zip.Save()

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("ZipOneModel"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Public Shared Function ZipOneModel(ByVal Filename As String, ByVal aryFileList As ArrayList, ByVal modelname As String) As String
            ' The archive goes to the temp folder as modelname + ".zip", and an older file of that
            ' name is deleted first.
            Dim ZipFileName As String = Path.GetTempPath & modelname & ".zip"
            Dim aFileName As String = Nothing
            Try
                If File.Exists(ZipFileName) Then
                    File.Delete(ZipFileName)
                End If

                Dim zip As New ZipFile(ZipFileName)
                zip.Comment = "Generated by " + GlobalSettings.GetBrandedSoftwareName(SYMENIA_SOFTWARE.LANROREN) & vbCrLf & "Using for Online Database Storage"
                ' The padding guarantees at least eight characters, so Substring does not throw
                ' even for an empty name. The password is set before any AddFile so it applies to
                ' every entry added.
                zip.Password = ("zip" + modelname.Trim().ToLower() + "!!!!!").Substring(0, 8) ' set the password to "zipabcd!" for model "abcd";

                zip.AddFile(Filename)

                ' add the svt file (if it exists).
                If Filename.EndsWith(".svm") AndAlso File.Exists(Filename.Replace(".svm", ".svt")) Then
                    zip.AddFile(Filename.Replace(".svm", ".svt"))
                End If

                If Filename.EndsWith(".svp") AndAlso File.Exists(Filename.Replace(".svp", ".svt")) Then
                    zip.AddFile(Filename.Replace(".svp", ".svt"))
                End If

                ' ContainsEntry skips list items already stored, such as the model file passed in
                ' Filename.
                For Each aFileName In aryFileList
                    If Not zip.ContainsEntry(aFileName) Then
                        zip.AddFile(aFileName)
                    End If
                Next

                ' Returns the archive path only if Save produced the file; errors show a message
                ' box and return Nothing.
                zip.Save()

                If File.Exists(ZipFileName) Then
                    Return ZipFileName
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("ZipOneModel"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return Nothing
        End Function

        <Obsolete>
        Public Shared Function zipOneProject(ByVal path As String, ByVal ds As SVSFEModels.SYMENIAProjectAndModel,
                                             ByVal projectGUID As Guid, ByVal aryModelFileList As ArrayList, ByVal projectName As String) As String

            ' The archive and a temporary metadata file are written into path itself. The writer
            ' is opened before the Try, so a failure creating it propagates to the caller.
            Dim ZipFileName As String = path + "\" + projectName + ".zip" ' put the zip file here, in the project folder.
            Dim metaDataFileName As String = path + "\projectMetaData.xml"
            Dim modelFileName As String = Nothing
            Dim zipResult As String = Nothing
            Dim metaDataFile As StreamWriter = Nothing ' for store model meta data. The file will include all models in this project. Encoding.unicode
            metaDataFile = New StreamWriter(metaDataFileName)

            Try
                If File.Exists(ZipFileName) Then
                    File.Delete(ZipFileName)
                End If
                Dim zip As ZipFile = New ZipFile(ZipFileName)
                zip.Comment = "Generated by " + GlobalSettings.GetBrandedSoftwareName(SYMENIA_SOFTWARE.LANROREN) & vbCrLf & "Using for Online Database Storage"
                zip.Password = ("zip" + projectName.Trim().ToLower() + "!!!!!").Substring(0, 8) ' set the password to "zipabcd!" for model "abcd";

                ' save project level meta data
                Dim thisProject As SYMENIAProjectAndModel.OneProject = Nothing
                ds.GetOneProjectSetting(projectGUID, thisProject)
                ' The metadata is comma-separated text with this header row, one row per model
                ' whose file exists, added at the archive root as projectMetaData.xml.
                metaDataFile.WriteLine("ProjectName,ModelGroupName,ModelGroupOrder,ModelGroupGUID,ModelGroupSequence,ModelGUID,ModelProjectSequence")

                For i As Integer = 0 To thisProject.ModelList.Count - 1
                    Dim aryAllFileList As ArrayList = New ArrayList()
                    ' save project level meta data for this model.
                    Dim thisModel As SVSFEModels.SYMENIAProjectAndModel.OneModel = DirectCast(thisProject.ModelList(i), SVSFEModels.SYMENIAProjectAndModel.OneModel)

                    If File.Exists(thisModel.FilePathAndName) Then
                        Dim thisSVMModel As Model.LanroRenModel = New Model.LanroRenModel()
                        ' Each model is loaded so Get_ICFilesForEmail can fill aryAllFileList with
                        ' the model's related files, which are stored in the same archive folder
                        ' as the model.
                        thisSVMModel.Read(thisModel.FilePathAndName)
                        'Get the list of files that are connected  to this model (include model file and the list of imported files
                        GeneralCode.Get_ICFilesForEmail(thisSVMModel.svFEModelDataSource, System.IO.Path.GetDirectoryName(thisModel.FilePathAndName), aryAllFileList)

                        Dim thisModelGroup As SYMENIAProjectAndModel.OneModelGroup = New SYMENIAProjectAndModel.OneModelGroup()
                        thisModelGroup = ds.GetOneModelGroup(thisModel.ModelGroupGUID)
                        Dim modelgroupname As String = String.Empty
                        Dim modelgroupguid As String = String.Empty
                        Dim modelgrouporder = String.Empty
                        ' Models outside any group write blank group name, GUID and order fields.
                        If thisModel.ModelGroupGUID <> Guid.Empty Then
                            modelgroupname = thisModelGroup.ModelGroupName
                            modelgroupguid = thisModel.ModelGroupGUID.ToString()
                            modelgrouporder = thisModelGroup.ModelGroupOrder.ToString()
                        End If

                        modelFileName = thisModel.FilePathAndName
                        metaDataFile.WriteLine(
                            thisProject.ProjectProperties.ProjectName & "," &
                            modelgroupname & "," &
                            modelgrouporder & "," &
                            modelgroupguid & "," &
                            thisModel.ModelGUID.ToString() & "," &
                            thisModel.ModelProjectSequence)
                        ' The second argument puts the model's files in an archive folder named
                        ' after its ModelID.
                        zip.AddFile(modelFileName, thisModel.ModelID)

                        ' add the svt file (if it exists).
                        If modelFileName.EndsWith(".svm") AndAlso File.Exists(modelFileName.Replace(".svm", ".svt")) Then
                            zip.AddFile(modelFileName.Replace(".svm", ".svt"), thisModel.ModelID)
                        End If

                        If modelFileName.EndsWith(".svp") AndAlso File.Exists(modelFileName.Replace(".svp", ".svt")) Then
                            zip.AddFile(modelFileName.Replace(".svp", ".svt"), thisModel.ModelID)
                        End If

                        For Each fileName2 As String In aryAllFileList
                            zip.AddFile(fileName2, thisModel.ModelID)
                        Next

                    End If
                Next

                ' The writer is closed before the file is added so its contents are complete when
                ' Save reads it.
                metaDataFile.Close()
                metaDataFile = Nothing

                zip.AddFile(metaDataFileName, "")

                zip.Save()

                If File.Exists(ZipFileName) Then
                    zipResult = ZipFileName
                Else
                    zipResult = Nothing
                End If

                ' The metadata file is only needed while saving and is deleted afterwards.
                If File.Exists(metaDataFileName) Then
                    File.Delete(metaDataFileName)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("ZipOneModelGroup"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return zipResult
        End Function

        ''' <summary>
        ''' Same packing as zipOneProject but for one group, with header
        ''' ModelGUID,ModelID,ModelProjectSequence written to modelGroupMetaData.xml. Models come
        ''' from ModelGroupDic in list order, and the archive is named after the group.
        ''' </summary>
        Public Shared Function zipOneModelGroup(ByVal path As String, ByVal ds As SVSFEModels.SYMENIAProjectAndModel, ByVal modelGroup As SVSFEModels.SYMENIAProjectAndModel.OneModelGroup) As String

            Dim ZipFileName As String = path + "\" + modelGroup.ModelGroupName + ".zip" ' put the zip file here, in the project folder.
            Dim metaDataFileName As String = path + "\modelGroupMetaData.xml"
            Dim modelFileName As String = Nothing
            Dim zipResult As String = Nothing
            Dim metaDataFile As StreamWriter = Nothing ' for store model meta data. The file will include all models in this project. Encoding.unicode
            metaDataFile = New StreamWriter(metaDataFileName)

            Try
                If File.Exists(ZipFileName) Then
                    File.Delete(ZipFileName)
                End If
                Dim zip As New ZipFile(ZipFileName)
                zip.Comment = "Generated by " + GlobalSettings.GetBrandedSoftwareName(SYMENIA_SOFTWARE.LANROREN) & vbCrLf & "Using for Online Database Storage"
                zip.Password = ("zip" + modelGroup.ModelGroupName.Trim().ToLower() + "!!!!!").Substring(0, 8) ' set the password to "zipabcd!" for model "abcd";

                ' save model group level meta data
                metaDataFile.WriteLine("ModelGUID,ModelID,ModelProjectSequence")
                If Not ds.ModelGroupDic Is Nothing AndAlso ds.ModelGroupDic.ContainsKey(modelGroup.ModelGroupGUID) Then
                    Dim modellist As List(Of Guid) = ds.ModelGroupDic(modelGroup.ModelGroupGUID)
                    ' The sequence counter advances for every GUID in the group list, including
                    ' models skipped because they are missing or their file is absent, so the
                    ' written numbers can have gaps.
                    Dim i As Integer = 1
                    For Each modelguid In modellist
                        Dim aryAllFileList As ArrayList = New ArrayList()
                        ' save model group level meta data for each model
                        Dim thisModel As SVSFEModels.SYMENIAProjectAndModel.OneModel = Nothing
                        If ds.ModelDic.ContainsKey(modelguid) Then
                            thisModel = DirectCast(ds.ModelDic(modelguid), SVSFEModels.SYMENIAProjectAndModel.OneModel)
                            If Not thisModel Is Nothing Then

                                If File.Exists(thisModel.FilePathAndName) Then
                                    Dim thisSVMModel As Model.LanroRenModel = New Model.LanroRenModel()
                                    thisSVMModel.Read(thisModel.FilePathAndName)
                                    'Get the list of files that are connected  to this model (include model file and the list of imported files
                                    GeneralCode.Get_ICFilesForEmail(thisSVMModel.svFEModelDataSource, System.IO.Path.GetDirectoryName(thisModel.FilePathAndName), aryAllFileList)

                                    modelFileName = thisModel.FilePathAndName
                                    metaDataFile.WriteLine(
                                            thisModel.ModelGUID.ToString() & "," &
                                            thisModel.ModelID & "," &
                                            i)
                                    zip.AddFile(modelFileName, thisModel.ModelID)

                                    ' add the svt file (if it exists).
                                    If modelFileName.EndsWith(".svm") AndAlso File.Exists(modelFileName.Replace(".svm", ".svt")) Then
                                        zip.AddFile(modelFileName.Replace(".svm", ".svt"), thisModel.ModelID)
                                    End If

                                    If modelFileName.EndsWith(".svp") AndAlso File.Exists(modelFileName.Replace(".svp", ".svt")) Then
                                        zip.AddFile(modelFileName.Replace(".svp", ".svt"), thisModel.ModelID)
                                    End If

                                    For Each fileName As String In aryAllFileList
                                        zip.AddFile(fileName, thisModel.ModelID)
                                    Next

                                End If
                            End If
                        End If
                        i = i + 1
                    Next
                End If

                metaDataFile.Close()
                metaDataFile = Nothing

                zip.AddFile(metaDataFileName, "")

                zip.Save()
                zip.Dispose()

                If File.Exists(ZipFileName) Then
                    zipResult = ZipFileName
                Else
                    zipResult = Nothing
                End If

                If File.Exists(metaDataFileName) Then
                    File.Delete(metaDataFileName)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("ZipOneModelGroup"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return zipResult
        End Function

        ''' <summary>
        ''' Returns the smallest ModelProjectSequence among models of the group, or -1 for
        ''' Guid.Empty or a group with no members. currentModelGUID plays no part in the result.
        ''' </summary>
        Public Shared Function findFirstModelSequenceInGroup(ByVal modelsInProject As List(Of SVSFEModels.SYMENIAProjectAndModel.OneModel),
                            ByVal aModelGroupGUID As Guid, ByVal currentModelGUID As Guid) As Integer
            Dim theGroupGUID As Guid = aModelGroupGUID
            Dim defaultReturnValue As Integer = -1

            If theGroupGUID = Guid.Empty Then
                Return defaultReturnValue  ' no in any model group.
            End If

            Dim results = From s In modelsInProject
                          Where s.ModelGroupGUID = theGroupGUID
                          Order By s.ModelProjectSequence Ascending

            If results.Count > 0 Then
                Return results(0).ModelProjectSequence
            Else
                Return defaultReturnValue
            End If
        End Function

        ''' <summary>
        ''' Returns the largest ModelProjectSequence in the group, or -1 for Guid.Empty or an empty
        ''' group.
        ''' </summary>
        Public Shared Function findLastModelSequenceInGroup(ByVal modelsInProject As List(Of SVSFEModels.SYMENIAProjectAndModel.OneModel),
                            ByVal aModelGroupGUID As Guid, ByVal currentModelGUID As Guid) As Integer

            Dim theGroupGUID As Guid = aModelGroupGUID
            Dim defaultReturnValue As Integer = -1

            If theGroupGUID = Guid.Empty Then
                Return defaultReturnValue  ' no in any model group.
            End If

            ' always return the sequence of the last model in the same model group.
            Dim results = From s In modelsInProject
                          Where s.ModelGroupGUID = theGroupGUID
                          Order By s.ModelProjectSequence Ascending

            If results.Count > 0 Then
                Return results(results.Count - 1).ModelProjectSequence
            Else
                Return defaultReturnValue
            End If

        End Function

        ' This is moved from SVManager 
        <Obsolete>
        Public Shared Function findLastModelProjectSequence(ByVal aProject As SVSFEModels.SYMENIAProjectAndModel.OneProject,
                        Optional ByVal aModelGroupGUID As String = "") As Integer
            ' With a group GUID string, returns the last sequence in that group. Otherwise, or
            ' when the group has no members, returns the largest sequence in the project, floored
            ' at 0. A malformed GUID string throws FormatException from New Guid.
            Dim theGroupGUID As String = aModelGroupGUID
            Dim defaultReturnValue As Integer = -1
            Dim maxProjectSeqence As Integer = defaultReturnValue
            Dim allmodels As List(Of SVSFEModels.SYMENIAProjectAndModel.OneModel) = aProject.ModelList.Cast(Of SVSFEModels.SYMENIAProjectAndModel.OneModel).ToList
            If theGroupGUID <> "" Then ' assume ModelGroupGUID = "" when the model is not in any model group
                Dim results = From s In allmodels
                              Where s.ModelGroupGUID = New Guid(theGroupGUID)
                              Order By s.ModelProjectSequence Ascending

                If results.Count > 0 Then
                    Return results(results.Count - 1).ModelProjectSequence
                End If
            End If
            For i As Integer = 0 To aProject.ModelList.Count - 1
                Dim thisModel As SVSFEModels.SYMENIAProjectAndModel.OneModel = DirectCast(aProject.ModelList(i), SVSFEModels.SYMENIAProjectAndModel.OneModel)

                maxProjectSeqence = Math.Max(maxProjectSeqence, thisModel.ModelProjectSequence)

            Next

            Return Math.Max(maxProjectSeqence, 0)
        End Function

        ' This is moved from SVManager 
        <Obsolete>
        Public Shared Function findFirstModelProjectSequence(ByVal aProject As SVSFEModels.SYMENIAProjectAndModel.OneProject,
                Optional ByVal aModelGroupGUID As String = "") As Integer
            ' With a group GUID string that has members, returns the first sequence in that group;
            ' otherwise the result comes from the loop below.
            Dim theGroupGUID As String = aModelGroupGUID
            Dim defaultReturnValue As Integer = -1
            Dim maxProjectSeqence As Integer = defaultReturnValue
            Dim allmodels As List(Of SVSFEModels.SYMENIAProjectAndModel.OneModel) = aProject.ModelList.Cast(Of SVSFEModels.SYMENIAProjectAndModel.OneModel).ToList
            If theGroupGUID <> "" Then ' assume ModelGroupGUID = Guid.Empty when the model is not in any model group
                Dim results = From s In allmodels
                              Where s.ModelGroupGUID = New Guid(theGroupGUID)
                              Order By s.ModelProjectSequence Ascending

                If results.Count > 0 Then
                    Return results(0).ModelProjectSequence ' the first model in the same model group
                End If
            End If

            For i As Integer = 0 To aProject.ModelList.Count - 1
                Dim thisModel As SVSFEModels.SYMENIAProjectAndModel.OneModel = DirectCast(aProject.ModelList(i), SVSFEModels.SYMENIAProjectAndModel.OneModel)

                maxProjectSeqence = Math.Min(maxProjectSeqence, thisModel.ModelProjectSequence)

            Next

            Return maxProjectSeqence
        End Function

        ''' <summary>
        ''' Add/Remove the model represented by modelToBeMoved to/from the modelGroupGUID
        ''' </summary>
        ''' <param name="modelToBeMoved">model to be added/removed</param>
        ''' <param name="modelsInProject">all models in the project. We need to update ModelProjectSequence for models below if you remove a model from a group </param>
        ''' <param name="modelGroupGUID">the parent model group</param>
        ''' <remarks>if modelToBeMoved.ModelGroupGUID = modelGroupGUID, nothing changed</remarks>
        Public Shared Sub AddRemoveIndividualModelFromModelGroup(ByVal modelToBeMoved As SVSFEModels.SYMENIAProjectAndModel.OneModel,
                ByVal modelsInProject As List(Of SVSFEModels.SYMENIAProjectAndModel.OneModel), ByVal modelGroupGUID As Guid, ByVal Sqlite As SQLiteDBFunctions,
                Optional ByVal blnDeferCommit As Boolean = False,
                Optional ByVal modelGroupSequence As Integer = 1)

            ' Models are ordered project-wide by ModelProjectSequence, and a group's members
            ' occupy a contiguous block. Adding moves the model to the edge of the target block
            ' nearest it and shifts the models it passes by one; removing moves it to the end of
            ' its old block. With blnDeferCommit only the objects change; otherwise each change
            ' goes through SVManagerDBFunctions first, and the object is updated only when that
            ' call returns True.
            Const DEFAULT_VALUE As Integer = -1

            Dim oldSeqInModels As Integer = DEFAULT_VALUE
            Dim newSeqInModels As Integer = DEFAULT_VALUE
            Dim oldModelGroupGUID As Guid
            ' The clone keeps the model's original sequence and group for comparisons while the
            ' live object is being changed.
            Dim mycopy As SVSFEModels.SYMENIAProjectAndModel.OneModel = DirectCast(modelToBeMoved.Clone(), SVSFEModels.SYMENIAProjectAndModel.OneModel)
            oldModelGroupGUID = mycopy.ModelGroupGUID

            If modelToBeMoved.ModelGroupGUID = modelGroupGUID Then Exit Sub ' nothing change. 

            Dim addingOut As Boolean = (modelGroupGUID = Guid.Empty)

            ' For adding, these are the first and last sequences of the target group; for
            ' removing, of the model's current group, which still includes the model itself.
            newSeqInModels = findFirstModelSequenceInGroup(modelsInProject, If(modelGroupGUID = Guid.Empty, mycopy.ModelGroupGUID, modelGroupGUID), modelToBeMoved.ModelGUID)
            oldSeqInModels = findLastModelSequenceInGroup(modelsInProject, If(modelGroupGUID = Guid.Empty, mycopy.ModelGroupGUID, modelGroupGUID), modelToBeMoved.ModelGUID)

            If Not addingOut Then ' Adding in , we find the first and last models in the same model group, figure out where to add the model to be added.

                ' Joining an empty group changes only the GUID; no sequences move.
                If newSeqInModels = DEFAULT_VALUE Then   ' model group is empty,  add first

                    If blnDeferCommit Then
                        modelToBeMoved.ModelGroupGUID = modelGroupGUID
                        Exit Sub
                    End If
                    If SVManagerDBFunctions.UpdateModelsModelGroupGUID(modelToBeMoved.ModelGUID, modelGroupGUID, Sqlite) Then
                        modelToBeMoved.ModelGroupGUID = modelGroupGUID
                    End If
                    Exit Sub

                ElseIf modelToBeMoved.ModelProjectSequence < newSeqInModels Then  '  move up

                    ' first, update all models whoses ModelProjectSequence > mycopy.ModelProjectSequence and <= oldSeqInModels
                    ' they should move down by 1
                    For i As Integer = 0 To modelsInProject.Count - 1
                        Dim mdl As SVSFEModels.SYMENIAProjectAndModel.OneModel = modelsInProject(i)
                        If mdl.ModelProjectSequence > mycopy.ModelProjectSequence AndAlso mdl.ModelProjectSequence <= oldSeqInModels AndAlso mdl.ModelGUID <> mycopy.ModelGUID Then
                            ' move it down 
                            Dim newSequence As Integer = mdl.ModelProjectSequence - 1
                            If blnDeferCommit Then
                                mdl.ModelProjectSequence = newSequence
                            ElseIf SVManagerDBFunctions.UpdateModelProjectSequence(mdl.ModelGUID, newSequence, Sqlite) Then
                                mdl.ModelProjectSequence = newSequence
                            End If

                        End If
                    Next
                    ' move the modelToBeMoved to oldSeqInModels


                    If blnDeferCommit Then
                        modelToBeMoved.ModelProjectSequence = oldSeqInModels
                        modelToBeMoved.ModelGroupGUID = modelGroupGUID
                        Exit Sub
                    End If
                    If SVManagerDBFunctions.UpdateModelProjectSequence(modelToBeMoved.ModelGUID, oldSeqInModels, Sqlite) Then
                        modelToBeMoved.ModelProjectSequence = oldSeqInModels
                    End If
                    If SVManagerDBFunctions.UpdateModelsModelGroupGUID(modelToBeMoved.ModelGUID, modelGroupGUID, Sqlite) Then
                        modelToBeMoved.ModelGroupGUID = modelGroupGUID
                    End If
                    ' Model below the block: with the group at 5-7 and the model at 10, models 8
                    ' and 9 move down to 9 and 10 and the model takes 8. A model already at last +
                    ' 1 keeps its place. A model whose sequence lies inside the block but outside
                    ' the group matches no branch, and nothing changes.
                    Exit Sub
                ElseIf modelToBeMoved.ModelProjectSequence > oldSeqInModels Then   ' move down

                    ' The modelToBeMoved is below modelGroupGUID
                    If modelToBeMoved.ModelProjectSequence <> oldSeqInModels + 1 Then


                        ' first, update all models whose ModelProjectSequence > oldSeqInModels 
                        ' and < mycopy.ModelProjectSequence. This is the action required by removing a model from its model group

                        For i As Integer = 0 To modelsInProject.Count - 1
                            Dim mdl As SVSFEModels.SYMENIAProjectAndModel.OneModel = modelsInProject(i)

                            If mdl.ModelProjectSequence > oldSeqInModels AndAlso mdl.ModelProjectSequence < mycopy.ModelProjectSequence _
                                AndAlso mdl.ModelGUID <> mycopy.ModelGUID Then
                                ' move it up 
                                Dim newSequence As Integer = mdl.ModelProjectSequence + 1
                                If blnDeferCommit Then
                                    mdl.ModelProjectSequence = newSequence
                                ElseIf SVManagerDBFunctions.UpdateModelProjectSequence(mdl.ModelGUID, newSequence, Sqlite) Then
                                    mdl.ModelProjectSequence = newSequence
                                End If

                            End If
                        Next
                        ' move the modelToBeMoved right below the model group

                        If blnDeferCommit Then
                            modelToBeMoved.ModelProjectSequence = oldSeqInModels + 1
                        ElseIf SVManagerDBFunctions.UpdateModelProjectSequence(modelToBeMoved.ModelGUID, oldSeqInModels + 1, Sqlite) Then
                            modelToBeMoved.ModelProjectSequence = oldSeqInModels + 1
                        End If
                    End If

                    ' set the modelgroupguid
                    If blnDeferCommit Then
                        modelToBeMoved.ModelGroupGUID = modelGroupGUID
                        Exit Sub
                    End If
                    If SVManagerDBFunctions.UpdateModelsModelGroupGUID(modelToBeMoved.ModelGUID, modelGroupGUID, Sqlite) Then
                        modelToBeMoved.ModelGroupGUID = modelGroupGUID


                    End If
                    Exit Sub

                End If
            Else    ' Removing out 
                ' first, update all models whose ModelProjectSequence > removed.ModelSeqinProject
                ' they should move up by 1
                Dim results = From s In modelsInProject
                              Where s.ModelGroupGUID = oldModelGroupGUID AndAlso s.ModelGUID <> modelToBeMoved.ModelGUID
                              Order By s.ModelProjectSequence Ascending

                'where dealing with that the target model is not in a model  group.
                For i As Integer = 0 To results.Count - 1
                    Dim mdl As SVSFEModels.SYMENIAProjectAndModel.OneModel = results(i)
                    If mdl.ModelProjectSequence > modelToBeMoved.ModelProjectSequence Then
                        Dim newSequence As Integer = mdl.ModelProjectSequence - 1
                        If blnDeferCommit Then
                            mdl.ModelProjectSequence = newSequence
                        ElseIf SVManagerDBFunctions.UpdateModelProjectSequence(mdl.ModelGUID, newSequence, Sqlite) Then
                            mdl.ModelProjectSequence = newSequence
                        End If
                    End If
                Next

                ' move the modelToBeMoved to oldSeqInModels
                If modelToBeMoved.ModelProjectSequence <> oldSeqInModels Then

                    If blnDeferCommit Then
                        modelToBeMoved.ModelProjectSequence = oldSeqInModels
                    ElseIf SVManagerDBFunctions.UpdateModelProjectSequence(modelToBeMoved.ModelGUID, oldSeqInModels, Sqlite) Then
                        modelToBeMoved.ModelProjectSequence = oldSeqInModels
                    End If
                End If

                ' set the modelgroupguid
                If blnDeferCommit Then
                    modelToBeMoved.ModelGroupGUID = modelGroupGUID
                    Exit Sub
                End If
                If SVManagerDBFunctions.UpdateModelsModelGroupGUID(modelToBeMoved.ModelGUID, modelGroupGUID, Sqlite) Then
                    modelToBeMoved.ModelGroupGUID = modelGroupGUID
                End If
            End If
        End Sub

        ''' <summary>
        ''' Empty input, which in VB includes Nothing, returns False silently. Any listed path,
        ''' wildcard or quote character, apostrophe included, shows a translated error and returns
        ''' False.
        ''' </summary>
        Public Shared Function ValidateFileName(ByVal filename As String) As Boolean
            ValidateFileName = False
            If filename = "" Then Exit Function
            If filename.Contains("\") OrElse filename.Contains("/") OrElse filename.Contains(":") OrElse filename.Contains("*") OrElse filename.Contains("?") OrElse filename.Contains("<") OrElse filename.Contains(">") OrElse filename.Contains("|") OrElse filename.Contains("""") OrElse filename.Contains("'") Then
                MessageBox.Show(GlobalSettings.language.Translate("FilenameContainsInvaildCharactor"), GlobalSettings.language.Translate("TR_FileName"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If

            Return True
        End Function

        ''' <summary>
        ''' Same character set as ValidateFileName plus "%". Nothing input throws
        ''' NullReferenceException on the first Contains.
        ''' </summary>
        Public Shared Function ValidateText(ByVal txt As String) As Boolean
            If txt.Contains("\") OrElse txt.Contains("/") OrElse txt.Contains(":") OrElse txt.Contains("*") OrElse txt.Contains("?") OrElse txt.Contains("<") OrElse txt.Contains(">") OrElse txt.Contains("|") OrElse txt.Contains("""") OrElse txt.Contains("'") OrElse txt.Contains("%") Then
                MessageBox.Show(GlobalSettings.language.Translate("TextContainsInvaildCharactor"), GlobalSettings.language.Translate("TR_Text"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Return True
        End Function

        Public Shared Function IsProjectManagerRunning() As Boolean
            ' Matches processes by name, given without the .exe extension.
            Dim runningProcesses As Process() = Process.GetProcessesByName("SVMANAGER")
            If (runningProcesses IsNot Nothing AndAlso runningProcesses.Length > 0) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Deletes any old file first, so a failed download leaves no file at savePath. Reads
        ''' exactly ContentLength bytes, so a response without a length (-1) makes ReadBytes throw
        ''' and return False through the general Catch. Timeouts return False without a message.
        ''' </summary>
        Public Shared Function DownloadOneFile(targetURL As String, savePath As String) As Boolean
            If targetURL = "" Then Return False

            If File.Exists(savePath) Then
                File.Delete(savePath)
            End If

            Try

                Dim req As WebRequest = WebRequest.Create(targetURL)
                Dim response As WebResponse = req.GetResponse
                Dim stream As Stream = response.GetResponseStream
                Dim lowBits As Integer = CInt(response.ContentLength)
                Dim Reader As New BinaryReader(stream)
                Dim wFile As FileStream = System.IO.File.Create(savePath)
                wFile.Write(Reader.ReadBytes(lowBits), 0, lowBits)

                Reader.Close()
                wFile.Close()

            Catch ex As WebException

                Select Case ex.Status
                    Case WebExceptionStatus.NameResolutionFailure, WebExceptionStatus.ConnectFailure, WebExceptionStatus.ConnectionClosed, WebExceptionStatus.KeepAliveFailure
                        ' NameResolutionFailure is thrown if the network is disabled.
                        ' ConnectFailure is thrown if the server is down.
                        ' ConnectionClosed & KeepAliveFailure are thrown if a very large file is being downloaded and the user breaks their connection.
                        MessageBox.Show(GlobalSettings.Language.Translate("Can not connect to the server, please check network connection"), GlobalSettings.Language.Translate("DownloadOneFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                    Case WebExceptionStatus.Timeout
                        Exit Select

                    Case Else
                        MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("DownloadOneFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
                Return False
            Catch ex As Exception
                MessageBox.Show(GlobalSettings.Language.Translate(ex.ToString()), GlobalSettings.Language.Translate("DownloadOneFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Probes the URL with ResourceExists before downloading, so each download sends two
        ''' requests. DownloadFile errors are not caught here, and an empty result file counts as
        ''' failure.
        ''' </summary>
        Public Shared Function DownloadOneFile_old(targetURL As String, savePath As String) As Boolean

            If targetURL = "" Then Return False

            If File.Exists(savePath) Then
                File.Delete(savePath)
            End If

            Dim webClient As New WebClient()

            ' This is to make sure that location of the executable is valid and accessible.
            If ResourceExists(targetURL) Then
                webClient.DownloadFile(targetURL, savePath)
            Else
                Return False
            End If

            If File.Exists(savePath) AndAlso My.Computer.FileSystem.GetFileInfo(savePath).Length = 0 Then
                Return False
            End If

            Return File.Exists(savePath)
        End Function

        ''' <summary>
        ''' Any response that does not throw counts as present; WebRequest throws for HTTP error
        ''' statuses, which return False. An invalid URL makes Create throw before the Try, to the
        ''' caller.
        ''' </summary>
        Public Shared Function ResourceExists(ByVal URL As String) As Boolean
            Dim request As WebRequest = WebRequest.Create(URL)
            Try
                request.GetResponse().Close()
                Return True
            Catch
                Return False
            End Try
        End Function

        ' Return a string with standardized New Line "\r\n"
        Public Shared Function StandardNewLine(ByVal str As String) As String
            ' Converts lone line feeds only when the text holds no CRLF at all: "a\nb" becomes
            ' "a\r\nb", while "a\r\nb\nc" is returned unchanged.
            If str Is Nothing Then Return Nothing
            If str.Contains(vbCrLf) = False Then
                Return str.Replace(vbLf, vbCrLf)
            Else
                Return str
            End If
        End Function

        ''' <summary>
        ''' Nothing gives an empty list. Each element goes through CSng, so a non-numeric element
        ''' throws InvalidCastException.
        ''' </summary>
        Public Shared Function ConvertArraylistToListF(ByVal ArrList As ArrayList) As List(Of Single)

            If (ArrList Is Nothing) Then
                Return New List(Of Single)
            End If

            Dim theList As New List(Of Single)(ArrList.Count)
            For i As Integer = 0 To ArrList.Count - 1
                theList.Add(CSng(ArrList(i)))
            Next

            Return theList

        End Function

        ''' <summary>
        ''' Nothing gives an empty list. Each element goes through CDbl.
        ''' </summary>
        Public Shared Function ConvertArraylistToListD(ByVal ArrList As ArrayList) As List(Of Double)
            If ArrList Is Nothing Then
                Return New List(Of Double)
            End If

            Dim theList As New List(Of Double)(ArrList.Count)
            For i As Integer = 0 To ArrList.Count - 1
                theList.Add(CDbl(ArrList(i)))
            Next

            Return theList
        End Function

        ''' <summary>
        ''' Nothing gives an empty list; large doubles may lose precision or become infinity as
        ''' Single.
        ''' </summary>
        Public Shared Function ConvertListDToListF(ByVal DList As List(Of Double)) As List(Of Single)
            If DList Is Nothing Then
                Return New List(Of Single)
            End If

            Dim theList As New List(Of Single)(DList.Count)
            For i As Integer = 0 To DList.Count - 1
                theList.Add(Convert.ToSingle(DList(i)))
            Next

            Return theList
        End Function

        ''' <summary>
        ''' Nothing gives an empty ArrayList; each double is boxed as an element.
        ''' </summary>
        Public Shared Function ConvertListDToArrayList(ByVal DList As List(Of Double)) As ArrayList

            If DList Is Nothing Then
                Return New ArrayList()
            End If

            Dim ArrList As New ArrayList(DList)

            Return ArrList

        End Function

        ''' <summary>
        ''' Produces text with "." as the decimal point whatever the current culture, using "null"
        ''' for values Validator.IsValidDouble rejects and for Double.MinValue and Double.MaxValue.
        ''' In a comma-decimal culture 1.5 prints as "1,5" and becomes "1.5". Default ToString adds
        ''' no group separators, so only the decimal mark needs replacing.
        ''' </summary>
        Public Shared Function ConvertDoubleToString(ByVal d As Double) As String
            Dim myString As String = ""

            Try
                If Validator.IsValidDouble(d) AndAlso d > Double.MinValue AndAlso d < Double.MaxValue Then
                    If Globalization.CultureInfo.CurrentCulture Is Nothing = False Then
                        If (Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = ".") Then
                            myString = d.ToString
                        Else
                            If d.ToString.Contains(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
                                myString = d.ToString.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                            Else
                                myString = d.ToString
                            End If
                        End If
                    Else
                        myString = d.ToString
                    End If
                Else
                    myString = "null" 'write the default value here
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                myString = "null"
            End Try

            Return myString

        End Function

        ''' <summary>
        ''' A Nullable with no value gives "null"; otherwise the same conversion as the Double
        ''' overload, applied to the wrapped value.
        ''' </summary>
        Public Shared Function ConvertDoubleToString(ByVal d As Nullable(Of Double)) As String
            Dim myString As String = ""

            If Not d.HasValue Then
                Return "null"
            End If

            Try
                If Validator.IsValidDouble(d.Value) AndAlso d.Value > Double.MinValue AndAlso d.Value < Double.MaxValue Then
                    If Globalization.CultureInfo.CurrentCulture Is Nothing = False Then
                        If (Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = ".") Then
                            myString = d.ToString
                        Else
                            If d.ToString.Contains(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
                                myString = d.ToString.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                            Else
                                myString = d.ToString
                            End If
                        End If
                    Else
                        myString = d.ToString
                    End If
                Else
                    myString = "null" 'write the default value here
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                myString = "null"
            End Try

            Return myString

        End Function


        ''' <summary>
        ''' The non-cloud form is a hex blob literal of ToByteArray, which stores the first three
        ''' GUID groups little-endian, so its hex order differs from the GUID's text form. The cloud
        ''' form quotes the text form.
        ''' </summary>
        Public Shared Function ConvertGUIDToSql(ByVal g As Guid, Optional isSVCloud As Boolean = False) As String
            If isSVCloud Then
                Return "'" + g.ToString + "'"
            Else
                Return "X'" + BitConverter.ToString(g.ToByteArray()).Replace("-", "") + "'"
            End If
        End Function

        ''' <summary>
        ''' Nothing or "" gives "". The cloud branch doubles backslashes before adding the new
        ''' escapes, so those added backslashes are not doubled again: it's gives it\'s. The other
        ''' branch doubles single quotes: it's gives it''s.
        ''' </summary>
        Public Shared Function ConvertEscapeSequences(ByVal isSVCloud As Boolean, ByVal [input] As String) As String
            If [input] = Nothing OrElse [input] = "" Then
                Return ""
            End If

            If isSVCloud Then
                [input] = [input].Replace("\", "\\")
                [input] = [input].Replace("'", "\'")
                [input] = [input].Replace("""", "\""") ' to Json quote string: \"
            Else
                [input] = [input].Replace("'", "''")
            End If

            Return [input]


        End Function

        ''' <summary>
        ''' Rejects a missing folder, or any path containing the Windows folder, the system folder
        ''' or a Program Files folder (plain Contains, case-sensitive). It also rejects a tree
        ''' holding any .exe at any depth. A non-empty tree is valid only if some path contains
        ''' ".svm" or ".svp", and an empty tree is valid.
        ''' </summary>
        Public Shared Function IsProjectFolderValidate(ByVal path As String, ByRef ErrMsg As String) As Boolean
            ErrMsg = ""
            Dim fileList As New List(Of String)

            If path = Nothing OrElse path = "" OrElse Not Directory.Exists(path) Then
                ErrMsg = GlobalSettings.language.Translate("TR_ProjectFolderNoExist")
                Return False
            ElseIf path.Contains(Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).FullName) OrElse
                path.Contains(Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).FullName & "\system") OrElse
                path.Contains(Environment.GetFolderPath(Environment.SpecialFolder.System)) OrElse
                path.Contains(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)) OrElse
                path.Contains(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).Replace(" (x86)", "")) Then
                ErrMsg = GlobalSettings.language.Translate("TR_ProjectFolderSystemFolder")
                Return False
            End If

            fileList.Clear()
            GetAllAccessibleFiles(path, "*.exe", fileList)
            If fileList.Count > 0 Then
                ErrMsg = GlobalSettings.language.Translate("TR_ProjectFolderExeFile")
                Return False
            End If

            fileList.Clear()
            GetAllAccessibleFiles(path, "*.*", fileList)
            If fileList.Count > 0 Then
                For Each fileName As String In fileList
                    ' The test is a substring of the full path, so a folder name containing ".svm"
                    ' also passes.
                    If fileName.Contains(".svm") OrElse fileName.Contains(".svp") Then
                        Return True
                    End If
                Next
                ErrMsg = GlobalSettings.language.Translate("TR_ProjectFolderNoSvmFile")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Adds matches in path and then walks every subfolder recursively. Exceptions from
        ''' subfolders, such as access denied, are swallowed so those subtrees are skipped, while
        ''' errors on the top-level path reach the caller.
        ''' </summary>
        Public Shared Sub GetAllAccessibleFiles(path As String, filetype As String, ByRef filelist As List(Of String))
            Dim files As String() = Directory.GetFiles(path, filetype)
            For Each filename As String In files
                filelist.Add(filename)
            Next

            Dim subfolderPaths As String() = Directory.GetDirectories(path)

            For Each subfolderPath As String In subfolderPaths
                Try
                    GetAllAccessibleFiles(subfolderPath, filetype, filelist)
                Catch ex As Exception
                End Try
            Next
        End Sub

        ' Add line coordinates to the x_values and y_values lists
        Public Shared Function Draw_Line(ByVal x1 As Double, ByVal y1 As Double,
                ByVal x2 As Double, ByVal y2 As Double,
                ByRef x_values As List(Of Double),
                ByRef y_values As List(Of Double)) As Boolean

            ' Appends both endpoints to parallel lists, so line k occupies indexes 2k and 2k + 1.
            ' Returns False without changes if either list is Nothing.
            If x_values Is Nothing OrElse y_values Is Nothing Then Return False

            x_values.Add(x1)
            x_values.Add(x2)
            y_values.Add(y1)
            y_values.Add(y2)

            Return True

        End Function
        ''' <summary>
        ''' True only if the XML has SVSXMLModel, then SYMENIA_Back_End_Model, then
        ''' svBESlopeDataSource. An unreadable file leaves xfile as Nothing, CreateNavigator throws,
        ''' and the outer Catch returns False.
        ''' </summary>
        Private Shared Function ResultsFileContainsSlopeData(filePathAndName As String) As Boolean
            Try
                Dim xfile As XPath.XPathDocument = Nothing
                Try
                    xfile = New XPath.XPathDocument(filePathAndName)
                Catch
                End Try
                Dim nav As XPath.XPathNavigator = xfile.CreateNavigator()
                If nav.MoveToChild("SVSXMLModel", "") Then
                    If nav.MoveToChild("SYMENIA_Back_End_Model", "") Then
                        If nav.MoveToChild("svBESlopeDataSource", "") Then
                            Return True
                        End If


                    End If

                End If
            Catch
            End Try

            Return False
        End Function
        ''' <summary>
        ''' Needs the output folder to exist, then tests per application before per solver. EVNERA
        ''' needs a .sva file with the model's base name that holds slope data. SVSEISMIC needs
        ''' output\ProcessFinished.txt. A FlexPDE solver needs any file in output, and GP or FEHM
        ''' needs output\ProcessFinished.txt. Other solvers leave the path as "", and
        ''' File.Exists("") returns False.
        ''' </summary>
        Public Shared Function CheckModelResultFile(ModelFullPathAndName As String, ModelOutputFolder As String, ModelApplicationID As SYMENIA_SOFTWARE, ModelSolver As SOLVER) As Boolean
            If ModelOutputFolder = Nothing OrElse Directory.Exists(ModelOutputFolder) = False Then
                Return False
            End If

            Dim outputFilePathAndName As String = ""
            If ModelApplicationID = SYMENIA_SOFTWARE.EVNERA Then
                outputFilePathAndName = Path.Combine(ModelOutputFolder, Path.GetFileName(ModelFullPathAndName).Replace(".svm", ".sva"))
                ' For SVCloud, it need more additional check for evnera.
                Return File.Exists(outputFilePathAndName) AndAlso ResultsFileContainsSlopeData(outputFilePathAndName)
            ElseIf ModelApplicationID = SYMENIA_SOFTWARE.SVSEISMIC Then
                outputFilePathAndName = Path.Combine(ModelOutputFolder, "output")
                If Not Directory.Exists(outputFilePathAndName) Then
                    Return False
                End If
                outputFilePathAndName = Path.Combine(outputFilePathAndName, "ProcessFinished.txt")
                Return File.Exists(outputFilePathAndName)  'The files in the output folder
            End If

            Select Case ModelSolver
                Case SOLVER.FlexPDE
                    outputFilePathAndName = Path.Combine(ModelOutputFolder, "output")
                    If Not Directory.Exists(outputFilePathAndName) Then
                        Return False
                    End If
                    Dim DirInfo As New DirectoryInfo(outputFilePathAndName)
                    Return DirInfo.GetFiles.Length > 0  'The files in the output folder
                Case SOLVER.GP, SOLVER.FEHM
                    outputFilePathAndName = Path.Combine(ModelOutputFolder, "output", "ProcessFinished.txt")
            End Select

            Return File.Exists(outputFilePathAndName)
        End Function

        ''' <summary>
        ''' simple check if ModelOutputFolder has acumesh files
        ''' </summary>
        ''' <param name="ModelOutputFolder"></param>
        ''' <param name="theModel"></param>
        ''' <returns></returns>
        Public Shared Function CheckSvseismicModelResultFile(ModelOutputFolder As String, theModel As Model.LanroRenModel) As Boolean
            ' True when output\<title>.dat exists, with the title taken from the output settings'
            ' AcuMesh record. Every missing piece along the way (folder, model data, SVSeismic
            ' flag, settings or record) returns False.
            If ModelOutputFolder = Nothing OrElse Directory.Exists(ModelOutputFolder) = False Then
                Return False
            End If
            If theModel Is Nothing OrElse theModel.svFEModelDataSource Is Nothing OrElse theModel.svFEModelDataSource.HasSVSeismic() = False Then
                Return False
            End If
            Dim outputFilePathAndName As String = Path.Combine(ModelOutputFolder, "output")
            If Not Directory.Exists(outputFilePathAndName) Then
                Return False
            End If
            If theModel.svFEModelDataSource.OutputSettings Is Nothing Then
                Return False
            End If
            Dim plotSetting As GeneralDEF.PLOT_SETTINGS = theModel.svFEModelDataSource.OutputSettings.Get_AcuMeshRecord()
            If plotSetting Is Nothing Then
                Return False
            End If
            outputFilePathAndName = Path.Combine(outputFilePathAndName, plotSetting.Title & ".dat")
            Return File.Exists(outputFilePathAndName)  'The files in the output folder

        End Function

        ' Check (1) the input model or project, and (2) the result file if the model has a result
        ' return true if (1) file exists and (2) the result file exists
        Public Shared Function CheckModelResultFile_IncludeGTWRStatus(ModelFullPathAndName As String, ModelOutputFolder As String, ModelApplicationID As SYMENIA_SOFTWARE, ModelSolver As SOLVER) As Boolean
            ' The model file must exist. For GP and FEHM the first line of ProcessFinished.txt
            ' goes through CBool, so "True", "False" or a number decides the result. For SEISMIC
            ' the first line must contain "Run Time". A blank first line, or a conversion error
            ' after its message box, falls to the final File.Exists, which is then True. For
            ' EVNERA the output folder itself is not checked.
            If ModelFullPathAndName = Nothing OrElse File.Exists(ModelFullPathAndName) = False Then
                Return False
            End If

            Dim outputFilePathAndName As String = ""

            If ModelApplicationID = SYMENIA_SOFTWARE.EVNERA Then
                outputFilePathAndName = Path.Combine(ModelOutputFolder, Path.GetFileName(ModelFullPathAndName).Replace(".svm", ".sva"))
                ' For SVCloud, it needs an additional check for evnera.
                Return File.Exists(outputFilePathAndName)
            End If

            Dim reader As StreamReader

            Select Case ModelSolver
                Case SOLVER.FlexPDE
                    outputFilePathAndName = Path.Combine(ModelOutputFolder, "output")
                    If Not Directory.Exists(outputFilePathAndName) Then
                        Return False
                    End If
                    Dim DirInfo As New DirectoryInfo(outputFilePathAndName)
                    Return DirInfo.GetFiles.Length > 0  'The files in the output folder
                Case SOLVER.GP, SOLVER.FEHM
                    outputFilePathAndName = Path.Combine(ModelOutputFolder, "output", "ProcessFinished.txt")
                    Try
                        If File.Exists(outputFilePathAndName) Then
                            reader = New StreamReader(outputFilePathAndName)
                            Dim line As String = reader.ReadLine()
                            reader.Close()
                            If line IsNot Nothing AndAlso line.Trim() <> "" Then
                                Return CBool(line.Trim())
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Case SOLVER.SEISMIC
                    outputFilePathAndName = Path.Combine(ModelOutputFolder, "output", "ProcessFinished.txt")
                    Try
                        If File.Exists(outputFilePathAndName) Then
                            reader = New StreamReader(outputFilePathAndName)
                            Dim line As String = reader.ReadLine()
                            reader.Close()
                            If line IsNot Nothing AndAlso line.Trim() <> "" Then
                                Return line.Trim().Contains("Run Time")
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
            End Select
            Return File.Exists(outputFilePathAndName)

        End Function

        ''' <summary>
        ''' Creates the input and output folders, and the result folder when enablePEST is set, if
        ''' they are missing; CreateDirectory also makes missing parents. Any failure returns False.
        ''' </summary>
        Public Shared Function CreateInputOutputFolders(svDataSource As SYMENIAFrontEndModelSource, Optional enablePEST As Boolean = False) As Boolean
            Try
                If enablePEST Then
                    Dim resultFolder As String = svDataSource.GlobalModelSettings.Result_Files_Path
                    If Not Directory.Exists(resultFolder) Then Directory.CreateDirectory(resultFolder)
                End If

                Dim inputFolder As String = svDataSource.GlobalModelSettings.Get_InputFolderPath()
                If Not Directory.Exists(inputFolder) Then Directory.CreateDirectory(inputFolder)

                Dim outputFolder As String = svDataSource.GlobalModelSettings.Get_OutputFolderPath()
                If Not Directory.Exists(outputFolder) Then Directory.CreateDirectory(outputFolder)

                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' strPath must end with a separator because the folder names are appended directly.
        ''' ProcessFinished.txt is deleted before the prompt, so even after Cancel the result checks
        ''' above see no finished marker. The prompt appears only for interactive runs when the
        ''' configuration doesn't allow deleting without asking.
        ''' </summary>
        Public Shared Function ClearPreviousInputOutputFiles(ByVal strPath As String, ByVal blnBatchRun As Boolean, defaultMsgTitle As String, Optional enablePEST As Boolean = False) As Boolean

            Try
                Dim subFolder As String = ""
                If (enablePEST) Then
                    subFolder = "PEST sub-folder "
                End If
                If Directory.Exists(strPath & "output") Then
                    If IO.File.Exists(strPath & "output\ProcessFinished.txt") Then
                        IO.File.Delete(strPath & "output\ProcessFinished.txt")
                    End If
                    ' Used blnSilent to avoid user interaction if it's a projectManager batch run.
                    ' Also check if user defined whether we can delete solver input and output files.
                    If Not blnBatchRun AndAlso Not SYMENIA_Config.DeleteIOFileOnAnalysis Then
                        If MessageBox.Show(subFolder & GlobalSettings.Language.Translate("TR_SolverInputAndOutputFilesWillBeDeleted") & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_ToKeepTheExistingFilesCreateANewModelUsingSaveAs"), defaultMsgTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
                            Return False
                        End If
                    End If

                    ' The output folder goes to the Recycle Bin, with dialogs shown only for
                    ' errors.
                    My.Computer.FileSystem.DeleteDirectory(strPath & "output", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                End If

                'Reset input file like .dat, .grf, .flow so an unsaved change
                ' will not go to solver.
                If Directory.Exists(strPath & "input") Then
                    ' The input folder is removed without any prompt, so the next run writes fresh
                    ' solver input.
                    My.Computer.FileSystem.DeleteDirectory(strPath & "input", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Creates the mesh folder if it is missing; any failure returns False.
        ''' </summary>
        Public Shared Function CreateMeshFolder(svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Try
                Dim meshFolder As String = svDataSource.GlobalModelSettings.Get_MeshFolderPath()
                If Not Directory.Exists(meshFolder) Then Directory.CreateDirectory(meshFolder)

                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Adds "surface N\" under the mesh folder, for example "surface 2\" when surfaceIndex is
        ''' 2, and only if the mesh folder already exists. Otherwise nothing is created, but True is
        ''' still returned.
        ''' </summary>
        Public Shared Function CreateMeshSurfaceFolder(svDataSource As SYMENIAFrontEndModelSource, surfaceIndex As Integer) As Boolean
            Try
                Dim meshFolder As String = svDataSource.GlobalModelSettings.Get_MeshFolderPath()
                If Directory.Exists(meshFolder) Then
                    Directory.CreateDirectory(meshFolder & "surface " & surfaceIndex & "\")
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Unlike the input and output folders, the mesh folder is deleted permanently rather than
        ''' recycled.
        ''' </summary>
        Public Shared Function ClearPreviousMeshFiles(ByVal strPath As String) As Boolean

            Try
                If Directory.Exists(strPath & "mesh") Then
                    My.Computer.FileSystem.DeleteDirectory(strPath & "mesh", Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Sorts a copy, so the caller's list keeps its order. An empty list throws
        ''' ArgumentOutOfRangeException. NaN sorts below every number, so it is returned only when
        ''' every element is NaN.
        ''' </summary>
        Public Shared Function GetMaxValueFromListD(ByVal aList As List(Of Double)) As Double
            Dim sortedList As New List(Of Double)
            sortedList.AddRange(aList)
            sortedList.Sort()
            Return sortedList(sortedList.Count - 1)

        End Function

        ''' <summary>
        ''' Only the first character changes, using current-culture rules; "abc" gives "Abc".
        ''' Nothing and "" are returned as given.
        ''' </summary>
        Public Shared Function UppercaseFirstLetter(ByVal val As String) As String
            ' Test for nothing or empty.
            If String.IsNullOrEmpty(val) Then
                Return val
            End If

            ' Convert to character array.
            Dim array() As Char = val.ToCharArray

            ' Uppercase first character.
            array(0) = Char.ToUpper(array(0))

            ' Return new string.
            Return New String(array)
        End Function

        ''' <summary>
        ''' Check File Path name and file name
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        ''' <remarks>This function is to check the invalid characters in file name including full path name and file name.</remarks>
        Public Shared Function IsValidFileNameOrPath(ByVal name As String) As Boolean
            ' Determines if there are bad characters in the name
            If name Is Nothing Then Return False
            ' Tests against the invalid file-name set, which includes "\", "/" and ":", so a full
            ' path such as C:\a\b.svm returns False. Nothing also returns False.
            For Each badChar As Char In System.IO.Path.GetInvalidFileNameChars()
                If InStr(name, badChar) > 0 Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Uses a 259-character buffer. A zero result from the API raises Win32Exception with the
        ''' last error code.
        ''' </summary>
        Public Shared Function GetShortPathFromLongPath(path As String) As String
            Dim shortPath As New Text.StringBuilder(259)
            If GetShortPathName(path, shortPath, CUInt(shortPath.Capacity)) = 0 Then
                Throw New Win32Exception()
            End If
            Return shortPath.ToString()
        End Function

        ''' <summary>
        ''' Every character outside printable ASCII (space to tilde) becomes "_", so "Modèle" gives
        ''' "Mod_le". A surrogate pair gives two underscores.
        ''' </summary>
        Public Shared Function GetModelControllerFilenameFromModelID(modelID As String) As String
            Return System.Text.RegularExpressions.Regex.Replace(modelID, "[^\u0020-\u007E]", "_")
        End Function

        ''' <summary>
        ''' Returns a unchanged when Validator.ValidateVWC accepts its current-culture text, and 0
        ''' otherwise.
        ''' </summary>
        Public Shared Function ReInitialPercentageValue(ByVal a As Double) As Double
            If Validator.ValidateVWC(a.ToString) Then
                Return a
            End If
            Return 0.0
        End Function

        ''' <summary>
        ''' True when the bounding box lies inside the longitude and latitude limits, spans less
        ''' than 2 units on both axes, and its midpoint is more than 3 units from (0, 0). Points
        ''' spread from 0 to 50 fail the span test.
        ''' </summary>
        Public Shared Function AreCoordsLikelyLatLong(ByVal points As IEnumerable(Of Vec2)) As Boolean
            ' Gets the bounding box of the points and via basic intuition guesses if they are actually valid lat/long coordinates.
            Dim bb As New BoundingBox2d
            For Each p As Vec2 In points
                bb.Combine(p)
            Next
            Return bb.MinX > -180 AndAlso bb.MaxX < 180 AndAlso bb.MinY > -90 AndAlso bb.MaxY < 90 AndAlso
                bb.DeltaX < 2 AndAlso bb.DeltaY < 2 AndAlso bb.Midpoint.DistanceTo(0, 0) > 3
        End Function

        ''' <summary>
        ''' Looks for PLAXISLE.exe in the current working directory first, then LANROREN.exe in the
        ''' install path. The argument is wrapped in quotes and started without the shell. If no
        ''' executable is found, or starting it fails, arg is handed to Process.Start so the shell
        ''' opens it with its file association.
        ''' </summary>
        Public Shared Sub OpenLanroRenWithPathArg(arg As String, Optional otherArgs As String = "")
            Dim exePath As String = "PLAXISLE.exe"
            If Not File.Exists(exePath) Then
                exePath = SYMENIA_Config.GetRenleLorInstallPath() & "\LANROREN.exe"
                exePath = Path.Combine(SYMENIA_Config.GetRenleLorInstallPath(), exePath)
            End If

            If File.Exists(exePath) Then
                Dim success As Boolean = False
                Try
                    Dim officeProcess As New Process()
                    officeProcess.StartInfo.FileName = exePath
                    officeProcess.StartInfo.Arguments = """" & arg & """" & " " & otherArgs
                    officeProcess.StartInfo.UseShellExecute = False
                    officeProcess.Start()
                    success = True
                Catch ex As Exception
                End Try
                If Not success Then
                    Process.Start(arg)
                End If
            Else
                Process.Start(arg)
            End If
        End Sub

        ''' <summary>
        ''' Returns the current time as reported by the SVCloud5 server
        ''' </summary>
        Public Shared Function GetServerTime() As Date
            ' Reads the whole response from GlobalSettings.ServerTimeURL and converts it with
            ' CDate under the current culture. Any failure returns Nothing, which for a Date is
            ' the default value DateTime.MinValue.
            Try
                Dim client As New WebClient()
                If client.IsBusy Then client.CancelAsync()
                Dim stream As Stream = client.OpenRead(New Uri(GlobalSettings.ServerTimeURL))
                Dim reader As New StreamReader(stream)
                Dim serverTime As Date = CDate(reader.ReadToEnd())
                stream.Close()
                reader.Close()
                client.Dispose()
                Return serverTime
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The data structure for the JSON data returned by BUDDI service at runtime.
        ''' The JSON is deserialized into the following class object.
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable> Public Class BUDDIURL
            ''' <summary>
            ''' JSON shape {"resultInfo": {"resultCount", "message"}, "result": {"url"}}; Json.NET
            ''' matches property names case-insensitively by default.
            ''' </summary>
            Public Property resultInfo As RESULTINFO_
            Public Property result As RESULT_

            <Serializable> Public Class RESULTINFO_
                Public Property resultCount As Integer
                Public Property message As String
            End Class

            <Serializable> Public Class RESULT_
                Public Property url As String
            End Class
        End Class

        ''' <summary>
        ''' The member order must match the urlName array in OpenBUDDIURL, whose entries are picked
        ''' by this enum's integer value; a new member needs a name at the same position.
        ''' </summary>
        Public Enum BUDDI_URL
            RENLELOR_URL_BRAND
            RENLELOR_URL_COMMUNITIES
            RENLELOR_URL_WIKI
            RENLELOR_URL_SUPPORT
            RENLELOR_URL_MANUAL
            RENLELOR_FEED_NEWS
            RENLELOR_FEED_COMMUNITIES
            RENLELOR_FEED_EVENTS
        End Enum

        ''' <summary>
        ''' Use BUDDI service to get dynamic update on LANROREN URL and certain RSS news feed  URL
        ''' </summary>
        ''' <param name="url">target url type in RENLELOR_URL</param>
        ''' <returns>The target url</returns>
        ''' <remarks>Region code is not required for URL and set default value as "en-US"</remarks>
        Public Shared Async Function OpenBUDDIURL(url As BUDDI_URL, Optional region As String = "") As Task(Of String)
            ' Sends the service URL with url and region query values (region is inserted without
            ' escaping). A URL is returned only when resultCount is exactly 1; any error,
            ' including a reply without resultInfo, gives "".
            Dim urlName As String() = {"RENLELOR.url.brand",
                                       "RENLELOR.url.communities",
                                       "RENLELOR.url.wiki",
                                       "RENLELOR.url.support",
                                       "RENLELOR.url.manual",
                                       "RENLELOR.feed.news",
                                       "RENLELOR.feed.communities",
                                       "RENLELOR.feed.events"}

            Dim result As String = ""
            Try
                Using BUDDISearch As New HttpClient()
                    Dim deserialize As BUDDIURL = JsonConvert.DeserializeObject(Of BUDDIURL)(Await BUDDISearch.GetStringAsync(String.Format(GlobalSettings.BUDDIServiceURL & "?url={0}&region={1}", urlName(url), region)))
                    If (deserialize.resultInfo.resultCount = 1) Then result = deserialize.result.url
                End Using
            Catch ex As Exception
                ' ignore BUDDI server error here
            End Try

            Return result
        End Function

    End Class
End Namespace
