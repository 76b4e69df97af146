' Stores per-user settings in the Windows registry and finds and launches companion executables.
' Collections (name/value pairs and root folder names) are written under subkeys of the key from
' FindUserRegistryKey. Single flags and numbers go through the shared ReadRegistryKey,
' ReadRegistryKeyAsBoolean and ReadRegistryKeyAsInteger helpers, each with a fallback default. The
' registry writers here catch every exception and ignore it, so a failure partway through can
' leave partial data and the caller is never told. Solver paths are taken from a stored value
' first and from shell open-command registrations second, then written back so later reads find
' them directly.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SYMENIABaseClass
Partial Public Class SYMENIAGlobalConfig

    ''' <summary>
    ''' Replaces the whole stored connection set with the dictionary's pairs. Every value and subkey
    ''' under the connections key is deleted first, then pair n goes into subkey "n" as one value
    ''' named after the pair's key. For example, two entries produce subkeys "0" and "1", each
    ''' holding a single name/data value. Subkeys follow the dictionary's enumeration order.
    ''' </summary>
    Private Sub WriteRegistryKeySensemetricsConnections(ByVal connections As Dictionary(Of String, String))

        Try
            ' Opened writable because subkeys are created and deleted beneath it.
            Dim rkApp As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rkApp IsNot Nothing Then
                Dim rk As Microsoft.Win32.RegistryKey = rkApp.OpenSubKey(REGKEY_SENSEMETRICS_CONNECTIONS, True)

                If rk Is Nothing Then
                    rk = rkApp.CreateSubKey(REGKEY_SENSEMETRICS_CONNECTIONS)
                End If

                ' The parent is closed once the child handle exists; the child handle stays usable
                ' on its own.
                rkApp.Close()

                If rk IsNot Nothing Then

                    ' first, clear any existing connections
                    For Each valueName As String In rk.GetValueNames()
                        rk.DeleteValue(valueName)
                    Next
                    ' Whole subkey trees from an earlier, longer set are removed, so writing fewer
                    ' pairs leaves no stale numbered entries behind.
                    For Each subKeyName As String In rk.GetSubKeyNames()
                        rk.DeleteSubKeyTree(subKeyName)
                    Next
                    Dim cnt As Integer = 0
                    For Each pair In connections
                        Dim pairKey As Microsoft.Win32.RegistryKey = rk.OpenSubKey(cnt.ToString(), True)
                        If pairKey Is Nothing Then
                            pairKey = rk.CreateSubKey(cnt.ToString())
                        End If
                        ' key is connection to sensemetrics server
                        ' value is user key to find files on the sensemetrics server
                        pairKey.SetValue(pair.Key, pair.Value)
                        ' The counter advances once per pair, so subkey names run 0, 1, 2 with no
                        ' gaps.
                        cnt += 1
                        pairKey.Close()
                    Next

                    rk.Close()
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads the numbered-subkey layout that WriteRegistryKeySiteDefinitions produces. Every value
    ''' in every subkey becomes one dictionary entry, with the value name as key and its data
    ''' converted by CStr. If the same value name appears in two subkeys, Add throws, and the catch
    ''' returns whatever was collected up to that point. A missing key or any other error gives an
    ''' empty or partial dictionary, never Nothing.
    ''' </summary>
    Private Function ReadRegistryKeySiteDefinitions() As Dictionary(Of String, String)

        Dim definitions As New Dictionary(Of String, String)

        Try

            ' A Nothing result is treated as "no stored definitions".
            Dim rk As Microsoft.Win32.RegistryKey = OpenRegistrySubKeyForReading(REGKEY_SITE_DEFINITIONS)

            If rk IsNot Nothing Then

                Dim keys As String() = rk.GetSubKeyNames

                For Each key In keys
                    Dim connection As Microsoft.Win32.RegistryKey = rk.OpenSubKey(key)

                    If connection IsNot Nothing Then

                        Dim values As String() = connection.GetValueNames

                        For Each value In values
                            Dim val = CStr(connection.GetValue(value))
                            definitions.Add(value, val)
                        Next

                        ' Each subkey handle is closed before the next one is opened.
                        connection.Close()

                    End If
                Next
                rk.Close()
            End If

        Catch ex As Exception
        End Try

        Return definitions

    End Function

    ''' <summary>
    ''' Writes in the same clear-then-renumber layout as the connection writer. Reading the result
    ''' back through ReadRegistryKeySiteDefinitions reproduces the dictionary, as long as value
    ''' names are unique.
    ''' </summary>
    Private Sub WriteRegistryKeySiteDefinitions(ByVal definitions As Dictionary(Of String, String))

        Try
            Dim rkApp As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rkApp IsNot Nothing Then
                Dim rk As Microsoft.Win32.RegistryKey = rkApp.OpenSubKey(REGKEY_SITE_DEFINITIONS, True)

                If rk Is Nothing Then
                    rk = rkApp.CreateSubKey(REGKEY_SITE_DEFINITIONS)
                End If

                rkApp.Close()

                If rk IsNot Nothing Then

                    ' first, clear any existing definitions
                    For Each valueName As String In rk.GetValueNames()
                        rk.DeleteValue(valueName)
                    Next
                    For Each subKeyName As String In rk.GetSubKeyNames()
                        rk.DeleteSubKeyTree(subKeyName)
                    Next
                    Dim cnt As Integer = 0
                    For Each pair In definitions
                        Dim pairKey As Microsoft.Win32.RegistryKey = rk.OpenSubKey(cnt.ToString(), True)
                        If pairKey Is Nothing Then
                            pairKey = rk.CreateSubKey(cnt.ToString())
                        End If
                        pairKey.SetValue(pair.Key, pair.Value)
                        cnt += 1
                        pairKey.Close()
                    Next

                    rk.Close()
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Root folders are stored as value names only, so the returned array is just those names; the
    ''' data is never read. The result is an empty array, not Nothing, when the key is absent or
    ''' reading fails.
    ''' </summary>
    Private Function ReadRegistryKeyRootFolders() As String()

        ' Upper bound -1 makes a zero-length array, which is the result on every failure path.
        Dim st(-1) As String

        Try

            Dim rk As Microsoft.Win32.RegistryKey = OpenRegistrySubKeyForReading(REGKEY_ROOT_FOLDERS)

            If rk IsNot Nothing Then
                st = rk.GetValueNames
                rk.Close()
            End If

        Catch ex As Exception
        End Try

        Return st

    End Function

    ''' <summary>
    ''' Adds each folder as a value name with empty string data. Unlike the dictionary writers,
    ''' nothing is deleted first, so existing names stay and the stored set only grows. A repeated
    ''' name just overwrites its own empty value.
    ''' </summary>
    Private Sub WriteRegistryKeyRootFolders(ByVal defaults As String())

        Try

            Dim rkApp As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rkApp IsNot Nothing Then

                Dim rk As Microsoft.Win32.RegistryKey = rkApp.OpenSubKey(REGKEY_ROOT_FOLDERS, True)

                If rk Is Nothing Then
                    rk = rkApp.CreateSubKey(REGKEY_ROOT_FOLDERS)
                End If

                rkApp.Close()

                If rk IsNot Nothing Then

                    ' A Nothing array throws here, and the catch turns the whole call into a
                    ' no-op.
                    For Each def In defaults

                        rk.SetValue(def, "")

                    Next

                    rk.Close()

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the default database path from the per-user application data folder, one level above
    ''' the versioned folder.
    ''' </summary>
    Private Function ReadRegistryKeyProjectDatabaseName() As String

        Dim def As String = Application.UserAppDataPath()
        def = def.Substring(0, def.LastIndexOf(IO.Path.DirectorySeparatorChar))

        ' The joined path is passed only as the fallback, used when no value is stored under the
        ' key.
        Return ReadRegistryKey(REGKEY_PROJECT_DATABASE_NAME, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, def & "\" & DB_FILENAME)

    End Function


    ''' <summary>
    ''' The False fallback matches the writer, which deletes the value rather than storing False.
    ''' </summary>
    Private Function ReadRegistryKeyQAQC() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_QAQC, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    ''' <summary>
    ''' Only True is stored, as the text "True" written directly on the user key. False deletes the
    ''' value with throwOnMissingValue set to False, so clearing a flag that is already absent does
    ''' no harm. Later reads then fall back to the default False.
    ''' </summary>
    Private Sub WriteRegistryKeyQAQC(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_QAQC, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_QAQC, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function ReadRegistryKeySolveCoupledModel() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_SOLVECOUPLEDMODEL, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    ''' <summary>
    ''' Uses the same scheme: store "True", delete on False.
    ''' </summary>
    Private Sub WriteRegistryKeySolveCoupledModel(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_SOLVECOUPLEDMODEL, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_SOLVECOUPLEDMODEL, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function ReadRegistryKeyResolveCoupledModel() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_RESOLVECOUPLEDMODEL, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Sub WriteRegistryKeyResolveCoupledModel(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_RESOLVECOUPLEDMODEL, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_RESOLVECOUPLEDMODEL, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub


    Private Function ReadRegistryKeyProjectOrdering() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PROJECTORDERING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Sub WriteRegistryKeyProjectOrdering(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_PROJECTORDERING, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_PROJECTORDERING, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function ReadRegistryKeyModelOrdering() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_MODELORDERING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Sub WriteRegistryKeyModelOrdering(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_MODELORDERING, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_MODELORDERING, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function ReadRegistryKeyModelGrouping() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_MODELGROUPING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Sub WriteRegistryKeyModelGrouping(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_MODELGROUPING, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_MODELGROUPING, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function ReadRegistryKeyQuietMode() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_QUIET_MODE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Sub WriteRegistryKeyQuietMode(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_QUIET_MODE, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_QUIET_MODE, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Function ReadRegistryKeyShowUpdate() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_SHOW_UPDATES, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Sub WriteRegistryKeyShowUpdate(ByVal enabled As Boolean)

        Try
            Dim rk As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)

            If rk IsNot Nothing Then

                If enabled Then
                    rk.SetValue(REGKEY_SHOW_UPDATES, enabled.ToString)
                Else
                    rk.DeleteValue(REGKEY_SHOW_UPDATES, False)
                End If

                rk.Close()

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The integer readers below differ only in key and fallback. The fallback is what a profile
    ''' with no stored value gets.
    ''' </summary>
    Private Function ReadRegistryKeySystemIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_SYSTEM_ID_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 2)
    End Function

    Private Function ReadRegistryKeyTypeIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TYPE_ID_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeyUnitIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_UNIT_ID_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeyTimeUnitPlanIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TIME_UNIT_ID_PLAN_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 3)
    End Function

    Private Function ReadRegistryKeyTimeUnitAxiIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TIME_UNIT_ID_AXI_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 3)
    End Function

    Private Function ReadRegistryKeyTimeUnit1DHIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TIME_UNIT_ID_1DH_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 3)
    End Function

    Private Function ReadRegistryKeyTimeUnit1DVIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TIME_UNIT_ID_1DV_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 3)
    End Function

    Private Function ReadRegistryKeyTimeUnit2DIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TIME_UNIT_ID_2D_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 3)
    End Function

    Private Function ReadRegistryKeyTimeUnit3DIDDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_TIME_UNIT_ID_3D_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 3)
    End Function

    Private Function ReadRegistryKeyLargeStrain1DDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_LARGE_STRAIN_1D_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeyLargeStrain2DDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_LARGE_STRAIN_2D_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeyLargeStrain3DDefault() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_LARGE_STRAIN_3D_LAST, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    ''' <summary>
    ''' Falls back to True, so this flag reads as on until a value is stored.
    ''' </summary>
    Private Function ReadRegistryKeySVDesignerShowNewGeometry() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_SVD_SHOW_NEW_GEOMETRY, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeySVDesignerLastCreateGeometry() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_SVD_LAST_CREATE_GEOMETRY, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeyLanroRenLastCreateArtwork() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_SVO_LAST_CREATE_ARTWORK, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeySVDesignerLastCreateArtwork() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_SVD_LAST_CREATE_ARTWORK, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeySVDesignerOpenModelAfterCreation() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_SVD_OPEN_MODEL_AFTER_CREATION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeyShowGlobalOffset() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_SHOW_GLOBAL_OFFSETS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Function ReadRegistryKeyShowOverlays() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_SHOW_OVERLAYS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeyAutoSaveInterval() As Integer
        ' The fallback here is negative (-10), so a profile with no stored interval reads a
        ' below-zero number.
        Return ReadRegistryKeyAsInteger(REGKEY_AUTO_SAVE_INTERVAL, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, -10)
    End Function

    Private Function ReadRegistryKeyAllowZoomResetOnDoubleClick() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_ALLOW_ZOOM_RESET_ON_DOUBLE_CLICK, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    ''' <summary>
    ''' Reads the machine-wide "Common Documents" entry from the Explorer shell-folder key,
    ''' returning "" when it can't be read.
    ''' </summary>
    Public ReadOnly Property CommonDocumentsDirectory() As String
        Get
            Dim rk As Microsoft.Win32.RegistryKey = Nothing
            Dim value As String = ""

            Try
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", False)
                ' If the key or value is missing, calling ToString on Nothing throws, and the
                ' catch sets the empty result.
                value = rk.GetValue("Common Documents").ToString()

            Catch ex As Exception
                value = ""
            Finally
                ' The Finally closes the key on both the success and failure paths.
                If rk IsNot Nothing Then
                    rk.Close()
                End If
            End Try

            Return value
        End Get
    End Property

    ''' <summary>
    ''' Takes the default value of a file class's open-command key; if that default value is empty,
    ''' the separately stored path becomes the fallback. Returns "" when the key is absent or the
    ''' extracted text isn't an existing file.
    ''' </summary>
    Private Function GetFlexPDE6Path() As String

        Dim rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("FlexPDE6.Graphics\\shell\\Open\\command")
        If rk IsNot Nothing Then
            Dim value As String = rk.GetValue("", ReadRegistryKeyFlexPDEPath()).ToString()
            rk.Close()

            ' Two command shapes are handled. One ends with a switch and a quoted placeholder,
            ' which is exactly 8 characters, and those are cut off: C:\x\app.exe /v "%1" becomes
            ' C:\x\app.exe. Otherwise everything from the first space on is dropped, so an
            ' unquoted path containing spaces is cut short and fails the existence check.
            If value.EndsWith(" /v ""%1""") Then
                value = value.Substring(0, value.Length - 8)
            Else
                value = value.Split(" "c)(0)
            End If

            If IO.File.Exists(value) Then
                Return value
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as the version-6 method, but against a differently named file class. When the
    ''' command ends with the quoted placeholder, a fixed count of trailing characters is cut, then
    ''' surrounding quotes are trimmed before the existence check.
    ''' </summary>
    Private Function GetFlexPDE7Path() As String

        Dim rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("FlexPDE7 Graphics\\shell\\Open\\command")
        If rk IsNot Nothing Then
            Dim value As String = rk.GetValue("", ReadRegistryKeyFlexPDEPath()).ToString()
            rk.Close()

            If value.EndsWith(" ""%1""") Then
                value = value.Substring(0, value.Length - 8)
            End If
            value = value.Trim(""""c)

            If IO.File.Exists(value) Then
                Return value
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Tries three sources in order: the stored path, then the version-7 registration, then the
    ''' version-6 one. File.Exists returns False for Nothing, so a missing stored value falls
    ''' through to the next source. When a file is found, its path and version are written back.
    ''' When none is found, nothing is written and the old values stay.
    ''' </summary>
    Public Sub SetFlexPDEPath()
        Dim path As String = ReadRegistryKey(REGKEY_FLEXPDE_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        If Not IO.File.Exists(path) Then
            path = GetFlexPDE7Path()
            If Not IO.File.Exists(path) Then
                path = GetFlexPDE6Path()
            End If
        End If
        If IO.File.Exists(path) Then
            ' The version is the single character right after the last occurrence of the
            ' seven-character name token. A path containing token6\bin yields 6. With no token, or
            ' the token at the very end, 7 is kept. A non-digit in that position makes CInt throw
            ' out of this method.
            Dim pdeindex As Integer = path.LastIndexOf("FlexPDE")
            Dim version As Integer = 7
            If pdeindex <> -1 AndAlso path.Length > pdeindex + 7 Then
                version = CInt(path.Substring(pdeindex + 7, 1))
            End If
            WriteRegistryKey(REGKEY_FLEXPDE_PATH, path)
            WriteRegistryKey(REGKEY_FLEXPDE_VERSION, version.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Writes the path back with a fixed version "3" only when it names an existing file, and
    ''' returns whether it did.
    ''' </summary>
    Public Function SetFEHMPath() As Boolean
        Dim path As String = ReadRegistryKeyFEHMSolverPath()
        If IO.File.Exists(path) Then
            WriteRegistryKey(REGKEY_FEHM_SOLVER_PATH, path)
            WriteRegistryKey(REGKEY_FEHM_VERSION, "3")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Follows the same pattern as SetFEHMPath, using its own path and version keys.
    ''' </summary>
    Public Function SetSEISMICPath() As Boolean
        Dim path As String = ReadRegistryKeySEISMICSolverPath()
        If IO.File.Exists(path) Then
            WriteRegistryKey(REGKEY_SEISMIC_SOLVER_PATH, path)
            WriteRegistryKey(REGKEY_SEISMIC_VERSION, "3")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks in the 64-bit registry view first and the 32-bit view second, so an install registered
    ''' under either view is found. The key path ends with the major software version. The key's
    ''' default value is the result, and the running executable's folder is the fallback if neither
    ''' key or value exists.
    ''' </summary>
    Public Function GetRenleLorInstallPath() As String
        Dim programPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim rk = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Dim rk2 = rk.OpenSubKey(LANROREN_REGPATH + GlobalSettings.SoftwareVersionMajor)
        If rk2 Is Nothing Then
            rk.Close()
            rk = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            rk2 = rk.OpenSubKey(LANROREN_REGPATH + GlobalSettings.SoftwareVersionMajor)
        End If
        If rk2 IsNot Nothing Then
            programPath = rk2.GetValue("", programPath).ToString()
            rk2.Close()
        End If
        ' rk holds whichever base key the lookup ended on; the 64-bit one is already closed if the
        ' lookup switched views.
        rk.Close()
        Return programPath
    End Function

    ''' <summary>
    ''' Empty names are skipped because passing Nothing to SHAddToRecentDocs clears the whole
    ''' recent-documents list, which is what ClearWindowsMRU relies on.
    ''' </summary>
    Public Sub AddFileToWindowsMRU(ByVal fileName As String)
        If Not String.IsNullOrEmpty(fileName) Then
            SHAddToRecentDocs(3UI, fileName)
        End If
    End Sub
    Public Sub ClearWindowsMRU()
        SHAddToRecentDocs(3UI, Nothing)
    End Sub

    ''' <summary>
    ''' Length must be set before GetWindowPlacement, which requires the structure size. A showCmd
    ''' of 2 is the Win32 minimized state, so 9 (restore) brings the window back to its normal size;
    ''' otherwise 5 (show) keeps the current placement.
    ''' </summary>
    Public Sub ShowWindowAndRestoreIfMinimized(ByVal hWnd As IntPtr)
        Dim wpc As New WINDOWPLACEMENT
        wpc.Length = System.Runtime.InteropServices.Marshal.SizeOf(wpc)
        GetWindowPlacement(hWnd, wpc)

        ' Brought to the foreground before the show call, whatever its minimized state.
        SetForegroundWindow(hWnd)
        If wpc.showCmd = 2 Then
            ShowWindow(hWnd, 9)
        Else
            ShowWindow(hWnd, 5)
        End If
    End Sub

    ''' <summary>
    ''' Checks the .vshost-suffixed process name first, then the plain name, and only the first
    ''' match is considered. An existing instance with a main window is activated instead of
    ''' starting another.
    ''' </summary>
    Public Sub OpenManagerWindow()
        Dim processes = Process.GetProcessesByName("PLAXISLEManager.vshost")
        If processes.Length = 0 OrElse processes(0).MainWindowHandle = IntPtr.Zero Then
            processes = Process.GetProcessesByName("PLAXISLEManager")
        End If
        If processes.Length > 0 AndAlso processes(0).MainWindowHandle <> IntPtr.Zero Then
            ShowWindowAndRestoreIfMinimized(processes(0).MainWindowHandle)
            Exit Sub
        End If

        Dim p As New Process
        p.StartInfo.FileName = "PLAXISLEManager.exe"
        p.StartInfo.Arguments = "/noquickstart"

        ' The bare file name is checked against the current working directory, then the running
        ' executable's folder, then the registered install path.
        If Not IO.File.Exists(p.StartInfo.FileName) Then
            p.StartInfo.FileName = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\PLAXISLEManager.exe"
        End If

        If Not IO.File.Exists(p.StartInfo.FileName) Then
            p.StartInfo.FileName = GetRenleLorInstallPath() & "\PLAXISLEManager.exe"
        End If
        If Not IO.File.Exists(p.StartInfo.FileName) Then
            ' When all three locations fail, the user is told and no process starts.
            MessageBox.Show("Cannot find file PLAXISLEManager.exe", "Launch Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' With UseShellExecute off, the executable is started directly from the resolved full
        ' path.
        p.StartInfo.UseShellExecute = False
        p.Start()
    End Sub

    ''' <summary>
    ''' Same find-or-launch sequence for a second executable, started without arguments.
    ''' </summary>
    Public Sub OpenSV5Window()
        Dim processes = Process.GetProcessesByName("RenlelorSoils.vshost")
        If processes.Length = 0 OrElse processes(0).MainWindowHandle = IntPtr.Zero Then
            processes = Process.GetProcessesByName("RenlelorSoils")
        End If
        If processes.Length > 0 AndAlso processes(0).MainWindowHandle <> IntPtr.Zero Then
            ShowWindowAndRestoreIfMinimized(processes(0).MainWindowHandle)
            Exit Sub
        End If

        Dim p As New Process
        p.StartInfo.FileName = "RenlelorSoils.exe"

        If Not IO.File.Exists(p.StartInfo.FileName) Then
            p.StartInfo.FileName = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\RenlelorSoils.exe"
        End If

        If Not IO.File.Exists(p.StartInfo.FileName) Then
            p.StartInfo.FileName = GetRenleLorInstallPath() & "\RenlelorSoils.exe"
        End If

        If Not IO.File.Exists(p.StartInfo.FileName) Then
            MessageBox.Show("Cannot find file RenlelorSoils.exe", "Launch Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        p.StartInfo.UseShellExecute = False
        p.Start()
    End Sub

End Class
End Namespace
