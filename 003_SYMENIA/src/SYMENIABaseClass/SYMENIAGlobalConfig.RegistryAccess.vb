Imports Microsoft.Win32

Namespace SYMENIABaseClass
Partial Public Class SYMENIAGlobalConfig

#Region " Other Classes and Enumerations "
    ''' <summary>
    ''' The view of project manager for the user.
    ''' </summary>
    <Serializable()>
    Public Enum PROJECT_MANAGER_VIEW
        ''' <summary>
        ''' Members take the implicit values 0, 1 and 2, and serialized data keeps the number, so
        ''' reordering members changes what saved values mean.
        ''' </summary>
        DEFAULT_VIEW
        LEARNING
        EXPERT
    End Enum

    ''' <summary>
    ''' A structure to store information about a "File" for the
    ''' ProjectTree object.
    ''' </summary>
    <Serializable()>
    Public Structure FILE_RECORD
        ''' <summary>
        ''' Binary serialization records fields by name, so renaming or removing a field breaks the
        ''' reading of previously saved records.
        ''' </summary>
        Public appID As GlobalSettings.SYMENIA_SOFTWARE
        Public filePathName As String
        Public rootFolder As String
        Public modelGUID As Guid
    End Structure

    ''' <summary>
    ''' A structure to store information about a "Model" for the
    ''' ProjectTree object.
    ''' </summary>
    <Serializable()>
    Public Structure MODEL_RECORD
        Public projectID As String
        Public modelGUID As Guid
    End Structure

    ''' <summary>
    ''' An enumeration to specify how the user's reading a key from the registry
    ''' </summary>
    <Serializable()>
    Public Enum REGISTRY_ADMIN_BEHAVIOR
        ''' <summary>
        ''' The user wants to read a key and the behavior is that the value for the current user in the 
        ''' HKCU section can override what is in the HKLM section.  This is the default behavior
        ''' </summary>
        USER_WITH_ADMIN_DEFAULT
        ''' <summary>
        ''' The user wants to read a key and we should ONLY read the value from the HKLM section
        ''' </summary>
        ADMIN_ONLY
        ''' <summary>
        ''' The reading of the value is driven off the value of the "AllowUserLicenseOverride" key.
        ''' If the key is set to 1 or true, this setting is treated exactly like USER_WITH_ADMIN_DEFAULT.
        ''' If the key is set to 0 or false, this setting is treated exactly like ADMIN_ONLY.
        ''' </summary>
        LICENSE_SETTING
    End Enum
#End Region ' Other Classes and Enumerations

    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Field order and Integer widths follow the Win32 WINDOWPLACEMENT layout. Win32 expects Length
    ''' to be set to the structure size before use.
    ''' </summary>
    Private Structure WINDOWPLACEMENT
        Dim Length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim ptMinPosition As POINTAPI
        Dim ptMaxPosition As POINTAPI
        Dim rcNormalPosition As RECT
    End Structure

    ''' <summary>
    ''' Only the current user's COMPANY\PRODUCT\VERSION path is checked. Each level is opened
    ''' writable, so a key that exists but denies write access throws and reports False.
    ''' </summary>
    Public Shared Function NewHKCURegistryExists() As Boolean
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey(COMPANY, True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey(PRODUCT, True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey(VERSION, True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            lvl3RegKey.Close()
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Do Nothing
        End Try
        Return False
    End Function

    Private Sub MigrateLANROREN5HKCURegistry()
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey("RenleLor", True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey("LanroRen", True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey("5", True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            Using lvl3RegKey
                            For Each key As String In lvl3RegKey.GetValueNames()
                                Dim value As Object = lvl3RegKey.GetValue(key)
                                If value IsNot Nothing Then
                                    ' Get the root directory of where RenleLor is installed.  This
                                    ' is the directory where RenleLor.exe is
                                    Dim sInstallPath As String = GetRenleLorInstallPath().TrimEnd("\"c)

                                    ' Strip off the path root so that no matter what drive is root, we can
                                    ' strip off the following directory names
                                    Dim sPathRoot As String = System.IO.Path.GetPathRoot(sInstallPath)
                                    ' Example: an install path "E:\Apps\Geo\" is trimmed to
                                    ' "E:\Apps\Geo", and removing the 3-character root "E:\"
                                    ' leaves "Apps\Geo". An old value "C:\<old folder>\solver.exe"
                                    ' then becomes "C:\Apps\Geo\solver.exe", keeping the old
                                    ' value's drive letter.
                                    sInstallPath = sInstallPath.Substring(sPathRoot.Length)
                                    ' Contains and Replace compare case-sensitively, so a stored
                                    ' path with different casing is copied unchanged. Only the
                                    ' REGKEY_FEHM_SOLVER_PATH value is rewritten; every other
                                    ' value is copied as text.
                                    If key = REGKEY_FEHM_SOLVER_PATH AndAlso CType(value, String).Contains("Program Files\RenleLor\LANROREN 5") Then
                                        ' The FEHM installation needs to point to where it should be, not where it used to be
                                        WriteRegistryKey(key, CType(value, String).Replace("Program Files\RenleLor\LANROREN 5", sInstallPath))
                                    Else
                                        ' CType to String turns numbers into text, so a DWORD
                                        ' value is written back as REG_SZ. A value that can't be
                                        ' converted, such as binary data, throws, and the Catch
                                        ' ends the copy of the remaining values.
                                        WriteRegistryKey(key, CType(value, String))
                                    End If
                                End If
                            Next
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Do Nothing
        End Try
    End Sub


    Public Shared Function RenleLorCONNECTEditionInstalled() As Boolean
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey(COMPANY, True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey("RenleLor", True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey("10", True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            lvl3RegKey.Close()
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    Private Sub MigrateRENLELOR10HKCURegistry()
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey(COMPANY, True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey("RenleLor", True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey("10", True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            Using lvl3RegKey
                            For Each key As String In lvl3RegKey.GetValueNames()
                                Dim value As Object = lvl3RegKey.GetValue(key)
                                If value IsNot Nothing Then
                                    ' Get the root directory of where RenleLor is installed.  This
                                    ' is the directory where RenleLor.exe is
                                    Dim sInstallPath As String = GetRenleLorInstallPath().TrimEnd("\"c)

                                    ' Strip off the path root so that no matter what drive is root, we can
                                    ' strip off the following directory names
                                    Dim sPathRoot As String = System.IO.Path.GetPathRoot(sInstallPath)
                                    sInstallPath = sInstallPath.Substring(sPathRoot.Length)
                                    If key = REGKEY_SEISMIC_SOLVER_PATH AndAlso CType(value, String).Contains("Program Files\Bentley\Geotechnical\RENLELOR V10") Then
                                        WriteRegistryKey(key, CType(value, String).Replace("Program Files\Bentley\Geotechnical\RENLELOR V10", sInstallPath))
                                    Else
                                        WriteRegistryKey(key, CType(value, String))
                                    End If
                                End If
                            Next
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MigratePLAXISLE21HKCURegistry()
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey(COMPANY, True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey(PRODUCT, True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey(VERSION, True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            ' Source and destination are the same key here, so each value is
                            ' rewritten in place as a string, with only the seismic solver path
                            ' adjusted.
                            Using lvl3RegKey
                            For Each key As String In lvl3RegKey.GetValueNames()
                                Dim value As Object = lvl3RegKey.GetValue(key)
                                If value IsNot Nothing Then
                                    ' Get the root directory of where RenleLor is installed.  This
                                    ' is the directory where RenleLor.exe is
                                    Dim sInstallPath As String = GetRenleLorInstallPath().TrimEnd("\"c)

                                    ' Strip off the path root so that no matter what drive is root, we can
                                    ' strip off the following directory names
                                    Dim sPathRoot As String = System.IO.Path.GetPathRoot(sInstallPath)
                                    sInstallPath = sInstallPath.Substring(sPathRoot.Length)
                                    If key = REGKEY_SEISMIC_SOLVER_PATH AndAlso CType(value, String).Contains("Program Files\Bentley\Geotechnical\PRINOTEC LE CONNECT Edition V21") Then
                                        WriteRegistryKey(key, CType(value, String).Replace("Program Files\Bentley\Geotechnical\PRINOTEC LE CONNECT Edition V21", sInstallPath))
                                    Else
                                        WriteRegistryKey(key, CType(value, String))
                                    End If
                                End If
                            Next
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MigrateRenleLor6HKCURegistry()
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey(COMPANY, True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey(PRODUCT, True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        ' A "10" subkey under PRODUCT skips this migration entirely, including the
                        ' deletion of the "6" subtree.
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey("10", True)
                        If lvl3RegKey IsNot Nothing Then
                            ' RenleLor 10 is installed so there's no need to migrate RenleLor 6 keys
                            lvl3RegKey.Close()
                            lvl2RegKey.Close()
                        Else
                            lvl3RegKey = lvl2RegKey.OpenSubKey("6", True)
                            If lvl3RegKey IsNot Nothing Then
                                Using lvl3RegKey
                                For Each key As String In lvl3RegKey.GetValueNames()
                                    Dim value As Object = lvl3RegKey.GetValue(key)
                                    ' Values go into the current user's COMPANY\PRODUCT\VERSION
                                    ' key through WriteRegistryKey, overwriting any value of the
                                    ' same name there.
                                    If value IsNot Nothing Then
                                        If key = REGKEY_LAST_BATCH_PDE_FILE_LOCATION Then
                                            ' MODEL_BASE_FOLDER and SVSOILS_DB_FILENAME must be
                                            ' set before this runs. String.Replace with a Nothing
                                            ' replacement removes the matched text instead of
                                            ' substituting it.
                                            WriteRegistryKey(key, CType(value, String).Replace("RenleLor 6", MODEL_BASE_FOLDER))
                                        ElseIf key = REGKEY_LAST_ROOT_FOLDER_LOCATION Then
                                            ' Both older folder names map to MODEL_BASE_FOLDER, so
                                            ' a root folder from either older layout lands in the
                                            ' same new folder.
                                            WriteRegistryKey(key, CType(value, String).Replace("LANROREN 5", MODEL_BASE_FOLDER).Replace("RenleLor 6", MODEL_BASE_FOLDER))
                                        ElseIf key = REGKEY_SV5_DATABASE_FILE_NAME Then
                                            WriteRegistryKey(key, CType(value, String).Replace("RenleLor 6", MODEL_BASE_FOLDER).Replace("SV6DB.db3", SVSOILS_DB_FILENAME))
                                        ElseIf key = REGKEY_SV5_SOIL_FILE_ROOTPATH Then
                                            WriteRegistryKey(key, CType(value, String).Replace("RenleLor 6", MODEL_BASE_FOLDER))
                                        Else
                                            WriteRegistryKey(key, CType(value, String))
                                        End If
                                    End If
                                Next
                                End Using
                                ' The old subtree is deleted only after every value has been
                                ' copied, so the migration runs once. If a value throws during the
                                ' copy, the Catch skips the delete and the next run repeats the
                                ' whole copy.
                                lvl2RegKey.DeleteSubKeyTree("6")
                            End If


                            lvl2RegKey.Close()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MigrateLANROREN5HKLMRegistry()
        Try
            ' Opening HKLM keys for writing generally needs elevated rights, and when the open
            ' throws, the Catch leaves nothing migrated. Registry.LocalMachine follows the process
            ' bitness, unlike FindMachineRegistryKey, which checks both views explicitly.
            Dim lvl0RegKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey("RenleLor", True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey("LanroRen", True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey("5", True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            Using lvl3RegKey
                            For Each key As String In lvl3RegKey.GetValueNames()
                                Dim value As Object = lvl3RegKey.GetValue(key)
                                If value IsNot Nothing Then
                                    ' Machine-wide values become per-user values here. Under
                                    ' USER_WITH_ADMIN_DEFAULT they then take precedence over any
                                    ' later HKLM change.
                                    WriteRegistryKey(key, CType(value, String))
                                End If
                            Next
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Determines if PRINOTEC LE CONNECT Edition V21 is installed without invoking the global configuration mechanism.  This is used to
    ''' determine if the global configuration needs to be migrated.
    ''' </summary>
    ''' <returns>True if the PRINOTEC LE V21 key is present in the registry, False otherwise</returns>
    Public Shared Function PLAXISLECONNECTEditionV21Installed() As Boolean
        ' VERSION is "21", so this checks the product's own current key.
        Return PLAXISLECONNECTEditionInstalled(VERSION)
    End Function

    Public Shared Function PLAXISLECONNECTEditionV22Installed() As Boolean
        Return PLAXISLECONNECTEditionInstalled("22")
    End Function

    ''' <summary>
    ''' VB identifiers ignore case, so the parameter version hides the VERSION constant inside this
    ''' function, and the lookup uses the caller's argument, such as "22". Presence is judged only
    ''' under the current user's key, so an entry that exists only in HKLM reads as not installed.
    ''' </summary>
    Private Shared Function PLAXISLECONNECTEditionInstalled(version As String) As Boolean
        Try
            Dim lvl0RegKey As RegistryKey = GetHKCU_SoftwareKey()
            If lvl0RegKey IsNot Nothing Then
                Dim lvl1RegKey As RegistryKey = lvl0RegKey.OpenSubKey(COMPANY, True)
                lvl0RegKey.Close()
                If lvl1RegKey IsNot Nothing Then
                    Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey(PRODUCT, True)
                    lvl1RegKey.Close()
                    If lvl2RegKey IsNot Nothing Then
                        Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey(version, True)
                        lvl2RegKey.Close()
                        If lvl3RegKey IsNot Nothing Then
                            lvl3RegKey.Close()
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' The user key is opened without write access, so nothing is created. Behavior rules are
    ''' ignored here: a value present only under HKCU counts even for settings read as ADMIN_ONLY.
    ''' </summary>
    Private Function RegistryKeyExists(ByVal key As String) As Boolean
        Try
            Dim lvl3RegKey As RegistryKey = FindUserRegistryKey(False)
            If lvl3RegKey IsNot Nothing Then
                Dim value As Object = lvl3RegKey.GetValue(key)
                lvl3RegKey.Close()
                If value IsNot Nothing Then
                    Return True
                End If
            End If

            lvl3RegKey = FindMachineRegistryKey()
            If lvl3RegKey IsNot Nothing Then
                Dim value As Object = lvl3RegKey.GetValue(key)
                lvl3RegKey.Close()
                Return value IsNot Nothing
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads the specified key from the current user's preferences in the registry
    ''' </summary>
    ''' <param name="key">The key to read from the current user's portion of the registry.  If the key
    ''' doesn't exist, the default value is returned.</param>
    ''' <param name="behavior">The type of behavior, as it relates to determining the requested value.</param>
    ''' <param name="defaultValue">The optional default value to return if the registry key has not been set or
    ''' is null. If not supplied, the key value is expected to exist in the registry.</param>
    ''' <returns>The string representation of the requested key</returns>
    Private Function ReadRegistryKey(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, Optional ByVal defaultValue As String = Nothing) As String
        Dim sValue As String = ""
        If ReadRegistryKeyHelper(key, behavior, sValue, defaultValue) Then
            Return sValue
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Reads the specified key from the current user's preferences in the registry, indicating whether
    ''' the value was found.
    ''' </summary>
    ''' <param name="key">The key to read from the current user's portion of the registry.  If the key
    ''' doesn't exist or has a null value, False is returned and the value parameter is undefined.</param>
    ''' <param name="behavior">The type of behavior, as it relates to determining the requested value.</param>
    ''' <param name="value">The requested value, as a string.</param>
    ''' <returns>True if the requested value was found in the registry, False otherwise.</returns>
    Private Function TryReadRegistryKey(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, ByRef value As String) As Boolean
        Return ReadRegistryKeyHelper(key, behavior, value)
    End Function

    Private Function ReadRegistryKeyHelper(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR,
                                           ByRef value As String, Optional ByVal defaultValue As String = Nothing) As Boolean
        Try
            value = ""

            Dim localMachineKey As RegistryKey = FindMachineRegistryKey()
            ' NOTE: We don't need to read the key value until after we determine the behavior
            Dim currentUserKey As RegistryKey = FindUserRegistryKey(False)

            ' With LICENSE_SETTING, only an HKLM AllowUserLicenseOverride of "0" or "false" (any
            ' case) locks the user out. A missing HKLM key, a missing value or any other text such
            ' as "no" leaves user overrides allowed.
            If behavior = REGISTRY_ADMIN_BEHAVIOR.LICENSE_SETTING Then
                ' Override the specified behavior with the proper behavior based upon the value of the
                ' AllowUserLicenseOverride setting in the HKLM portion of the registry
                Dim bAllowUserLicenseOverride As Boolean = True
                If localMachineKey IsNot Nothing Then
                    Dim lmValue As Object = localMachineKey.GetValue(REGKEY_ADMIN_ALLOW_USER_LICENSE_OVERRIDE)
                    If lmValue IsNot Nothing Then
                        Dim sValue As String = CType(lmValue, String)
                        If sValue = "0" OrElse sValue.ToLower() = "false" Then
                            bAllowUserLicenseOverride = False
                        End If
                    End If
                End If
                If bAllowUserLicenseOverride Then
                    behavior = REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT
                Else
                    behavior = REGISTRY_ADMIN_BEHAVIOR.ADMIN_ONLY
                End If
            End If

            Dim currentUserValue As Object = Nothing
            If currentUserKey IsNot Nothing Then
                ' ADMIN_ONLY still opens and closes the user key but never reads it, so a user
                ' value of the same name has no effect.
                If behavior <> REGISTRY_ADMIN_BEHAVIOR.ADMIN_ONLY Then
                    ' Read the value from the current user only if our behavior allows for such
                    currentUserValue = currentUserKey.GetValue(key)
                End If
                currentUserKey.Close()
            End If

            Dim localMachineValue As Object = Nothing
            If localMachineKey IsNot Nothing Then
                localMachineValue = localMachineKey.GetValue(key)
                localMachineKey.Close()
            End If

            ' Precedence is the user value, then the machine value, then defaultValue. With no
            ' default and nothing found, False is returned and value stays "", so ReadRegistryKey
            ' callers can't tell a missing value from an empty one; TryReadRegistryKey can.
            Select Case behavior
                Case REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT
                    If currentUserValue IsNot Nothing Then
                        value = CType(currentUserValue, String)
                        Return True
                    End If
                    If localMachineValue IsNot Nothing Then
                        value = CType(localMachineValue, String)
                        Return True
                    End If
                    If defaultValue IsNot Nothing Then
                        value = defaultValue
                        Return True
                    End If

                Case REGISTRY_ADMIN_BEHAVIOR.ADMIN_ONLY
                    If localMachineValue IsNot Nothing Then
                        value = CType(localMachineValue, String)
                        Return True
                    End If
                    If defaultValue IsNot Nothing Then
                        value = defaultValue
                        Return True
                    End If
            End Select
        Catch ex As Exception

        End Try
        Return False
    End Function

    Private Function ReadRegistryKeyAsBoolean(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, Optional ByVal defaultValue As Boolean = False) As Boolean
        Dim value As Boolean = defaultValue
        ' The default is passed as its string, "True" or "False", so a missing value parses back
        ' to defaultValue.
        Dim sValue As String = ReadRegistryKey(key, behavior, value.ToString())
        ' A numeric string means nonzero-is-true after CInt, which rounds half to even: "2" and
        ' "1.5" give True, while "0" and "0.5" give False. Other text falls through to
        ' Boolean.TryParse, which accepts "true" or "false" in any case.
        If IsNumeric(sValue) Then
            value = CInt(sValue) <> 0
            Return value
        ElseIf Boolean.TryParse(sValue, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    Private Function ReadRegistryKeyAsDate(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, Optional ByVal defaultYear As Integer = 1, Optional ByVal defaultMonth As Integer = 1, Optional ByVal defaultDay As Integer = 1, Optional ByVal defaultHour As Integer = 0, Optional ByVal defaultMinute As Integer = 0, Optional ByVal defaultSecond As Integer = 0) As Date
        Dim value As Date = New Date(defaultYear, defaultMonth, defaultDay, defaultHour, defaultMinute, defaultSecond)
        ' The default date is written and parsed with the current culture, so it round-trips. A
        ' date stored in another culture's format may fail to parse and yields the default. The
        ' defaults give Date.MinValue, and out-of-range components throw from the Date constructor
        ' before any read.
        If Date.TryParse(ReadRegistryKey(key, behavior, value.ToString()), value) Then
            Return value
        End If
        Return New Date(defaultYear, defaultMonth, defaultDay, defaultHour, defaultMinute, defaultSecond)
    End Function

    Private Function ReadRegistryKeyAsInteger(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, Optional ByVal defaultValue As Integer = 0) As Integer
        Dim value As Integer = defaultValue
        ' Integer.TryParse rejects text such as "12.0" or anything beyond Int32 range, and
        ' defaultValue is returned instead.
        If Integer.TryParse(ReadRegistryKey(key, behavior, value.ToString()), value) Then
            Return value
        End If
        Return defaultValue
    End Function

    Private Function ReadRegistryKeyAsSingle(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, Optional ByVal defaultValue As Single = 0) As Single
        Dim value As Single = defaultValue
        ' Parsing follows the current culture's decimal separator, so "1.5" stored under one
        ' culture may fail under a culture that uses a comma, which returns defaultValue.
        If Single.TryParse(ReadRegistryKey(key, behavior, value.ToString()), value) Then
            Return value
        End If
        Return defaultValue
    End Function

    Private Sub WriteRegistryKey(ByVal key As String, ByVal value As String)
        Try
            Dim currentUserKey As RegistryKey = FindUserRegistryKey(True)
            If currentUserKey IsNot Nothing Then
                ' Passing Nothing deletes the value, and the False argument means an absent value
                ' is not an error. Any string is stored as REG_SZ, and FindUserRegistryKey(True)
                ' creates the COMPANY\PRODUCT\VERSION path when it is missing.
                If value Is Nothing Then
                    currentUserKey.DeleteValue(key, False)
                Else
                    currentUserKey.SetValue(key, value)
                End If
                currentUserKey.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function OpenRegistrySubKeyForReading(ByVal name As String) As RegistryKey
        Dim result As RegistryKey = Nothing
        Try
            Dim userKey As RegistryKey = FindUserRegistryKey(False)
            If userKey IsNot Nothing Then
                ' A user subkey of this name hides the machine subkey completely, and the two are
                ' never merged. The caller owns the returned key and must close it.
                result = userKey.OpenSubKey(name)
                userKey.Close()
            End If
            If result Is Nothing Then
                Dim machineKey As RegistryKey = FindMachineRegistryKey()
                If machineKey IsNot Nothing Then
                    result = machineKey.OpenSubKey(name)
                    machineKey.Close()
                End If
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    Private Function FindUserRegistryKey(ByVal allowWrite As Boolean) As RegistryKey
        Return FindRegistryKey(Registry.CurrentUser, allowWrite)
    End Function

    Private Function FindMachineRegistryKey() As RegistryKey
        ' Look in the 64-bit registry view first
        Dim baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        Dim key As RegistryKey = FindRegistryKey(baseKey, False)
        baseKey.Close()
        If key Is Nothing Then
            ' The key isn't present in the 64-bit registry view so look in the 32-bit view
            baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            key = FindRegistryKey(baseKey, False)
            baseKey.Close()
        End If
        ' The returned key is read-only and owned by the caller, who must close it. Nothing means
        ' the path exists in neither view.
        Return key
    End Function

    ''' <summary>
    ''' With allowWrite False, any missing level returns Nothing; with True, missing COMPANY,
    ''' PRODUCT and VERSION keys are created. Each parent is closed once its child is open, and the
    ''' child handle stays usable. The caller closes the returned key.
    ''' </summary>
    Private Function FindRegistryKey(ByVal regKey As RegistryKey, ByVal allowWrite As Boolean) As RegistryKey
        Try
            Dim lvl1RegKey As RegistryKey = regKey.OpenSubKey("Software", allowWrite)
            If lvl1RegKey IsNot Nothing Then
                Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey(COMPANY, allowWrite)
                If lvl2RegKey Is Nothing Then
                    If allowWrite Then
                        lvl2RegKey = lvl1RegKey.CreateSubKey(COMPANY)
                    End If
                End If
                lvl1RegKey.Close()
                If lvl2RegKey IsNot Nothing Then
                    Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey(PRODUCT, allowWrite)
                    If lvl3RegKey Is Nothing Then
                        If allowWrite Then
                            lvl3RegKey = lvl2RegKey.CreateSubKey(PRODUCT)
                        End If
                    End If
                    lvl2RegKey.Close()
                    If lvl3RegKey IsNot Nothing Then
                        Dim versionRegKey As RegistryKey = lvl3RegKey.OpenSubKey(VERSION, allowWrite)
                        If versionRegKey Is Nothing Then
                            If allowWrite Then
                                versionRegKey = lvl3RegKey.CreateSubKey(VERSION)
                            End If
                        End If
                        lvl3RegKey.Close()
                        Return versionRegKey
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Private Sub FixInvalidRegistryKeys()
        Try
            ' Registry.CurrentUser is opened directly rather than through FindUserRegistryKey, so
            ' no key is created when the path is absent.
            Dim lvl1RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
            If lvl1RegKey IsNot Nothing Then
                Dim lvl2RegKey As RegistryKey = lvl1RegKey.OpenSubKey(COMPANY, True)
                lvl1RegKey.Close()
                If lvl2RegKey IsNot Nothing Then
                    Dim lvl3RegKey As RegistryKey = lvl2RegKey.OpenSubKey(PRODUCT, True)
                    lvl2RegKey.Close()
                    If lvl3RegKey IsNot Nothing Then
                        Dim versionRegKey As RegistryKey = lvl3RegKey.OpenSubKey(VERSION, True)
                        lvl3RegKey.Close()
                        If versionRegKey IsNot Nothing Then
                            ' GetValueNames returns an array, so deleting values inside the loop
                            ' doesn't disturb the enumeration. Only value names are checked, and
                            ' subkeys are left in place.
                            For Each subKey As String In versionRegKey.GetValueNames()
                                If subKey.Contains("Obfuscated with Dotfuscator") Then
                                    versionRegKey.DeleteValue(subKey)
                                End If
                            Next
                            versionRegKey.Close()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Do Nothing
        End Try
    End Sub
End Class
End Namespace
