' Reads and writes per-user application settings in the registry for a partial configuration
' class. Most readers pass a setting name, the USER_WITH_ADMIN_DEFAULT behavior and a hard-coded
' fallback to the shared ReadRegistryKey helpers and return their result unchanged. Enum-valued
' readers parse the stored text and fall back to their default when parsing fails. List-valued
' settings are stored either as one string of space-separated or double-quoted tokens, or as
' numbered subkeys of name/value pairs, and each writer produces the format its reader parses.
' Methods with a Try block swallow exceptions and return a default or whatever was collected
' before the failure.
Imports System.Drawing.Printing
Imports NLog
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.GlobalSettings
Imports SYMENIA.Utilities


Namespace SYMENIABaseClass
Partial Public Class SYMENIAGlobalConfig
    ''' <summary>
    ''' The default is set before the Try because its ToString is also the fallback text passed to
    ''' ReadRegistryKey, so a missing value parses back to DXF. Enum.Parse is case-sensitive here
    ''' and throws on an unknown name, which the Catch turns back into DXF. A numeric string such as
    ''' "42" parses without error even if no member has that value.
    ''' </summary>
    Private Function ReadRegistryKeyLastImportFileTypeObject() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.DXF
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_OBJECT, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.DXF
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same pattern as the object reader, but the grid fallback is TBL.
    ''' </summary>
    Private Function ReadRegistryKeyLastImportFileTypeGrid() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.TBL
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_GRID, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.TBL
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same pattern, with THREEDS as the mesh fallback.
    ''' </summary>
    Private Function ReadRegistryKeyLastImportFileTypeMesh() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.THREEDS
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_MESH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.THREEDS
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The polygon, polyline, region and scatter readers share one pattern and all fall back to
    ''' TEXT_ARRAY, each under its own setting name.
    ''' </summary>
    Private Function ReadRegistryKeyLastImportFileTypePolygon() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_POLYGON, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Try
        Return result
    End Function

    Private Function ReadRegistryKeyLastImportFileTypePolyline() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_POLYLINE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Try
        Return result
    End Function

    Private Function ReadRegistryKeyLastImportFileTypeRegion() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_REGION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Try
        Return result
    End Function

    Private Function ReadRegistryKeyLastImportFileTypeScatter() As GeometryNode.GEOMETRY_FILE_TYPE
        Dim result As GeometryNode.GEOMETRY_FILE_TYPE = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        Try
            result = [Enum].Parse(GetType(GeometryNode.GEOMETRY_FILE_TYPE), ReadRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_SCATTER, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, result.ToString))
        Catch ex As Exception
            result = GeometryNode.GEOMETRY_FILE_TYPE.TEXT_ARRAY
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Thumbnail generation is off unless the setting says otherwise.
    ''' </summary>
    Private Function ReadRegistryKeyThumbnailFlagEnable() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_THUMBNAILS_GENERATE_FLAG, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    ''' <summary>
    ''' Parses a space-separated list of integers, so "10 20 30" gives {10, 20, 30}.
    ''' RemoveEmptyEntries lets repeated spaces pass. A missing or empty value gives an empty array.
    ''' CInt rounds decimals to even, so "2.5" becomes 2. A token that is not numeric throws, and
    ''' the Catch then returns only the integers parsed before it. For example, "10 abc 30" gives
    ''' {10}.
    ''' </summary>
    Private Function ReadRegistryKeyQuickStartSizing() As Integer()
        Dim result As New List(Of Integer)
        Try
            Dim entries As String = ReadRegistryKey(REGKEY_QUICKSTART_SIZING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
            If Not String.IsNullOrEmpty(entries) Then
                Dim values As String() = entries.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To values.Length - 1
                    result.Add(CInt(values(i)))
                Next
            End If
        Catch ex As Exception
            '   nothing here
        End Try
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Writes straight to the writable user key instead of going through WriteRegistryKey. Only an
    ''' array of exactly six values is stored, so {1,2,3,4,5,6} becomes "1 2 3 4 5 6". Any other
    ''' length leaves the old value in place, although the key is still opened and closed. The
    ''' reader accepts any count, so this length rule exists only on the write side.
    ''' </summary>
    Private Sub WriteRegistryKeyQuickStartSizing(ByVal values As Integer())
        Try
            Dim user_key As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)
            If user_key IsNot Nothing Then
                If values.Length = 6 Then
                    user_key.SetValue(REGKEY_QUICKSTART_SIZING, String.Format("{0} {1} {2} {3} {4} {5}", values(0), values(1), values(2), values(3), values(4), values(5)))
                End If
                user_key.Close()
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    Private Function ReadRegistryKeyQuickStartHideDistribution() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_QUICKSTART_HIDE_DISTRIBUTION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    ''' <summary>
    ''' The prompt readers below default to True, so each prompt shows until its setting is stored
    ''' as false.
    ''' </summary>
    Private Function ReadRegistryKeyPromptManagerV3Welcome() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PROMPT_MANAGER_V3_WELCOME, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeyPromptToMigrateLANROREN5() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PROMPT_MIGRATE_LANROREN5, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeyPromptToMigrateRENLELOR10() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PROMPT_MIGRATE_RENLELOR10, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeyPromptToMigratePLAXISLE21() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PROMPT_MIGRATE_PLAXISLE21, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    Private Function ReadRegistryKeyPromptToRemoveLegacyPublicModels() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PROMPT_REMOVE_LEGACY_PUBLIC_MODELS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
    End Function

    ''' <summary>
    ''' The migration-done flags default to False, meaning not yet migrated.
    ''' </summary>
    Private Function ReadRegistryKeyRenleLor10DBMigrated() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_RENLELOR10_DB_MIGRATED, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Function ReadRegistryKeyPLAXISLE21DBMigrated() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_PLAXISLE21_DB_MIGRATED, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    ''' <summary>
    ''' A missing version reads as 0.
    ''' </summary>
    Private Function ReadRegistryKeyPublicModelVersion() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_PUBLIC_MODEL_VERSION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    ''' <summary>
    ''' The fallback is built on the root of the drive that holds Program Files. With Program Files
    ''' on drive C, GetDirectoryRoot gives "C:\" and the relative data path is appended to it.
    ''' </summary>
    Private Function ReadRegistryKeySV4ImportPath() As String
        Return ReadRegistryKey(REGKEY_SV4_IMPORT_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, System.IO.Directory.GetDirectoryRoot(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)) & "symenia\renlelor\data\")
    End Function

    Private Function ReadRegistryKeySV5DatabaseFileName() As String
        ' The fallback sits in the user's Documents folder (SpecialFolder.Personal), under
        ' MODEL_BASE_FOLDER.
        Return ReadRegistryKey(REGKEY_SV5_DATABASE_FILE_NAME, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & MODEL_BASE_FOLDER & "\" & SVSOILS_DB_FILENAME)
    End Function

    Private Function ReadRegistryKeySV5SoilFileRootPath() As String
        Return ReadRegistryKey(REGKEY_SV5_SOIL_FILE_ROOTPATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & MODEL_BASE_FOLDER)
    End Function

    Private Function ReadRegistryKeySV5SoilCloudSyncTime() As String
        ' The value is returned as text, and "2" is used when it is absent. Callers must convert
        ' it themselves.
        Return ReadRegistryKey(REGKEY_SV5_CLOUD_SYNC_TIME, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, "2")
    End Function

    Private Function ReadRegistryKeyFEHMSolverPath() As String
        ' The fallback argument is computed before ReadRegistryKey runs, so GetRenleLorInstallPath
        ' is called even when a stored path exists.
        Return ReadRegistryKey(REGKEY_FEHM_SOLVER_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, GetRenleLorInstallPath() & "\FEHM.exe")
    End Function

    Private Function ReadRegistryKeyFEHMEnabled() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_FEHM_ENABLED, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Function ReadRegistryKeySEISMICVersion() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_SEISMIC_VERSION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 1)
    End Function

    Private Function ReadRegistryKeySEISMICSolverPath() As String
        ' Same fallback construction as the FEHM path, but with a Seismic subfolder.
        Return ReadRegistryKey(REGKEY_SEISMIC_SOLVER_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, GetRenleLorInstallPath() & "\Seismic\SeismicAnalysisApp.exe")
    End Function

    ''' <summary>
    ''' The graphics readers default to False for their flags, 0 for the lighting model and 1 for
    ''' MSAA.
    ''' </summary>
    Private Function ReadRegistryKeyGFXImmediateMode() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_GFX_IMMEDIATE_MODE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Function ReadRegistryKeyGFXLightingModel() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_GFX_LIGHTING_MODEL, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)
    End Function

    Private Function ReadRegistryKeyGFXShadingModel() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_GFX_SHADING_MODEL, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    Private Function ReadRegistryKeyGFXMSAA() As Integer
        Return ReadRegistryKeyAsInteger(REGKEY_GFX_MSAA, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 1)
    End Function

    Private Function ReadRegistryKeyGFXNoOcclusionQuery() As Boolean
        Return ReadRegistryKeyAsBoolean(REGKEY_GFX_NO_OCCLUSION_QUERY, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)
    End Function

    ''' <summary>
    ''' A token that is not an SYMENIA_SOFTWARE name throws, so only the modules before it are
    ''' returned. A missing value gives an empty list.
    ''' </summary>
    Private Function ReadRegistryKeyModuleListDefaults() As List(Of SYMENIA_SOFTWARE)
        Dim default_modules As New List(Of SYMENIA_SOFTWARE)
        Try
            Dim values As String = ReadRegistryKey(REGKEY_MODULE_LIST_DEFAULTS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
            If Not String.IsNullOrEmpty(values) Then
                Dim tokens As String() = values.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To tokens.Length - 1
                    ' DirectCast is needed because Enum.Parse returns Object.
                    default_modules.Add(DirectCast([Enum].Parse(GetType(SYMENIA_SOFTWARE), tokens(i)), SYMENIA_SOFTWARE))
                Next
            End If
        Catch ex As Exception
            '   nothing here
        End Try
        Return default_modules
    End Function

    ''' <summary>
    ''' Each name gets a leading space, so {A, B} is stored as " A B". The reader's
    ''' RemoveEmptyEntries drops the empty token this creates in front. An empty list stores "",
    ''' which the reader treats as no defaults.
    ''' </summary>
    Private Sub WriteRegistryKeyModuleListDefaults(ByVal defaults As List(Of SYMENIA_SOFTWARE))
        Try
            Dim values As String = ""
            For Each module_id As SYMENIA_SOFTWARE In defaults
                values &= " " & module_id.ToString
            Next
            WriteRegistryKey(REGKEY_MODULE_LIST_DEFAULTS, values)
        Catch ex As Exception
            '   nothing here
        End Try
    End Sub

    ''' <summary>
    ''' Any unreadable or unknown solver name falls back to FlexPDE.
    ''' </summary>
    Private Function ReadRegistryKeySolverDefault() As SOLVER
        Dim default_solver As SOLVER = SOLVER.FlexPDE
        Try
            default_solver = [Enum].Parse(GetType(SOLVER), ReadRegistryKey(REGKEY_SOLVER_DEFAULT, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, default_solver.ToString))
        Catch ex As Exception
            default_solver = SOLVER.FlexPDE
        End Try
        Return default_solver
    End Function

    ''' <summary>
    ''' Generic reader used for several product settings, with the key, behavior and default
    ''' supplied by the caller. A stored value of NULL counts as unset and is replaced by
    ''' defaultProductID, just like a parse failure.
    ''' </summary>
    Private Function ReadRegistryKeyBentleyProductDefault(ByVal key As String, ByVal behavior As REGISTRY_ADMIN_BEHAVIOR, ByVal defaultProductID As VendorCode.BENTLEY_PRODUCT_ID) As VendorCode.BENTLEY_PRODUCT_ID
        Dim result As VendorCode.BENTLEY_PRODUCT_ID = defaultProductID
        Try
            Dim value As String = ReadRegistryKey(key, behavior, result.ToString)
            result = [Enum].Parse(GetType(VendorCode.BENTLEY_PRODUCT_ID), value)
            If result = VendorCode.BENTLEY_PRODUCT_ID.NULL Then
                result = defaultProductID
            End If
        Catch ex As Exception
            result = defaultProductID
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Extracts the text between each pair of double quotes, so ` "p1" "p 2"` gives {"p1", "p 2"}.
    ''' Text outside the quotes is ignored, and "" yields an empty ID. An unmatched final quote is
    ''' dropped. IDs must not contain a double quote, because the writer does not escape them and
    ''' the reader would split there.
    ''' </summary>
    Private Function ReadRegistryKeySelectedProjectIDs() As String()
        Dim result As New List(Of String)
        Try
            Dim values As String = ReadRegistryKey(REGKEY_SELECTED_PROJECT_IDS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
            If Not String.IsNullOrEmpty(values) Then
                Dim current As Integer = 0
                While current <> -1
                    ' Finds the next opening quote, starting just past the previous closing quote.
                    current = values.IndexOf("""", current)
                    If current <> -1 Then
                        Dim nextMark As Integer = values.IndexOf("""", current + 1)
                        If nextMark <> -1 Then result.Add(values.Substring(current + 1, nextMark - current - 1))
                        ' Setting current to -1 when no closing quote exists ends the loop.
                        current = If(nextMark = -1, -1, nextMark + 1)
                    End If
                End While
            End If
        Catch ex As Exception
            '   nothing here
        End Try
        Return result.ToArray
    End Function

    Private Function ReadRegistryKeyUserDefinedPageVIEW() As String
        Return ReadRegistryKey(REGKEY_USER_DEFINED_PAGEVIEW, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, "pageProject")
    End Function

    ''' <summary>
    ''' Each ID is wrapped in quotes and preceded by a space, so {"p1","p2"} becomes ` "p1" "p2"`,
    ''' which is the format ReadRegistryKeySelectedProjectIDs scans.
    ''' </summary>
    Private Sub WriteRegistryKeySelectedProjectIDs(ByVal defaults As String())
        Try
            Dim values As String = ""
            For Each project_id As String In defaults
                values &= " """ & project_id & """"
            Next
            WriteRegistryKey(REGKEY_SELECTED_PROJECT_IDS, values)
        Catch ex As Exception
            '   nothing here
        End Try
    End Sub

    ''' <summary>
    ''' Same quote-pair parsing as the project IDs, applied to the soil setting.
    ''' </summary>
    Private Function ReadRegistryKeySelectedSoilIDs() As String()
        Dim result As New List(Of String)
        Try
            Dim values As String = ReadRegistryKey(REGKEY_SELECTED_SOIL_IDS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
            If Not String.IsNullOrEmpty(values) Then
                Dim current As Integer = 0
                While current <> -1
                    current = values.IndexOf("""", current)
                    If current <> -1 Then
                        Dim nextMark As Integer = values.IndexOf("""", current + 1)
                        If nextMark <> -1 Then result.Add(values.Substring(current + 1, nextMark - current - 1))
                        current = If(nextMark = -1, -1, nextMark + 1)
                    End If
                End While
            End If
        Catch ex As Exception
            '   nothing here
        End Try
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Mirrors the project ID writer, so the soil reader can parse the result.
    ''' </summary>
    Private Sub WriteRegistryKeySelectedSoilIDs(ByVal defaults As String())
        Try
            Dim values As String = ""
            For Each soil_id As String In defaults
                values &= " """ & soil_id & """"
            Next
            WriteRegistryKey(REGKEY_SELECTED_SOIL_IDS, values)
        Catch ex As Exception
            '   nothing here
        End Try
    End Sub

    ''' <summary>
    ''' Each numbered subkey holds values where the name is a project ID and the data is a model
    ''' GUID string. Empty values are skipped. A malformed GUID makes New Guid throw, and the Catch
    ''' then returns only the records gathered before it. Subkeys are read in the order
    ''' GetSubKeyNames returns them.
    ''' </summary>
    Private Function ReadRegistryKeySelectedModelIDs() As List(Of MODEL_RECORD)
        Dim result As New List(Of MODEL_RECORD)
        Try
            Dim key As Microsoft.Win32.RegistryKey = OpenRegistrySubKeyForReading(REGKEY_SELECTED_MODEL_IDS)
            If key IsNot Nothing Then
                For Each subKeyName As String In key.GetSubKeyNames()
                    Dim subKey As Microsoft.Win32.RegistryKey = key.OpenSubKey(subKeyName)
                    If subKey IsNot Nothing Then
                        For Each valueName As String In subKey.GetValueNames
                            ' GetValue returns Object, and it is converted to String implicitly
                            ' here.
                            Dim value As String = subKey.GetValue(valueName)
                            If Not String.IsNullOrEmpty(value) Then
                                Dim model As MODEL_RECORD
                                model.projectID = valueName
                                model.modelGUID = New Guid(value)
                                result.Add(model)
                            End If
                        Next
                        subKey.Close()
                    End If
                Next
                key.Close()
            End If
        Catch ex As Exception
            '   nothing for now
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Replaces the whole stored selection. The write opens the writable user key, creating the
    ''' selection subkey if it is missing, and then deletes every value and every subkey under it.
    ''' Without that clearing, entries from an earlier, longer list would survive and be read back.
    ''' Records are then written one per subkey named "0", "1", "2" and so on. For example, three
    ''' records produce three subkeys, each holding one projectID → GUID value.
    ''' </summary>
    Private Sub WriteRegistryKeySelectedModelIDs(ByVal defaults As List(Of MODEL_RECORD))
        Try
            Dim userKey As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)
            If userKey IsNot Nothing Then
                Dim key As Microsoft.Win32.RegistryKey = userKey.OpenSubKey(REGKEY_SELECTED_MODEL_IDS, True)
                If key Is Nothing Then
                    key = userKey.CreateSubKey(REGKEY_SELECTED_MODEL_IDS)
                End If
                ' The selection key is a separate handle, so it stays usable after its parent is
                ' closed.
                userKey.Close()
                If key IsNot Nothing Then
                    For Each name As String In key.GetValueNames
                        key.DeleteValue(name)
                    Next
                    For Each name As String In key.GetSubKeyNames
                        key.DeleteSubKeyTree(name)
                    Next
                    Dim sequence As Integer = 0
                    For Each model As MODEL_RECORD In defaults
                        ' Every subkey was deleted above, so this open normally finds nothing and
                        ' CreateSubKey runs.
                        Dim subKey As Microsoft.Win32.RegistryKey = key.OpenSubKey(sequence.ToString, True)
                        If subKey Is Nothing Then
                            subKey = key.CreateSubKey(sequence.ToString)
                        End If
                        subKey.SetValue(model.projectID, model.modelGUID.ToString)
                        sequence += 1
                        subKey.Close()
                    Next
                    key.Close()
                End If
            End If
        Catch ex As Exception
            '   nothing for now
        End Try
    End Sub

    ''' <summary>
    ''' Flattens the values of every subkey into one dictionary keyed by value name.
    ''' </summary>
    Private Function ReadRegistryKeySensemetricsConnections() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Try
            Dim key As Microsoft.Win32.RegistryKey = OpenRegistrySubKeyForReading(REGKEY_SENSEMETRICS_CONNECTIONS)
            If key IsNot Nothing Then
                For Each subKeyName As String In key.GetSubKeyNames()
                    Dim subKey As Microsoft.Win32.RegistryKey = key.OpenSubKey(subKeyName)
                    If subKey IsNot Nothing Then
                        For Each valueName As String In subKey.GetValueNames
                            Dim value As String = subKey.GetValue(valueName)
                            ' Dictionary.Add throws if the same value name appears in two subkeys.
                            ' The Catch then returns the entries added so far.
                            result.Add(valueName, value)
                        Next
                        subKey.Close()
                    End If
                Next
                key.Close()
            End If
        Catch ex As Exception
            '   nothing for now
        End Try
        Return result
    End Function

End Class
End Namespace
